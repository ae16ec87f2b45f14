-- Sample rows for Register.mdb, standing in for what the school ERP writes (stubs/mkdata.sh).
-- The School names and the user passwords are stored as mdlPassword.Encrypt made them: Encrypt of
-- "Green Meadows Public School", "Senior Secondary", "Kochi", and of "admin" and "teacher".
-- No Settings rows: the menus stay as designed. The two ISAUTHENTICATEDUSER keys exist without a value.

INSERT INTO School VALUES ('~©œœ¥W„œ˜›¦®ªW‡¬™£ šWŠšŸ¦¦£', 'Šœ¥ ¦©WŠœš¦¥›˜©°', '‚¦šŸ ');
INSERT INTO AcademicYear VALUES (1, '2024-2025');
INSERT INTO Users VALUES (1, 'Administrator', '˜›¤ ¥', 1), (2, 'Lakshmi Iyer', '«œ˜šŸœ©', 2);

INSERT INTO Params (ParamKey, ParamValue, Description, ParamType, ModuleName) VALUES
 ('INSTALLATION-ID', '7', 'Installation id', 'U', 'GENERAL'),
 ('TELVILIO_ONLINE_SCHOOL_ID', 'TLVSCH-2024-0000-0000-0000-0101', 'telviLio Online school id', 'U', 'TELVILIO'),
 ('TELVILIO_ONLINE_BASEADDRESS', 'http://127.0.0.1:5080/', 'telviLio Online address', 'U', 'TELVILIO'),
 ('TELVILIO_ONLINE_S3PATH', 'telvilio-sample-bucket', 'telviLio Online bucket', 'U', 'TELVILIO'),
 ('TELVILIO_ONLINE_ISAUTHENTICATEDUSER', NULL, 'telviLio Online login state', 'U', 'TELVILIO'),
 ('STATE_TELVILIO_ONLINE_ISAUTHENTICATEDUSER', NULL, 'telviLio Online login state (State)', 'U', 'TABULATION'),
 ('STATE_TELVILIO_ONLINE_AUTH_PWD', NULL, 'telviLio Online password (State)', 'U', 'TABULATION'),
 ('TELVILIO_CONNECT_ISUPLOAD_PWD', 'Y', 'Upload student portal logins', 'U', 'TELVILIO'),
 ('FEESBILLSTARTINGNO', '1', 'First fees bill number', 'U', 'FEES'),
 ('BUSBILLSTARTINGNO', '1', 'First bus fees bill number', 'U', 'FEES'),
 ('MISCBILLSTARTINGNO', '1', 'First misc fees bill number', 'U', 'FEES'),
 ('DIFFERENTBUSBILLNO', 'FALSE', 'Bus bills in their own series', 'U', 'FEES'),
 ('DIFFERENTMISCBILLNO', 'FALSE', 'Misc bills in their own series', 'U', 'FEES'),
 ('FEES-BANK-PREFIX', 'BK', 'Bank bill prefix', 'U', 'FEES'),
 ('PAYMENT_GATEWAY_PREFIX', 'PG', 'Payment gateway bill prefix', 'U', 'FEES');

INSERT INTO BloodGroupMaster VALUES (1, 'A+'), (2, 'B+'), (3, 'O+'), (4, 'AB-');
-- AdmissionNo 1001-1005 are the students of School2024.mdb; 1001 and 1002 are siblings.
INSERT INTO StudentRegister VALUES
 (1001, '2017-06-12 00:00:00', 'Thomas Varghese', 'Mary Thomas', 1, NULL),
 (1002, '2015-02-03 00:00:00', 'Thomas Varghese', 'Mary Thomas', 3, NULL),
 (1003, '2017-09-21 00:00:00', 'Mohan Menon', 'Sheela Menon', 2, NULL),
 (1004, '2011-11-30 00:00:00', 'Ramesh Nair', 'Latha Nair', 3, NULL),
 (1005, '2011-04-18 00:00:00', 'Suresh Das', 'Beena Das', 4, NULL);
INSERT INTO StaffRegister VALUES
 (1, 'Lakshmi Iyer', 'F', '1985-03-14 00:00:00', NULL, 2),
 (2, 'Mathew Paul', 'M', '1980-07-01 00:00:00', NULL, NULL),
 (3, 'Rema Devi', 'F', '1972-12-09 00:00:00', NULL, NULL),
 (4, 'Suresh Kumar', 'M', '1978-05-25 00:00:00', NULL, NULL);
