' Reads a downloaded JSON file of student mark lists and writes each list into the school database
' inside the caller's transaction. A first pass over the lists looks up each upload's details and
' prepares trial ids, either for a subject or for a sub-subject. A second pass repeats that
' lookup, records the processed upload ids, and saves one row per student along one of four paths,
' chosen by whether the upload has a sub-subject and whether it has a tool. Upload and trial
' identifiers pass between this method and its helpers through form-level fields, so each helper
' must run after the fields it reads are set. After both passes update runs once, and the method
' reports whether the file held any lists.
Imports System.Data.OleDb
Imports System.Drawing.Color
Imports System.IO
Imports Newtonsoft.Json

Partial Public Class frmUASDownloadMarks
    Inherits Form

    ''' <summary>
    ''' Returns True or False from a String function, so the caller gets the Boolean's string form,
    ''' "True" or "False". All reads and writes use tranObj, so the work can be committed or rolled
    ''' back as one unit.
    ''' </summary>
    Private Function readMarks(con As OleDbConnection, tranObj As OleDbTransaction) As String
        Dim strQuery As String
        Dim dtIds, dtOnline As New DataTable
        ' strMax holds the maximum score returned by ExecuteScalar. mark holds the incoming mark
        ' as text and is later set to 0 for grade entries.
        Dim strattendance, strMax, fileUploadId, mark As String
        Dim intId As Int64
        ' dblTotal is a running value that persists across students and uploads. In the
        ' sub-subject tool path, an existing row's stored mark overwrites it before the incoming
        ' mark is added.
        Dim dblTotal As Double = 0.0
        ' The file at downloadFolder\strOnlineResponse must hold a JSON array of StudMarkList
        ' objects. An empty array skips both passes and returns False.
        Dim studentMarkLists As List(Of StudMarkList) = JsonConvert.DeserializeObject(Of List(Of StudMarkList))(File.ReadAllText(downloadFolder & "\" & strOnlineResponse))
        ' The four id lists are form fields and are cleared here so that a new run does not carry
        ' over ids from a previous one. The first two are rebuilt in the second pass.
        strUploadedIds = ""
        strIdtoUpdate = ""
        strTrialEntryId = ""
        strSubSubjectTrialEntryId = ""

        ' Only a non-empty list leads to processing and to the final update call.
        If studentMarkLists.Count > 0 Then

            ' First pass: it only prepares trial ids for every upload. It runs completely before
            ' the second pass writes any marks, so all entries are set up before any student rows
            ' depend on them.
            For i = 0 To studentMarkLists.Count - 1
                ' These ids are form fields that the helpers read. Each is reset to 0 for every
                ' upload, so an upload whose lookup finds no row does not reuse the previous
                ' upload's values.
                toolId = 0
                optionSubjectId = 0
                subSubjectId = 0
                courseSubid = 0
                termId = 0
                DivisionId = 0
                subjectId = 0
                staffId = 0
                trialId = 0
                fileUploadId = studentMarkLists(i).OfflineUploadedId
                ' Drops the first character of the offline upload id, and the rest converts
                ' implicitly to Int64. For example, "X42" gives 42. If the remainder is not
                ' numeric, the conversion throws.
                intId = fileUploadId.Remove(0, 1)
                ' Joins the upload record to its course subject to get the subject id along with
                ' the staff, division, term, trial, tool and optional subject ids. Only the first
                ' matching row is used.
                strQuery = "SELECT USAUploadMarkEntryeSSOnline.StaffId, USAUploadMarkEntryeSSOnline.DivisionId, USAUploadMarkEntryeSSOnline.OptionSubjectId, USAUploadMarkEntryeSSOnline.SubSubjectId, USAUploadMarkEntryeSSOnline.ToolId, USAUploadMarkEntryeSSOnline.TermId, USAUploadMarkEntryeSSOnline.TrialId, USACourseSubject.SubjectId,USAUploadMarkEntryeSSOnline.CourseSubjectId
                        FROM USACourseSubject INNER JOIN USAUploadMarkEntryeSSOnline ON USACourseSubject.CourseSubjectId = USAUploadMarkEntryeSSOnline.CourseSubjectId WHERE UploadId= " & intId & ""
                dtUploadDetails = getDataTable(strQuery, con, tranObj)

                ' If no row matches, every id stays 0. The upload then takes the subject path,
                ' because subSubjectId is 0.
                If dtUploadDetails.Rows.Count > 0 Then
                    courseSubid = dtUploadDetails.Rows(0)("CourseSubjectId")
                    termId = dtUploadDetails.Rows(0)("TermId")
                    DivisionId = dtUploadDetails.Rows(0)("DivisionId")
                    subjectId = dtUploadDetails.Rows(0)("SubjectId")
                    staffId = dtUploadDetails.Rows(0)("StaffId")

                    ' OptionSubjectId, SubSubjectId and ToolId may be null, and a null leaves the
                    ' field at 0. TrialId is read without a null check, so that column must hold a
                    ' value.
                    If IsDBNull(dtUploadDetails.Rows(0)("OptionSubjectId")) = False Then
                        subjectId = dtUploadDetails.Rows(0)("SubjectId")
                        optionSubjectId = dtUploadDetails.Rows(0)("OptionSubjectId")
                    End If
                    If IsDBNull(dtUploadDetails.Rows(0)("SubSubjectId")) = False Then
                        subjectId = dtUploadDetails.Rows(0)("SubjectId")
                        subSubjectId = dtUploadDetails.Rows(0)("SubSubjectId")
                    End If
                    If IsDBNull(dtUploadDetails.Rows(0)("ToolId")) = False Then
                        toolId = dtUploadDetails.Rows(0)("ToolId")
                    End If
                    trialId = dtUploadDetails.Rows(0)("TrialId")
                End If
                ' A zero subSubjectId means the upload covers a whole subject. Any other value
                ' routes it to the sub-subject trial helpers.
                If subSubjectId = 0 Then
                    ' Trial Id for subject
                    'Trial Id for subject
                    getCurrentTrialIds(tranObj)
                Else
                    'Trial Id for subsuubject
                    getSubSubjectTrialIds(tranObj)
                End If
            Next
            ' Second pass: it writes the marks. The id fields are reset and reloaded for each
            ' upload exactly as in the first pass, because the first pass leaves them holding the
            ' last upload's values.
            For i = 0 To studentMarkLists.Count - 1
                toolId = 0
                optionSubjectId = 0
                subSubjectId = 0
                courseSubid = 0
                termId = 0
                DivisionId = 0
                subjectId = 0
                staffId = 0
                trialId = 0
                fileUploadId = studentMarkLists(i).OfflineUploadedId
                intId = fileUploadId.Remove(0, 1)
                ' Builds two comma-separated lists across all uploads. For uploads "X7" and "X9",
                ' strIdtoUpdate becomes "7,9" and strUploadedIds becomes "X7,X9".
                If strIdtoUpdate = "" Then
                    strIdtoUpdate = intId.ToString
                Else
                    strIdtoUpdate = strIdtoUpdate & "," & intId.ToString
                End If
                If strUploadedIds = "" Then
                    strUploadedIds = fileUploadId
                Else
                    strUploadedIds = strUploadedIds & "," & fileUploadId
                End If

                ' entryMethod decides how each student's value is stored: "Mark" keeps the numeric
                ' mark and a percentage, and "Grade" keeps only the grade.
                entryMethod = studentMarkLists(i).EntryMethod
                entryDateTime = studentMarkLists(i).EntryDate
                ' Splits an ISO-style timestamp at "T", so entryDate(0) holds the date part and
                ' entryDate(1) holds the time part.
                entryDate = Split(entryDateTime, "T")

                strQuery = "SELECT USAUploadMarkEntryeSSOnline.StaffId, USAUploadMarkEntryeSSOnline.DivisionId, USAUploadMarkEntryeSSOnline.OptionSubjectId, USAUploadMarkEntryeSSOnline.SubSubjectId, USAUploadMarkEntryeSSOnline.ToolId, USAUploadMarkEntryeSSOnline.TermId, USAUploadMarkEntryeSSOnline.TrialId, USACourseSubject.SubjectId,USAUploadMarkEntryeSSOnline.CourseSubjectId
                        FROM USACourseSubject INNER JOIN USAUploadMarkEntryeSSOnline ON USACourseSubject.CourseSubjectId = USAUploadMarkEntryeSSOnline.CourseSubjectId WHERE UploadId= " & intId & ""
                dtUploadDetails = getDataTable(strQuery, con, tranObj)
                If dtUploadDetails.Rows.Count > 0 Then
                    courseSubid = dtUploadDetails.Rows(0)("CourseSubjectId")
                    termId = dtUploadDetails.Rows(0)("TermId")
                    DivisionId = dtUploadDetails.Rows(0)("DivisionId")
                    subjectId = dtUploadDetails.Rows(0)("SubjectId")
                    staffId = dtUploadDetails.Rows(0)("StaffId")

                    If IsDBNull(dtUploadDetails.Rows(0)("OptionSubjectId")) = False Then
                        subjectId = dtUploadDetails.Rows(0)("SubjectId")
                        optionSubjectId = dtUploadDetails.Rows(0)("OptionSubjectId")
                    End If
                    If IsDBNull(dtUploadDetails.Rows(0)("SubSubjectId")) = False Then
                        subjectId = dtUploadDetails.Rows(0)("SubjectId")
                        subSubjectId = dtUploadDetails.Rows(0)("SubSubjectId")
                    End If
                    If IsDBNull(dtUploadDetails.Rows(0)("ToolId")) = False Then
                        toolId = dtUploadDetails.Rows(0)("ToolId")
                    End If
                    trialId = dtUploadDetails.Rows(0)("TrialId")
                End If
                ' Four paths follow: subject without a tool inserts rows; subject with a tool
                ' updates or inserts rows and then saves tool details; sub-subject without a tool
                ' inserts rows; sub-subject with a tool updates or inserts rows, adding to any
                ' stored mark.
                If subSubjectId = 0 Then
                    ' Trial Id for subject
                    If toolId = 0 Then
                        ' Trial Id for subject
                        getIds(tranObj)
                        ' The rows below use trialEntryId and courseSubjectTrialId, which this
                        ' method never assigns. They must already hold this upload's values before
                        ' the student loop starts.
                        saveTrialMarkentryBy(dtUploadDetails, tranObj)
                        ' A list without student details still goes through the per-upload setup
                        ' above but writes no student rows.
                        If studentMarkLists(i).StudentMarkDetails IsNot Nothing Then
                            For c = 0 To studentMarkLists(i).StudentMarkDetails.Count - 1
                                ' The per-student fields are reset at the start of each iteration
                                ' so a skipped student leaves no stale values behind.
                                admissionNo = ""
                                trialEntryDetId = 0
                                courseSubjectTrialToolId = 0
                                ' The admission number is the offline student id without its first
                                ' character. For example, "S1024" gives "1024".
                                admissionNo = studentMarkLists(i).StudentMarkDetails(c).OfflineStudentId.ToString.Remove(0, 1)
                                ' Students not found in the upload's division are skipped
                                ' silently. So are students whose attendance is Nothing.
                                If isStudentExists(admissionNo, DivisionId, tranObj) Then
                                    If studentMarkLists(i).StudentMarkDetails(c).Attendance IsNot Nothing Then
                                        strattendance = studentMarkLists(i).StudentMarkDetails(c).Attendance

                                        If entryMethod = "Mark" Then
                                            ' Mark entries read the trial's maximum mark. The
                                            ' command pairs conSchool with tranObj, so conSchool
                                            ' must be the connection that tranObj was started on.
                                            strQuery = "SELECT MaxMark FROM USACourseSubjectTrial WHERE CourseSubjectTrialId=" & courseSubjectTrialId & " "
                                            cmd = New OleDbCommand(strQuery, conSchool, tranObj)
                                            strMax = cmd.ExecuteScalar
                                            ourRound((Convert.ToDecimal(studentMarkLists(i).StudentMarkDetails(c).TeMark) / strMax) * 100)
                                        Else
                                            ' Grade entries use 0 as the maximum, because no
                                            ' percentage is kept for them.
                                            strMax = 0
                                        End If

                                        mark = studentMarkLists(i).StudentMarkDetails(c).TeMark
                                        trialEntryDetId = getNewId("TrialEntryDetId", "USATrialMarkEntryDet", conSchool, tranObj)
                                        ' Grade entries store 0 as the working mark and take the
                                        ' grade text from TeGrade.
                                        If entryMethod = "Grade" Then
                                            mark = 0
                                            Grade = studentMarkLists(i).StudentMarkDetails(c).TeGrade
                                        End If
                                        ' The row built next reads percentage and gradeId, which
                                        ' this method never sets. This call therefore runs with
                                        ' the current mark and maximum just before the row is
                                        ' built.
                                        getPercentage(mark, strMax, tranObj)
                                        ht = New Hashtable
                                        ht.Add("TrialEntryId", trialEntryId)
                                        ht.Add("AdmissionNo", admissionNo)
                                        If entryMethod = "Mark" Then
                                            ' With VB string comparison, both Nothing and "" equal
                                            ' Nothing, so an empty mark is stored as a null Mark.
                                            If mark = Nothing Then
                                                ht.Add("Mark", DBNull.Value)
                                            Else
                                                ht.Add("Mark", studentMarkLists(i).StudentMarkDetails(c).TeMark)
                                            End If
                                            ' A percentage is stored only when the student is
                                            ' present ("P") and a mark was sent. Every other case
                                            ' stores a null percentage.
                                            If studentMarkLists(i).StudentMarkDetails(c).Attendance = "P" Then
                                                If studentMarkLists(i).StudentMarkDetails(c).TeMark IsNot Nothing Then
                                                    ht.Add("MarkInPer", percentage)
                                                Else
                                                    ht.Add("MarkInPer", DBNull.Value)
                                                End If
                                            Else
                                                ht.Add("MarkInPer", DBNull.Value)
                                            End If
                                        Else
                                            ht.Add("Mark", DBNull.Value)
                                            ht.Add("MarkInPer", DBNull.Value)
                                        End If

                                        ' A gradeId equal to its type's default value is written
                                        ' as null instead of that default.
                                        If gradeId = Nothing Then
                                            ht.Add("GradeId", DBNull.Value)
                                        Else
                                            ht.Add("GradeId", gradeId)
                                        End If

                                        ht.Add("Attendance", strSQL(studentMarkLists(i).StudentMarkDetails(c).Attendance))
                                        ht.Add("Description", DBNull.Value)
                                        ht.Add("TrialEntryDetId", trialEntryDetId)
                                        ' The empty condition is used for a new row, paired with
                                        ' the id from getNewId above. Every student in this path
                                        ' gets a fresh row, even if a row for that student already
                                        ' exists.
                                        saveRecords("USATrialMarkEntryDet", ht, "", conSchool, tranObj)
                                    End If
                                End If
                            Next
                        End If
                    Else
                        ' Tool uploads use the same setup calls as the subject path. Below,
                        ' however, they reuse any existing student row for this trial entry.
                        getIds(tranObj)
                        saveTrialMarkentryBy(dtUploadDetails, tranObj)
                        If studentMarkLists(i).StudentMarkDetails IsNot Nothing Then
                            For c = 0 To studentMarkLists(i).StudentMarkDetails.Count - 1
                                admissionNo = ""
                                trialEntryDetId = 0
                                courseSubjectTrialToolId = 0
                                admissionNo = studentMarkLists(i).StudentMarkDetails(c).OfflineStudentId.ToString.Remove(0, 1)
                                If isStudentExists(admissionNo, DivisionId, tranObj) Then
                                    If studentMarkLists(i).StudentMarkDetails(c).Attendance IsNot Nothing Then
                                        ' strattendance keeps the attendance text so it can be
                                        ' passed to saveToolDetails after the row is saved.
                                        strattendance = studentMarkLists(i).StudentMarkDetails(c).Attendance.ToString

                                        If entryMethod = "Mark" Then
                                            strQuery = "SELECT MaxMark FROM USACourseSubjectTrial WHERE CourseSubjectTrialId=" & courseSubjectTrialId & " "
                                            cmd = New OleDbCommand(strQuery, conSchool, tranObj)
                                            strMax = cmd.ExecuteScalar
                                            ourRound((Convert.ToDecimal(studentMarkLists(i).StudentMarkDetails(c).TeMark) / strMax) * 100)
                                        Else
                                            strMax = 0
                                        End If
                                        ' Finds an existing detail row for this trial entry and
                                        ' student. Long.Parse normalises the number, so "0042"
                                        ' matches 42. A non-numeric admission number throws.
                                        strQuery = "SELECT TrialEntryDetId,Mark FROM USATrialMarkEntryDet WHERE TrialEntryId=" & trialEntryId & " AND AdmissionNo=" & Long.Parse(admissionNo) & ""
                                        dtIds = getDataTable(strQuery, conSchool, tranObj)

                                        ' If a row is found, it is updated in place under the same
                                        ' TrialEntryDetId. Otherwise a new id is allocated and a
                                        ' new row is inserted.
                                        If dtIds.Rows.Count > 0 Then
                                            trialEntryDetId = dtIds.Rows(0)("TrialEntryDetId")
                                            If entryMethod = "Grade" Then
                                                mark = 0
                                                Grade = studentMarkLists(i).StudentMarkDetails(c).TeGrade
                                            Else

                                                mark = studentMarkLists(i).StudentMarkDetails(c).TeMark
                                            End If
                                            getPercentage(mark, strMax, tranObj)
                                            ht = New Hashtable
                                            If entryMethod = "Mark" Then
                                                ' For present students the incoming mark replaces
                                                ' the stored one, and the percentage is written only
                                                ' if a mark was sent. Absent students get null for
                                                ' both values.
                                                If studentMarkLists(i).StudentMarkDetails(c).Attendance = "P" Then
                                                    If studentMarkLists(i).StudentMarkDetails(c).TeMark IsNot Nothing Then
                                                        ht.Add("MarkInPer", percentage)
                                                    Else
                                                        ht.Add("MarkInPer", DBNull.Value)
                                                    End If
                                                    ht.Add("Mark", mark)
                                                Else
                                                    ht.Add("Mark", DBNull.Value)
                                                    ht.Add("MarkInPer", DBNull.Value)
                                                End If
                                            Else
                                                ht.Add("Mark", DBNull.Value)
                                                ht.Add("MarkInPer", DBNull.Value)
                                            End If

                                            ' GradeId is kept only for present students. Both
                                            ' inner branches for other attendance values write
                                            ' null.
                                            If studentMarkLists(i).StudentMarkDetails(c).Attendance = "P" Then
                                                ht.Add("GradeId", gradeId)
                                            Else
                                                If toolId <> 0 And entryMethod = "Grade" Then
                                                    ht.Add("GradeId", DBNull.Value)
                                                Else
                                                    ht.Add("GradeId", DBNull.Value)
                                                End If
                                            End If
                                            ht.Add("Attendance", strSQL(studentMarkLists(i).StudentMarkDetails(c).Attendance))
                                            ht.Add("Description", DBNull.Value)
                                            ' The condition names the detail id, the trial entry
                                            ' and the admission number, so only this student's row
                                            ' is rewritten.
                                            saveRecords("USATrialMarkEntryDet", ht, " TrialEntryDetId=" & trialEntryDetId & " AND trialEntryId=" & trialEntryId & " AND AdmissionNo=" & Long.Parse(admissionNo) & "", conSchool, tranObj)
                                        Else
                                            ' A new detail id is allocated here, inside the
                                            ' transaction, before the insert that uses it.
                                            trialEntryDetId = getNewId("TrialEntryDetId", "USATrialMarkEntryDet", conSchool, tranObj)
                                            If entryMethod = "Grade" Then

                                                mark = 0
                                                Grade = studentMarkLists(i).StudentMarkDetails(c).TeGrade
                                            Else
                                                mark = studentMarkLists(i).StudentMarkDetails(c).TeMark
                                            End If
                                            getPercentage(mark, strMax, tranObj)
                                            ht = New Hashtable
                                            ht.Add("TrialEntryId", trialEntryId)
                                            ht.Add("AdmissionNo", admissionNo)
                                            If entryMethod = "Mark" Then
                                                ' In the insert path, a present student without a
                                                ' mark gets null for both Mark and MarkInPer, not a
                                                ' stored mark of nothing.
                                                If studentMarkLists(i).StudentMarkDetails(c).Attendance = "P" Then
                                                    If studentMarkLists(i).StudentMarkDetails(c).TeMark IsNot Nothing Then
                                                        ht.Add("MarkInPer", percentage)
                                                        ht.Add("Mark", mark)
                                                    Else
                                                        ht.Add("MarkInPer", DBNull.Value)
                                                        ht.Add("Mark", DBNull.Value)
                                                    End If
                                                Else
                                                    ht.Add("Mark", DBNull.Value)
                                                    ht.Add("MarkInPer", DBNull.Value)
                                                End If
                                            Else
                                                ht.Add("Mark", DBNull.Value)
                                                ht.Add("MarkInPer", DBNull.Value)
                                            End If

                                            If studentMarkLists(i).StudentMarkDetails(c).Attendance = "P" Then
                                                ht.Add("GradeId", gradeId)
                                            Else
                                                If toolId <> 0 And entryMethod = "Grade" Then
                                                    ht.Add("GradeId", DBNull.Value)

                                                Else
                                                    ht.Add("GradeId", DBNull.Value)
                                                End If
                                            End If
                                            ht.Add("Attendance", strSQL(studentMarkLists(i).StudentMarkDetails(c).Attendance))
                                            ht.Add("Description", DBNull.Value)
                                            ht.Add("TrialEntryDetId", trialEntryDetId)
                                            ' TeMark is added to the running total, which VB
                                            ' converts implicitly to a number here. A non-numeric
                                            ' mark would throw.
                                            dblTotal = dblTotal + studentMarkLists(i).StudentMarkDetails(c).TeMark
                                            saveRecords("USATrialMarkEntryDet", ht, "", conSchool, tranObj)
                                        End If
                                        ' Tool details are saved after the detail row exists, so
                                        ' trialEntryDetId holds either the found id or the new
                                        ' one. Grade entries pass gradeId, and mark entries pass
                                        ' 0. dtOnline is passed as an empty table.
                                        If toolId > 0 Then
                                            If entryMethod = "Grade" Then
                                                saveToolDetails(studentMarkLists(i).StudentMarkDetails(c).TeMark, toolId, strattendance, trialEntryDetId, dtOnline, tranObj, gradeId)
                                            Else
                                                saveToolDetails(studentMarkLists(i).StudentMarkDetails(c).TeMark, toolId, strattendance, trialEntryDetId, dtOnline, tranObj, 0)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Else

                    ' The sub-subject path without a tool: prepare the sub-subject entry, then
                    ' insert one row per student.
                    If toolId = 0 Then
                        getSubSubjectIds(tranObj)
                        ' When SubSubjectTrialEntryId is left at -1, an existing entry for the
                        ' selected term in cboTerm is reused if found. Otherwise a new id is
                        ' allocated and the entry header is saved before any detail row refers to
                        ' it.
                        If SubSubjectTrialEntryId = -1 Then
                            strQuery = "SELECT USASubSubjectTrialMarkEntry.SubSubjectTrialEntryId FROM USASubSubjectTrialMarkEntry WHERE (((USASubSubjectTrialMarkEntry.CourseSubSubjectTrialId)=" & SubSubjectTrialEntryId & ") AND ((USASubSubjectTrialMarkEntry.TermId)=" & cboTerm.SelectedValue & "))"
                            dtIds = getDataTable(strQuery, conSchool, tranObj)
                            If dtIds.Rows.Count > 0 Then
                                SubSubjectTrialEntryId = dtIds.Rows(0)("SubSubjectTrialEntryId")
                            Else
                                SubSubjectTrialEntryId = getNewId("SubSubjectTrialEntryId", "USASubSubjectTrialMarkEntry", conSchool, tranObj)
                                saveSubSubjectTrialMarkEntry(dtUploadDetails, tranObj)
                            End If
                        End If
                        ' Runs once per upload, after the entry id is settled, because each detail
                        ' row below refers to SubSubjectTrialEntryId.
                        saveSubSubjectTrialEntryBy(dtUploadDetails, tranObj)
                        If studentMarkLists(i).StudentMarkDetails IsNot Nothing Then
                            For c = 0 To studentMarkLists(i).StudentMarkDetails.Count - 1
                                admissionNo = studentMarkLists(i).StudentMarkDetails(c).OfflineStudentId.ToString.Remove(0, 1)
                                If isStudentExists(admissionNo, DivisionId, tranObj) Then
                                    If studentMarkLists(i).StudentMarkDetails(c).Attendance IsNot Nothing Then
                                        strattendance = studentMarkLists(i).StudentMarkDetails(c).Attendance
                                        ' Unlike the subject path, this path reads the maximum
                                        ' score whatever the entry method is. The stored values
                                        ' always follow the mark rules.
                                        strQuery = "SELECT MaxScore FROM USACourseSubSubjectTrial WHERE CourseSubSubjectTrialId=" & courseSubSubjectTrialId & " "
                                        cmd = New OleDbCommand(strQuery, conSchool, tranObj)
                                        strMax = cmd.ExecuteScalar
                                        ourRound((Convert.ToDecimal(studentMarkLists(i).StudentMarkDetails(c).TeMark) / strMax) * 100)
                                        mark = studentMarkLists(i).StudentMarkDetails(c).TeMark
                                        ' Each student gets a new detail row. No existing row is
                                        ' looked up in this path.
                                        subSubjectTrialEntryDetId = getNewId("SubSubjectTrialEntryDetId", "USASubSubjectTrialMarkEntryDet", conSchool, tranObj)
                                        ht = New Hashtable
                                        getPercentage(mark, strMax, tranObj)
                                        ' Mark and percentage are stored only for a present
                                        ' student with a mark. All other cases store null for
                                        ' both.
                                        If studentMarkLists(i).StudentMarkDetails(c).Attendance = "P" Then
                                            If studentMarkLists(i).StudentMarkDetails(c).TeMark IsNot Nothing Then
                                                ht.Add("MarkInPer", percentage)
                                                ht.Add("Mark", studentMarkLists(i).StudentMarkDetails(c).TeMark)
                                            Else
                                                ht.Add("MarkInPer", DBNull.Value)
                                                ht.Add("Mark", DBNull.Value)
                                            End If

                                        Else
                                            ht.Add("MarkInPer", DBNull.Value)
                                            ht.Add("Mark", DBNull.Value)
                                        End If

                                        ht.Add("SubSubjectTrialEntryId", SubSubjectTrialEntryId)
                                        ht.Add("AdmissionNo", admissionNo)
                                        ' GradeId is written as-is here, with no null
                                        ' substitution.
                                        ht.Add("GradeId", gradeId)
                                        ht.Add("Attendance", strSQL(studentMarkLists(i).StudentMarkDetails(c).Attendance))

                                        ht.Add("SubSubjectTrialEntryDetId", subSubjectTrialEntryDetId)
                                        saveRecords("USASubSubjectTrialMarkEntryDet", ht, "", conSchool, tranObj)
                                    End If
                                End If
                            Next
                        End If
                    Else
                        ' Tool

                        getSubSubjectIds(tranObj)
                        ' The sub-subject tool path: prepare the ids, then update or insert one
                        ' row per student, and save the tool details after each row.
                        saveSubSubjectTrialEntryBy(dtUploadDetails, tranObj)
                        If studentMarkLists(i).StudentMarkDetails IsNot Nothing Then
                            For c = 0 To studentMarkLists(i).StudentMarkDetails.Count - 1

                                admissionNo = ""
                                subSubjectTrialEntryDetId = 0
                                courseSubSubjectTrialToolId = 0
                                ' strMax is cleared for each student, so a grade entry's 0 never
                                ' carries over to the next student's mark calculation.
                                strMax = ""
                                admissionNo = studentMarkLists(i).StudentMarkDetails(c).OfflineStudentId.ToString.Remove(0, 1)
                                If isStudentExists(admissionNo, DivisionId, tranObj) Then
                                    If studentMarkLists(i).StudentMarkDetails(c).Attendance IsNot Nothing Then
                                        strattendance = studentMarkLists(i).StudentMarkDetails(c).Attendance.ToString
                                        If entryMethod = "Mark" Then
                                            strQuery = "SELECT MaxScore FROM USACourseSubSubjectTrial WHERE CourseSubSubjectTrialId=" & courseSubSubjectTrialId & " "
                                            cmd = New OleDbCommand(strQuery, conSchool, tranObj)
                                            strMax = cmd.ExecuteScalar
                                            ourRound((Convert.ToDecimal(studentMarkLists(i).StudentMarkDetails(c).TeMark) / strMax) * 100)
                                        Else
                                            strMax = 0
                                        End If
                                        ' Looks for this student's existing row under the current
                                        ' sub-subject entry, using the same numeric
                                        ' admission-number match as the subject path.
                                        strQuery = "SELECT SubSubjectTrialEntryDetId,Mark FROM USASubSubjectTrialMarkEntryDet WHERE SubSubjectTrialEntryId=" & SubSubjectTrialEntryId & " AND AdmissionNo=" & Long.Parse(admissionNo) & ""
                                        dtIds = getDataTable(strQuery, conSchool, tranObj)

                                        If dtIds.Rows.Count > 0 Then
                                            subSubjectTrialEntryDetId = dtIds.Rows(0)("SubSubjectTrialEntryDetId")
                                            If entryMethod = "Grade" Then
                                                mark = 0
                                                Grade = studentMarkLists(i).StudentMarkDetails(c).TeGrade
                                            Else
                                                ' In the mark path the stored Mark is loaded into
                                                ' dblTotal, with null treated as 0. The incoming
                                                ' mark is then added to it.
                                                If IsDBNull(dtIds.Rows(0)("Mark")) = False Then
                                                    dblTotal = dtIds.Rows(0)("Mark")
                                                Else
                                                    dblTotal = 0
                                                End If
                                            End If
                                            ' The row keeps a running sum across tool uploads. For
                                            ' example, a stored 12 plus an incoming 8 gives a mark
                                            ' of 20, and the percentage is then computed on 20.
                                            mark = dblTotal + studentMarkLists(i).StudentMarkDetails(c).TeMark
                                            getPercentage(mark, strMax, tranObj)
                                            ht = New Hashtable
                                            If entryMethod = "Mark" Then
                                                If studentMarkLists(i).StudentMarkDetails(c).Attendance = "P" Then
                                                    If studentMarkLists(i).StudentMarkDetails(c).TeMark IsNot Nothing Then
                                                        ht.Add("MarkInPer", percentage)
                                                        ht.Add("Mark", mark)
                                                    Else
                                                        ht.Add("Mark", DBNull.Value)
                                                        ht.Add("MarkInPer", DBNull.Value)
                                                    End If
                                                Else
                                                    ht.Add("Mark", DBNull.Value)
                                                    ht.Add("MarkInPer", DBNull.Value)
                                                End If
                                            Else
                                                ht.Add("Mark", DBNull.Value)
                                                ht.Add("MarkInPer", DBNull.Value)
                                            End If


                                            If studentMarkLists(i).StudentMarkDetails(c).Attendance = "P" Then
                                                ht.Add("GradeId", gradeId)
                                            Else
                                                If toolId <> 0 And entryMethod = "Grade" Then
                                                    ht.Add("GradeId", DBNull.Value)
                                                Else
                                                    ht.Add("GradeId", DBNull.Value)
                                                End If
                                            End If
                                            ht.Add("Attendance", strSQL(studentMarkLists(i).StudentMarkDetails(c).Attendance))
                                            ' Rewrites only this student's row, identified by
                                            ' detail id, entry id and admission number.
                                            saveRecords("USASubSubjectTrialMarkEntryDet", ht, " SubSubjectTrialEntryDetId=" & subSubjectTrialEntryDetId & " AND SubSubjectTrialEntryId=" & SubSubjectTrialEntryId & " AND AdmissionNo=" & Long.Parse(admissionNo) & "", conSchool, tranObj)
                                        Else
                                            ' The insert path starts from the incoming mark alone,
                                            ' because there is no stored mark to add to.
                                            subSubjectTrialEntryDetId = getNewId("SubSubjectTrialEntryDetId", "USASubSubjectTrialMarkEntryDet", conSchool, tranObj)
                                            If entryMethod = "Grade" Then
                                                mark = 0
                                                Grade = studentMarkLists(i).StudentMarkDetails(c).TeGrade
                                            Else
                                                mark = studentMarkLists(i).StudentMarkDetails(c).TeMark
                                            End If
                                            getPercentage(mark, strMax, tranObj)
                                            ht = New Hashtable
                                            ht.Add("SubSubjectTrialEntryId", SubSubjectTrialEntryId)
                                            ht.Add("AdmissionNo", admissionNo)
                                            If entryMethod = "Mark" Then
                                                If studentMarkLists(i).StudentMarkDetails(c).Attendance = "P" Then
                                                    If studentMarkLists(i).StudentMarkDetails(c).TeMark IsNot Nothing Then
                                                        ht.Add("MarkInPer", percentage)
                                                        ht.Add("Mark", mark)
                                                    Else
                                                        ht.Add("Mark", DBNull.Value)
                                                        ht.Add("MarkInPer", DBNull.Value)
                                                    End If
                                                Else
                                                    ht.Add("Mark", DBNull.Value)
                                                    ht.Add("MarkInPer", DBNull.Value)
                                                End If
                                            Else
                                                ht.Add("Mark", DBNull.Value)
                                                ht.Add("MarkInPer", DBNull.Value)
                                            End If

                                            If studentMarkLists(i).StudentMarkDetails(c).Attendance = "P" Then
                                                ht.Add("GradeId", gradeId)
                                            Else
                                                If toolId <> 0 And entryMethod = "Grade" Then
                                                    ht.Add("GradeId", DBNull.Value)
                                                Else
                                                    ht.Add("GradeId", DBNull.Value)
                                                End If
                                            End If
                                            ht.Add("Attendance", strSQL(studentMarkLists(i).StudentMarkDetails(c).Attendance))
                                            ht.Add("SubSubjectTrialEntryDetId", subSubjectTrialEntryDetId)
                                            ' Adds the incoming mark to dblTotal after the row
                                            ' values are set. The next student found in the update
                                            ' path overwrites the total with its own stored mark.
                                            dblTotal = dblTotal + studentMarkLists(i).StudentMarkDetails(c).TeMark
                                            saveRecords("USASubSubjectTrialMarkEntryDet", ht, "", conSchool, tranObj)
                                        End If

                                        ' As in the subject path, tool details are saved after the
                                        ' row, using the found or newly allocated detail id.
                                        If toolId > 0 Then
                                            If entryMethod = "Grade" Then
                                                saveSubSubjectToolDetails(studentMarkLists(i).StudentMarkDetails(c).TeMark, toolId, strattendance, subSubjectTrialEntryDetId, dtOnline, tranObj, gradeId)
                                            Else
                                                saveSubSubjectToolDetails(studentMarkLists(i).StudentMarkDetails(c).TeMark, toolId, strattendance, subSubjectTrialEntryDetId, dtOnline, tranObj, 0)
                                            End If

                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next
            ' Runs once, after every upload has been written, and inside the same transaction. It
            ' is not reached when the list is empty.
            update(tranObj)


            ' Reached only after both passes complete without an exception. Any exception leaves
            ' the transaction for the caller to handle.
            Return True
        Else
            Return False
        End If


    End Function
End Class
