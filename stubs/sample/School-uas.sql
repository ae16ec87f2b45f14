-- UAS exams for UAS > Upload Exams and Download Marks (frmUASUploadExams, frmUASDownloadMarks),
-- on the UAS masters of School.sql. Lakshmi Iyer (user 2, staff 1) has the rights to teach them.
-- Term 1, Unit Test 1 has no marks yet (its exams go up with Upload); Unit Test 2 of Class 1
-- English has the marks of 1 A entered in the school (they go up with Alt+E "with Mark Entry").
-- The marks entered online for Unit Test 1 (upload ids 71, 72 and 74, as a first Upload numbers
-- them) are in stubs/sample/portal-uas, to be copied into the portal stand-in's state folder.
INSERT INTO USAAssessmentMaster VALUES (1, 'FA'), (2, 'SA');
INSERT INTO USATermMaster VALUES (1, 'Term 1', 1), (2, 'Term 2', 2);
INSERT INTO USATrialMaster VALUES (1, 'Unit Test 1'), (2, 'Unit Test 2');
INSERT INTO USAGradeMaster VALUES (1, 1, 'A', 4, 80, 100), (2, 1, 'B', 3, 60, 79.99), (3, 1, 'C', 2, 40, 59.99),
 (4, 1, 'D', 1, 0, 39.99);
-- The course parts of School.sql grade on that scale.
UPDATE USACoursePart SET GradeTypeId = 1;
INSERT INTO USACourseSubjectAssessment VALUES (1, 1, 1), (2, 2, 1), (3, 3, 1), (4, 4, 1);
INSERT INTO USACourseSubjectTrial VALUES (1, 1, 1, 1, 50), (2, 2, 1, 1, 25), (3, 1, 1, 2, 50), (4, 3, 1, 1, 0),
 (5, 4, 1, 1, 50);
-- English (course subject 1) in 1 A and 1 B, Mathematics (2) and Art Education (3) in 1 A, English of
-- Class 8 (4) in 8 A.
INSERT INTO USAUserPower VALUES (2, 1, 1, NULL, NULL), (2, 1, 2, NULL, NULL), (2, 2, 1, NULL, NULL), (2, 3, 1, NULL, NULL),
 (2, 4, 4, NULL, NULL);
INSERT INTO USATrialMarkEntry VALUES (1, 3, 1, 1);
INSERT INTO USATrialEntryBy VALUES (1, 1, 1, 1, 1, 1, 2, '2024-07-05 00:00:00');
INSERT INTO USATrialMarkEntryDet VALUES (1, 1, 1001, 42, 84, 1, 'P', NULL);
