-- Sample rows for Student > Upload Attendance Summary / Download Attendance (stubs/mkdata.sh loads them
-- after School.sql). Absences waiting on the portal: stubs/sample/portal/<school id>/pending/attendance.json.
-- Calendar (StudentCalendarDetails, per course): a row on a weekday is a holiday, a row on a Saturday or
-- Sunday a working day. Class 1 (course 1) reopens on Wed 5 Jun 2024 (3-4 Jun are holidays), Class 8
-- (course 3) on Mon 3 Jun; both close for Bakrid (Mon 17 Jun) and Muharram (Wed 17 Jul) and work on
-- Sat 29 Jun. Attendance is entered for 1 A (division 1) and 8 A (division 4) on every working day from
-- 3 Jun to Fri 12 Jul 2024: 1 A 28 days (June 18, July 10), 8 A 30 days (June 20, July 10).
-- Absences ('A' marks an absent half day, 'P' a present one):
--   1001 (1 A): 10 Jun whole day, 20 Jun forenoon, 3 Jul afternoon: June 1.5, July 0.5, 2 of 28 (92.86 %)
--   1004 (8 A): 4 and 5 Jun whole days, 12 Jun forenoon: June 2.5, 2.5 of 30 (91.67 %)
--   1005 (8 A): none (100 %)
INSERT INTO StudentCalendarDetails VALUES
 (1, '2024-06-03 00:00:00', 'Y'), (1, '2024-06-04 00:00:00', 'Y'), (1, '2024-06-17 00:00:00', 'Y'),
 (3, '2024-06-17 00:00:00', 'Y'), (1, '2024-06-29 00:00:00', 'N'), (3, '2024-06-29 00:00:00', 'N'),
 (1, '2024-07-17 00:00:00', 'Y'), (3, '2024-07-17 00:00:00', 'Y');
WITH RECURSIVE d(day) AS (SELECT '2024-06-03 00:00:00' UNION ALL SELECT datetime(day, '+1 day') FROM d WHERE day < '2024-07-12 00:00:00')
INSERT INTO StudentAttendanceMaster (DivisionId, AttDate)
 SELECT v.DivisionID, d.day FROM d, Divisions v WHERE v.DivisionID IN (1, 4) AND (strftime('%w', d.day) IN ('0', '6')) =
  EXISTS (SELECT 1 FROM StudentCalendarDetails c WHERE c.CourseID = v.CourseID AND c.CalendarDate = d.day)
 ORDER BY d.day, v.DivisionID;
INSERT INTO StudentAttendanceDetails
 SELECT m.AttendanceId, a.column3, a.column4, a.column5 FROM StudentAttendanceMaster m INNER JOIN (VALUES
  (1, '2024-06-10', 1001, 'A', 'A'), (1, '2024-06-20', 1001, 'A', 'P'), (1, '2024-07-03', 1001, 'P', 'A'),
  (4, '2024-06-04', 1004, 'A', 'A'), (4, '2024-06-05', 1004, 'A', 'A'), (4, '2024-06-12', 1004, 'A', 'P')) a
 ON m.DivisionId = a.column1 AND m.AttDate = a.column2 || ' 00:00:00';
