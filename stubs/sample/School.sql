-- Sample rows for School2024.mdb (academic year 2024-2025), standing in for what the school ERP
-- writes (stubs/mkdata.sh). Nothing has gone to the portal yet: every Is...Online flag is Null.
-- Students 1001-1005 (1001 and 1002 are siblings), staff 1-4; their photos are in LinkedFiles.

INSERT INTO Sections VALUES (1, 'Primary', 'LP', 1, 'PRIMARY', NULL), (2, 'High School', 'HS', 2, 'HIGH SCHOOL', NULL);
INSERT INTO Courses VALUES (1, 1, 'Class 1', 1, '1', NULL), (2, 1, 'Class 3', 2, '3', NULL), (3, 2, 'Class 8', 3, '8', NULL);
INSERT INTO Divisions VALUES (1, 1, '1 A', 1, 1, NULL), (2, 1, '1 B', 2, 2, NULL), (3, 2, '3 A', 1, 2, NULL),
 (4, 3, '8 A', 1, 3, NULL);
INSERT INTO DisabilityMaster VALUES (1, 'Low vision', NULL), (2, 'Hearing impairment', NULL);
INSERT INTO Languages VALUES (1, 'English', 1, NULL), (2, 'Malayalam', 2, NULL), (3, 'Hindi', 3, NULL);
INSERT INTO HouseGroups VALUES (1, 'Red House', 'RH', 'Red', NULL), (2, 'Blue House', 'BH', 'Blue', NULL);
INSERT INTO Relations VALUES (1, 'Father', NULL), (2, 'Mother', NULL), (3, 'Uncle', NULL), (50, 'Sibling', NULL);
INSERT INTO Designation VALUES (1, 'Teacher', NULL), (2, 'Principal', NULL), (3, 'Clerk', NULL);
INSERT INTO AreaMaster VALUES (1, 'Kakkanad'), (2, 'Edappally');

INSERT INTO Students (AdmissionNo, AdmissionNoActual, Name, Gender, CourseID, DivisionID, ClassNo, HouseGroupID, AreaId,
  DisabilityId, Address, GName, GEmail, GMobileNo, GRelationID, Height, Weight, VisionL, VisionR, Teeth, OralHygiene, Ailment) VALUES
 (1001, 'A1001', 'Anu Thomas', 'F', 1, 1, 1, 1, 1, NULL, 'Rose Villa, Kakkanad', 'Thomas Varghese', 'thomas.v@example.com',
  '9847000001', 1, '112', '19', '6/6', '6/6', 'Good', 'Good', NULL),
 (1002, 'A1002', 'Arun Thomas', 'M', 2, 3, 1, 1, 1, NULL, 'Rose Villa, Kakkanad', 'Mary Thomas', 'mary.t@example.com',
  '9847000002', 2, '128', '26', '6/6', '6/9', 'Good', 'Fair', NULL),
 (1003, 'A1003', 'Bindu Menon', 'F', 1, 2, 1, 2, 2, NULL, 'Lake View, Edappally', 'Anil Menon', 'anil.m@example.com',
  '9847000003', 3, '110', '18', '6/6', '6/6', 'Good', 'Good', 'Asthma'),
 (1004, 'A1004', 'Deepak Nair', 'M', 3, 4, 1, 2, 2, NULL, 'Green Park, Edappally', 'Ramesh Nair', 'ramesh.n@example.com',
  '9847000004', 1, '150', '40', '6/6', '6/6', 'Good', 'Good', NULL),
 (1005, 'A1005', 'Gopika Das', 'F', 3, 4, 2, 1, 1, 1, 'Hill Side, Kakkanad', 'Beena Das', 'beena.d@example.com',
  '9847000005', 2, '148', '38', '6/18', '6/12', 'Good', 'Good', NULL);
INSERT INTO StudentParentDetails VALUES
 (1001, 'thomas.v@example.com', '9847000001', 'mary.t@example.com', '9847000002'),
 (1002, 'thomas.v@example.com', '9847000001', 'mary.t@example.com', '9847000002'),
 (1003, 'mohan.m@example.com', '9847000013', 'sheela.m@example.com', '9847000023'),
 (1004, 'ramesh.n@example.com', '9847000004', 'latha.n@example.com', '9847000024'),
 (1005, 'suresh.d@example.com', '9847000015', 'beena.d@example.com', '9847000005');
INSERT INTO StudentRelatives VALUES (1001, 1002, 50), (1002, 1001, 50);
INSERT INTO WebUserDetails VALUES (1001, 'A1001', 'anu1001'), (1002, 'A1002', 'arun1002'), (1003, 'A1003', 'bindu1003'),
 (1004, 'A1004', 'deepak1004'), (1005, 'A1005', 'gopika1005');

-- TeachingStaff -1 is Jet's Yes.
INSERT INTO Staffs (StaffID, Name, ShortName, SectionID, DesignationID, TeachingStaff, MobileNo, Email, Address) VALUES
 (1, 'Lakshmi Iyer', 'LI', 1, 1, -1, '9846000001', 'lakshmi.i@example.com', 'Palarivattom'),
 (2, 'Mathew Paul', 'MP', 1, 1, -1, '9846000002', 'mathew.p@example.com', 'Vyttila'),
 (3, 'Rema Devi', 'RD', 2, 2, -1, '9846000003', 'rema.d@example.com', 'Kaloor'),
 (4, 'Suresh Kumar', 'SK', 2, 3, 0, '9846000004', 'suresh.k@example.com', 'Aluva');

-- UAS and State tabulation masters (frmUASUploadData, frmStateTabUpload; appended by that job).
-- None is on the portal yet (IsInsertedeSSOnline Null), so UAS and State Upload Exams offer no part.
INSERT INTO USAPartMaster VALUES (1, 'Part I Scholastic', 1, NULL), (2, 'Part II Co-Scholastic', 2, NULL),
 (3, 'Part III Personal', 3, NULL);
INSERT INTO USASubjectMaster VALUES (1, 'English', NULL), (2, 'Mathematics', NULL), (3, 'Art Education', NULL);
INSERT INTO USAToolMaster VALUES (1, 'Written Test', NULL), (2, 'Project', NULL);
INSERT INTO USACoursePart VALUES (1, 1, 1, 'M', NULL), (2, 1, 2, 'G', NULL), (3, 3, 1, 'M', NULL);
INSERT INTO USACourseSubject VALUES (1, 1, 1, NULL), (2, 1, 2, NULL), (3, 2, 3, NULL), (4, 3, 1, NULL);
INSERT INTO Part VALUES (1, 'Part I', NULL), (2, 'Part II', NULL);
INSERT INTO Subjects VALUES (1, 'English', NULL), (2, 'Mathematics', NULL), (3, 'Work Experience', NULL);
INSERT INTO TabCourseSubject VALUES (1, 3, 1, 1, NULL), (2, 3, 1, 2, NULL), (3, 3, 2, 3, NULL);
