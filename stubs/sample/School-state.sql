-- Sample rows for State Tabulation > Upload Exams, Download Marks and the STATE start (stubs/mkdata.sh
-- loads them after School.sql, whose end holds the State parts, subjects and course subjects of
-- Class 8). Marks waiting on the portal: stubs/sample/portal-state/<school id>/pending/marks.json, for the
-- upload ids that Upload Exams gives on fresh data (Mathematics, First Term: 71).
INSERT INTO Evaluation VALUES (1, 'First Term'), (2, 'Second Term');
-- Part I of Class 8 is entered as marks ('S'), Part II as grades.
INSERT INTO EvalutionMehtod VALUES (3, 1, 'S'), (3, 2, 'S');
-- TabCourseSubjectId, EvaluationID, TEMax, PEMax, CEMax, TheoryMax: English and Mathematics 80 + 20 CE,
-- Work Experience graded out of 10.
INSERT INTO TabScoreSettings VALUES (1, 1, 80, 0, 20, 80), (2, 1, 80, 0, 20, 80), (3, 1, 10, 0, 0, 10),
 (1, 2, 80, 0, 20, 80), (2, 2, 80, 0, 20, 80), (3, 2, 10, 0, 0, 10);
-- High School grades, Score being the top of each band (calcGrade): 90-100 A+, 80-89 A, ... below 20 E.
INSERT INTO GradeMaster VALUES (2, 1, 100, 'A+'), (2, 1, 89, 'A'), (2, 1, 79, 'B+'), (2, 1, 69, 'B'), (2, 1, 59, 'C+'),
 (2, 1, 49, 'C'), (2, 1, 39, 'D+'), (2, 1, 29, 'D'), (2, 1, 19, 'E'),
 (2, 2, 10, 'A'), (2, 2, 8, 'B'), (2, 2, 6, 'C'), (2, 2, 4, 'D'), (2, 2, 2, 'E');
-- User 2 (Lakshmi Iyer, staff 1) teaches the three course subjects in 8 A (division 4).
INSERT INTO TabUserPowerSettings VALUES (2, 1, 4, NULL), (2, 2, 4, NULL), (2, 3, 4, NULL);
-- English, First Term, is already entered here; Mathematics and Work Experience are not.
INSERT INTO TabMaster VALUES (1, 3, 4, 1, 1, 1, '2024-09-20 00:00:00', 1);
INSERT INTO TabDetails VALUES (1, 1004, 'P', 15, 'B+', 62, 'B+', 0, 0, 'B+'), (1, 1005, 'P', 18, 'A+', 71, 'A', 0, 0, 'A');
-- Report cards: upload 1 went to the portal, upload 2 waits for the STATE start (its file goes in
-- C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\7\UAS\JSON_REPORTCARDS\).
INSERT INTO TabUploadReportCardeSSOnline VALUES (1, 'Y'), (2, 'N');
