Imports System.Data.OleDb
Imports telviLioOnline
Imports Newtonsoft.Json
Imports System.IO

Partial Public Class frmUASDownloadMarks
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Processes the downloaded JSON of mark uploads one upload at a time. It looks up each
    ''' upload's identifiers on con, then replaces the stored student marks through conSchool and
    ''' tranObj. Uploads with no sub-subject and no tool go to the trial tables. Uploads with a
    ''' sub-subject go to the sub-subject tables. The function ends with True when the file held at
    ''' least one upload and False when the list is empty.
    ''' </summary>
    Private Function readMarks_OLD(ByVal con As OleDbConnection, ByVal tranObj As OleDbTransaction) As String
        Dim j, k As Integer
        Dim strQuery As String
        Dim dtTrialEntryDet, dtDetails As DataTable

        dtTrialEntryDet = New DataTable
        dtDetails = New DataTable

        Dim attendance As String
        Dim maxMarks, marks As String

        'Read Json local directory
        Dim studArr As List(Of StudMarkList)
        ' The path joins downloadFolder and strOnlineResponse with a backslash. The file must hold
        ' a JSON array, because a JSON null deserializes to Nothing and the Count check below
        ' needs a list.
        studArr = JsonConvert.DeserializeObject(Of List(Of StudMarkList))(File.ReadAllText(downloadFolder & "\" & strOnlineResponse))

        ' Both id lists are rebuilt from empty on every call. strUploadedIds keeps each id with
        ' its leading character, while strIdtoUpdate keeps only the numeric part.
        strUploadedIds = ""
        strIdtoUpdate = ""

        If studArr.Count > 0 Then
            For i = 0 To studArr.Count - 1

                ' These shared fields are read by getIds, saveTrialMarkEntry and the other
                ' helpers, so they are cleared for each upload. Without this, an upload whose
                ' lookup returns no row would carry over the previous upload's identifiers.
                toolId = 0
                optionSubjectId = 0
                subSubjectId = 0
                courseSubid = 0
                termId = 0
                DivisionId = 0
                subjectId = 0
                staffId = 0
                trialId = 0

                Dim strUploadId As String
                strUploadId = studArr(i).OfflineUploadedId

                'To remove the 1st character infront of numerical value
                Dim uploadId As Long
                ' Remove(0, 1) drops the first character, and the rest is converted implicitly to
                ' Long, so "X1234" becomes 1234. Any non-digit after the first character makes the
                ' conversion fail.
                uploadId = strUploadId.Remove(0, 1)

                ' The ids accumulate as comma-separated lists. For uploads "X12" and "X15",
                ' strIdtoUpdate ends as "12,15" and strUploadedIds ends as "X12,X15".
                If strIdtoUpdate = "" Then
                    strIdtoUpdate = uploadId.ToString
                Else
                    strIdtoUpdate = strIdtoUpdate & "," & uploadId.ToString
                End If

                If strUploadedIds = "" Then
                    strUploadedIds = strUploadId
                Else
                    strUploadedIds = strUploadedIds & "," & strUploadId
                End If
                entryMethod = studArr(i).EntryMethod

                entryDateTime = studArr(i).EntryDate
                ' EntryDate is split on "T", so a value of the form dateTtime yields the date part
                ' at index 0 and the time part at index 1.
                entryDate = Split(entryDateTime, "T")
                ' The join with USACourseSubject adds SubjectId to the upload's staff, division,
                ' term, trial, option, sub-subject and tool ids. Only this query runs on con;
                ' every later read and write uses conSchool.
                strQuery = "SELECT USAUploadMarkEntryeSSOnline.StaffId, USAUploadMarkEntryeSSOnline.DivisionId, USAUploadMarkEntryeSSOnline.OptionSubjectId, USAUploadMarkEntryeSSOnline.SubSubjectId, USAUploadMarkEntryeSSOnline.ToolId, USAUploadMarkEntryeSSOnline.TermId, USAUploadMarkEntryeSSOnline.TrialId, USACourseSubject.SubjectId,USAUploadMarkEntryeSSOnline.CourseSubjectId
                        FROM USACourseSubject INNER JOIN USAUploadMarkEntryeSSOnline ON USACourseSubject.CourseSubjectId = USAUploadMarkEntryeSSOnline.CourseSubjectId WHERE UploadId= " & uploadId & ""
                dtUploadDetails = getDataTable(strQuery, con, tranObj)

                ' Only the first matching row is used. When nothing matches, every id stays zero
                ' from the reset above, so the upload takes the trial branch with zero
                ' identifiers.
                If dtUploadDetails.Rows.Count > 0 Then
                    courseSubid = CInt(dtUploadDetails.Rows(0).Item("CourseSubjectId"))
                    termId = CLng(dtUploadDetails.Rows(0).Item("TermId"))
                    DivisionId = CLng(dtUploadDetails.Rows(0).Item("DivisionId"))
                    subjectId = CLng(dtUploadDetails.Rows(0).Item("SubjectId"))
                    staffId = CLng(dtUploadDetails.Rows(0).Item("StaffId"))

                    ' OptionSubjectId, SubSubjectId and ToolId may be NULL, and in that case they
                    ' keep zero. These zero values then decide which branch handles the upload.
                    If Not (IsDBNull(dtUploadDetails.Rows(0).Item("OptionSubjectId"))) Then
                        subjectId = CLng(dtUploadDetails.Rows(0).Item("SubjectId"))
                        optionSubjectId = CStr(dtUploadDetails.Rows(0).Item("OptionSubjectId"))
                    End If
                    If Not (IsDBNull(dtUploadDetails.Rows(0).Item("SubSubjectId"))) Then
                        subjectId = CLng(dtUploadDetails.Rows(0).Item("SubjectId"))
                        subSubjectId = CStr(dtUploadDetails.Rows(0).Item("SubSubjectId"))
                    End If
                    If Not (IsDBNull(dtUploadDetails.Rows(0).Item("ToolId"))) Then
                        toolId = CLng(dtUploadDetails.Rows(0).Item("ToolId"))
                    End If
                    trialId = CStr(dtUploadDetails.Rows(0).Item("TrialId"))
                End If

                ' A nonzero subSubjectId sends the upload to the sub-subject tables. Otherwise
                ' only uploads with toolId zero are saved. An upload with a tool only has its ids
                ' added to the lists above.
                If subSubjectId = 0 Then
                    If toolId = 0 Then
                        ' getIds must run first because it sets trialEntryId and
                        ' courseSubjectTrialId. Both are read by saveTrialMarkEntryBy, the delete
                        ' loop and the MaxMark query below.
                        getIds(tranObj)
                        saveTrialMarkentryBy(dtUploadDetails, tranObj)

                        'Load all the students of the selected divisions
                        If cboCourse.SelectedValue <> gCnstAll Then
                            If cboCourse.SelectedValue <> gCnstCustom Then
                                ' The student list depends on the course combo. A single course
                                ' filters on that CourseID, the custom choice uses the
                                ' comma-separated ids held in cboCourse.Tag, and "all" filters by
                                ' division only. Every variant keeps only students with
                                ' TerminationStatus 0, and the empty text columns are placeholders
                                ' for the grid layout.
                                strQuery = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual," & "'' AS Attendance," & "'' AS Mark," & "'' AS Percentage," & "'' AS Grade," & "'' AS GradeId," & "'' AS Description," & "'' AS TrialEntryDetId" _
                             & " FROM Students " _
                             & " WHERE Students.CourseID=" & cboCourse.SelectedValue & " AND Students.DivisionID=" & DivisionId _
                             & " AND Students.TerminationStatus=0"
                            Else
                                strQuery = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual," & "'' AS Attendance," & "'' AS Mark," & "'' AS Percentage," & "'' AS Grade," & "'' AS GradeId," & "'' AS Description," & "'' AS TrialEntryDetId" _
                            & " FROM Students " _
                            & " WHERE Students.CourseID IN (" & cboCourse.Tag & ") AND Students.DivisionID=" & DivisionId _
                            & " AND Students.TerminationStatus=0"
                            End If
                        Else
                            strQuery = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual," & "'' AS Attendance," & "'' AS Mark," & "'' AS Percentage," & "'' AS Grade," & "'' AS GradeId," & "'' AS Description," & "'' AS TrialEntryDetId" _
                                   & " FROM Students " _
                                   & " WHERE  Students.DivisionID=" & DivisionId _
                                   & " AND Students.TerminationStatus=0"
                        End If

                        ' For an option subject, the list is narrowed to students recorded in
                        ' USAStudentOptions for this course subject and option.
                        If optionSubjectId <> 0 Then
                            strQuery = strQuery & " AND AdmissionNo IN(SELECT USAStudentOptions.AdmissionNo FROM USAStudentOptions WHERE USAStudentOptions.CourseSubjectId=" & courseSubid & " And USAStudentOptions.SubjectId=" & optionSubjectId & ")"
                        End If
                        strQuery = strQuery & " ORDER BY ClassNo,Name "
                        dtDetails = New DataTable
                        ' When no transaction is supplied, the overload without tranObj is used.
                        If tranObj Is Nothing = True Then
                            dtDetails = getDataTable(strQuery, conSchool)
                        Else
                            dtDetails = getDataTable(strQuery, conSchool, tranObj)
                        End If

                        'deleting existing mark details
                        If dtDetails.Rows.Count > 0 Then
                            ' For each enrolled student, the existing detail row under this trial
                            ' entry is deleted, so the inserts below replace old marks instead of
                            ' duplicating them. trialEntryDetId is assigned only when a row is
                            ' found. The AdmissionNo condition in the DELETE keeps a leftover id
                            ' from removing another student's row.
                            For k = 0 To dtDetails.Rows.Count - 1
                                strQuery = "SELECT TrialEntryDetId FROM USATrialMarkEntryDet WHERE TrialEntryId=" & trialEntryId & " AND AdmissionNo=" & dtDetails.Rows(k).Item("AdmissionNo") & ""
                                dtTrialEntryDet = getDataTable(strQuery, conSchool, tranObj)
                                If dtTrialEntryDet.Rows.Count > 0 Then
                                    trialEntryDetId = CLng(dtTrialEntryDet.Rows(0).Item("TrialEntryDetId"))
                                End If
                                If trialEntryDetId <> 0 Then
                                    strQuery = "DELETE FROM USATrialMarkEntryDet WHERE TrialEntryDetId=" & trialEntryDetId & " AND AdmissionNo=" & dtDetails.Rows(k).Item("AdmissionNo") & ""
                                    cmd = New OleDbCommand(strQuery, conSchool, tranObj)
                                    cmd.ExecuteNonQuery()
                                End If
                            Next
                        End If
                        ' Inserts follow the uploaded students, not the enrolled list. An uploaded
                        ' student is saved whether or not they appeared in dtDetails.
                        For j = 0 To studArr(i).StudentMarkDetails.Count - 1
                            admissionNo = ""
                            ' These values are cleared per student so that no identifier from the
                            ' previous student reaches the new row.
                            trialEntryDetId = 0
                            courseSubjectTrialToolId = 0
                            ' OfflineStudentId loses its first character in the same way the
                            ' upload id does.
                            admissionNo = studArr(i).StudentMarkDetails(j).OfflineStudentId.ToString.Remove(0, 1)
                            ' Entries without an Attendance value are skipped. Such a student ends
                            ' with no detail row if one was deleted above.
                            If studArr(i).StudentMarkDetails(j).Attendance IsNot Nothing Then

                                attendance = studArr(i).StudentMarkDetails(j).Attendance

                                If entryMethod = "Mark" Then
                                    ' Mark entries read MaxMark for the trial chosen by getIds.
                                    ' Because maxMarks is a String, the scalar is held as text and
                                    ' converted back to a number in the arithmetic.
                                    strQuery = "SELECT MaxMark FROM USACourseSubjectTrial WHERE CourseSubjectTrialId=" & courseSubjectTrialId & " "
                                    cmd = New OleDbCommand(strQuery, conSchool, tranObj)
                                    maxMarks = cmd.ExecuteScalar
                                    ' The expression gives the mark as a percentage of the
                                    ' maximum, so 18 out of 25 gives 72.
                                    ourRound(((studArr(i).StudentMarkDetails(j).TeMark) / maxMarks) * 100)
                                Else
                                    maxMarks = 0
                                End If
                                marks = studArr(i).StudentMarkDetails(j).TeMark
                                ' The new detail id comes from getNewId inside the same
                                ' transaction, before the row is built.
                                trialEntryDetId = getNewId("TrialEntryDetId", "USATrialMarkEntryDet", conSchool, tranObj)
                                ' Grade entries force marks to 0 and take Grade from TeGrade
                                ' before getPercentage runs. The stored GradeId is the shared
                                ' gradeId field, which this method never assigns.
                                If entryMethod = "Grade" Then
                                    marks = 0
                                    Grade = studArr(i).StudentMarkDetails(j).TeGrade
                                End If
                                getPercentage(marks, maxMarks, tranObj)

                                ' The keys are USATrialMarkEntryDet column names passed to
                                ' saveRecords. Mark entries always store the raw mark but store
                                ' the percentage only when attendance is "P". Grade entries store
                                ' NULL for both.
                                ht = New Hashtable
                                ht.Add("TrialEntryId", trialEntryId)
                                ht.Add("AdmissionNo", admissionNo)
                                If entryMethod = "Mark" Then
                                    ht.Add("Mark", studArr(i).StudentMarkDetails(j).TeMark)
                                    If studArr(i).StudentMarkDetails(j).Attendance = "P" Then
                                        ht.Add("MarkInPer", percentage)
                                    Else
                                        ht.Add("MarkInPer", DBNull.Value)
                                    End If
                                Else
                                    ht.Add("Mark", DBNull.Value)
                                    ht.Add("MarkInPer", DBNull.Value)
                                End If
                                ht.Add("GradeId", gradeId)
                                ' Attendance is passed through strSQL before it is stored.
                                ht.Add("Attendance", strSQL(studArr(i).StudentMarkDetails(j).Attendance))
                                ht.Add("Description", DBNull.Value)
                                ht.Add("TrialEntryDetId", trialEntryDetId)

                                saveRecords("USATrialMarkEntryDet", ht, "", conSchool, tranObj)
                            End If
                        Next
                    End If
                Else

                    ' getSubSubjectIds runs first because it sets SubSubjectTrialEntryId,
                    ' courseSubSubjectTrialId and the other sub-subject ids used below.
                    getSubSubjectIds(tranObj)
                    ' When the entry id is still -1, a header is looked up by that value and the
                    ' selected term. If none is found, a new id is generated and the header is
                    ' written through saveSubSubjectTrialMarkEntry.
                    If SubSubjectTrialEntryId = -1 Then
                        strQuery = "SELECT USASubSubjectTrialMarkEntry.SubSubjectTrialEntryId FROM USASubSubjectTrialMarkEntry WHERE (((USASubSubjectTrialMarkEntry.CourseSubSubjectTrialId)=" & SubSubjectTrialEntryId & ") AND ((USASubSubjectTrialMarkEntry.TermId)=" & cboTerm.SelectedValue & "))"
                        dtTrialEntryDet = getDataTable(strQuery, conSchool, tranObj)
                        If dtTrialEntryDet.Rows.Count > 0 Then
                            SubSubjectTrialEntryId = CLng(dtTrialEntryDet.Rows(0).Item("SubSubjectTrialEntryId"))
                        Else
                            SubSubjectTrialEntryId = getNewId("SubSubjectTrialEntryId", "USASubSubjectTrialMarkEntry", conSchool, tranObj)
                            'saving the records
                            saveSubSubjectTrialMarkEntry(dtUploadDetails, tranObj)
                        End If
                    End If
                    ' This runs for every sub-subject upload, whether the header was found earlier
                    ' or created just above.
                    saveSubSubjectTrialEntryBy(dtUploadDetails, tranObj)

                    'Load all the students of the selected divisions
                    If cboCourse.SelectedValue <> gCnstAll Then
                        If cboCourse.SelectedValue <> gCnstCustom Then
                            ' These are the same three course-combo variants as in the trial
                            ' branch. This branch has no option-subject filter.
                            strQuery = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual," & "'' AS Attendance," & "'' AS Mark," & "'' AS Percentage," & "'' AS Grade," & "'' AS GradeId," & "'' AS Description," & "'' AS TrialEntryDetId" _
                         & " FROM Students " _
                         & " WHERE Students.CourseID=" & cboCourse.SelectedValue & " AND Students.DivisionID=" & DivisionId _
                         & " AND Students.TerminationStatus=0"
                        Else
                            strQuery = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual," & "'' AS Attendance," & "'' AS Mark," & "'' AS Percentage," & "'' AS Grade," & "'' AS GradeId," & "'' AS Description," & "'' AS TrialEntryDetId" _
                        & " FROM Students " _
                        & " WHERE Students.CourseID IN (" & cboCourse.Tag & ") AND Students.DivisionID=" & DivisionId _
                        & " AND Students.TerminationStatus=0"
                        End If
                    Else
                        strQuery = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual," & "'' AS Attendance," & "'' AS Mark," & "'' AS Percentage," & "'' AS Grade," & "'' AS GradeId," & "'' AS Description," & "'' AS TrialEntryDetId" _
                               & " FROM Students " _
                               & " WHERE  Students.DivisionID=" & DivisionId _
                               & " AND Students.TerminationStatus=0"
                    End If
                    strQuery = strQuery & " ORDER BY ClassNo,Name "
                    dtDetails = New DataTable
                    If tranObj Is Nothing = True Then
                        dtDetails = getDataTable(strQuery, conSchool)
                    Else
                        dtDetails = getDataTable(strQuery, conSchool, tranObj)
                    End If

                    'deleting existing mark details
                    If dtDetails.Rows.Count > 0 Then
                        ' This is the same replace-by-delete step as the trial branch, run against
                        ' USASubSubjectTrialMarkEntryDet. Each DELETE is limited to the current
                        ' student by AdmissionNo.
                        For k = 0 To dtDetails.Rows.Count - 1
                            strQuery = "SELECT SubSubjectTrialEntryDetId FROM USASubSubjectTrialMarkEntryDet WHERE SubSubjectTrialEntryId=" & SubSubjectTrialEntryId & " AND AdmissionNo=" & dtDetails.Rows(k).Item("AdmissionNo") & ""
                            dtTrialEntryDet = getDataTable(strQuery, conSchool, tranObj)
                            If dtTrialEntryDet.Rows.Count > 0 Then
                                subSubjectTrialEntryDetId = CLng(dtTrialEntryDet.Rows(0).Item("SubSubjectTrialEntryDetId"))
                            End If
                            If subSubjectTrialEntryDetId <> 0 Then
                                strQuery = "DELETE FROM USASubSubjectTrialMarkEntryDet WHERE subSubjectTrialEntryDetId=" & subSubjectTrialEntryDetId & " AND AdmissionNo=" & dtDetails.Rows(k).Item("AdmissionNo") & " "
                                cmd = New OleDbCommand(strQuery, conSchool, tranObj)
                                cmd.ExecuteNonQuery()
                            End If
                        Next
                    End If
                    ' Unlike the trial branch, the previous student's detail id is not cleared
                    ' here. It is always overwritten by getNewId before a row is saved.
                    For j = 0 To studArr(i).StudentMarkDetails.Count - 1
                        admissionNo = studArr(i).StudentMarkDetails(j).OfflineStudentId.ToString.Remove(0, 1)

                        If studArr(i).StudentMarkDetails(j).Attendance IsNot Nothing Then

                            attendance = studArr(i).StudentMarkDetails(j).Attendance

                            ' MaxScore is read from USACourseSubSubjectTrial for every student.
                            ' This branch makes no distinction between Mark and Grade entries.
                            strQuery = "SELECT MaxScore FROM USACourseSubSubjectTrial WHERE CourseSubSubjectTrialId=" & courseSubSubjectTrialId & " "
                            cmd = New OleDbCommand(strQuery, conSchool, tranObj)
                            maxMarks = cmd.ExecuteScalar
                            ourRound(((studArr(i).StudentMarkDetails(j).TeMark) / maxMarks) * 100)

                            marks = studArr(i).StudentMarkDetails(j).TeMark

                            subSubjectTrialEntryDetId = getNewId("SubSubjectTrialEntryDetId", "USASubSubjectTrialMarkEntryDet", conSchool, tranObj)
                            ht = New Hashtable

                            getPercentage(marks, maxMarks, tranObj)
                            ' Students whose attendance is not "P" get NULL for both the mark and
                            ' the percentage. The trial branch, by contrast, keeps the raw mark
                            ' for them.
                            If studArr(i).StudentMarkDetails(j).Attendance = "P" Then
                                ht.Add("MarkInPer", percentage)
                                ht.Add("Mark", studArr(i).StudentMarkDetails(j).TeMark)
                            Else
                                ht.Add("MarkInPer", DBNull.Value)
                                ht.Add("Mark", DBNull.Value)
                            End If
                            ht.Add("SubSubjectTrialEntryId", SubSubjectTrialEntryId)
                            ht.Add("AdmissionNo", admissionNo)
                            ht.Add("GradeId", gradeId)
                            ht.Add("Attendance", strSQL(studArr(i).StudentMarkDetails(j).Attendance))
                            ht.Add("SubSubjectTrialEntryDetId", subSubjectTrialEntryDetId)

                            ' Each row is saved through saveRecords on conSchool inside the same
                            ' transaction as the deletes above.
                            saveRecords("USASubSubjectTrialMarkEntryDet", ht, "", conSchool, tranObj)
                        End If
                    Next
                End If
            Next
            ' This is reached after every upload in the file has been processed.
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Resolves the assessment, trial and trial-entry ids for the current courseSubid, termId and
    ''' DivisionId. It creates the USATrialMarkEntry header when none exists. All results are
    ''' returned through shared fields.
    ''' </summary>
    Private Sub getIds(Optional ByVal tranObj As OleDbTransaction = Nothing)
        Dim strSql As String
        Dim cmd As OleDbCommand

        cmd = New OleDbCommand

        ' A value of -1 means not found. trialEntryById keeps -1 whenever a new header is created.
        trialEntryId = -1
        trialEntryById = -1

        ' The assessment comes from the cboAssessment selection. When no row matches,
        ' courseSubAssessmentId keeps whatever value it held before.
        strSql = "SELECT USACourseSubjectAssessment.CourseSubjectAssessmentId
                    FROM USACourseSubjectAssessment
                    WHERE CourseSubjectId= " & courseSubid & " AND AssessmentId=" & cboAssessment.SelectedValue & ""

        ' Each command is bound to tranObj only when a transaction is supplied.
        If tranObj Is Nothing = True Then
            cmd = New OleDbCommand(strSql, conSchool)
        Else
            cmd = New OleDbCommand(strSql, conSchool, tranObj)
        End If
        ' ExecuteScalar runs once to test for a row and again to read its value.
        If cmd.ExecuteScalar IsNot Nothing Then
            courseSubAssessmentId = CLng(cmd.ExecuteScalar)
        End If

        ' This call must come before the next query, which reads the courseSubjectTrialId it sets.
        getCourseSubjectTrialId(tranObj)

        ' An existing header is matched on trial, course subject and the termId taken from the
        ' upload.
        strSql = "Select USATrialMarkEntry.TrialEntryId FROM USATrialMarkEntry WHERE USATrialMarkEntry.CourseSubjectTrialId=" & courseSubjectTrialId & " AND USATrialMarkEntry.CourseSubjectId=" & courseSubid & " AND TermId=" & termId & ""
        If tranObj Is Nothing = True Then
            cmd = New OleDbCommand(strSql, conSchool)
        Else
            cmd = New OleDbCommand(strSql, conSchool, tranObj)
        End If
        If cmd.ExecuteScalar IsNot Nothing Then
            trialEntryId = CLng(cmd.ExecuteScalar)
            ' The entry-by row is matched on the header and division, and on the subject when
            ' optionSubjectId is included.
            strSql = "Select USATrialEntryBy.TrialEntryById FROM USATrialEntryBy WHERE USATrialEntryBy.TrialEntryId=" & trialEntryId & " And USATrialEntryBy.DivisionId=" & DivisionId
            If IsDBNull(optionSubjectId) = False Then
                strSql = strSql & " And USATrialEntryBy.SubjectId =" & optionSubjectId
            End If
            If tranObj Is Nothing = True Then
                cmd = New OleDbCommand(strSql, conSchool)
            Else
                cmd = New OleDbCommand(strSql, conSchool, tranObj)
            End If
            If cmd.ExecuteScalar IsNot Nothing Then
                ' When no entry-by row exists, only a new id is generated here. This method writes
                ' no USATrialEntryBy row.
                trialEntryById = CLng(cmd.ExecuteScalar)
            Else
                'generate new Id of trialEntryById
                trialEntryById = getNewId("trialEntryById", "USATrialEntryBy", conSchool, tranObj)
            End If
        Else
            'save the mark entry
            trialEntryId = getNewId("TrialEntryId", "USATrialMarkEntry", conSchool, tranObj)
            ' A new header takes its id from getNewId and is written immediately, so the later
            ' inserts have a parent row.
            saveTrialMarkEntry(tranObj)
        End If

        ' The id is appended to strTrialEntryId, which is comma-separated and never reset here.
        ' Repeated uploads for the same header therefore add the same id again.
        If trialEntryId <> -1 Then
            If strTrialEntryId <> "" Then
                strTrialEntryId = strTrialEntryId & "," & trialEntryId
            Else
                strTrialEntryId = trialEntryId
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes the USATrialMarkEntry header from shared fields. TermId here comes from cboTerm,
    ''' while getIds matched headers on the upload's termId.
    ''' </summary>
    Private Sub saveTrialMarkEntry(ByVal tranObj As OleDbTransaction)

        ht = New Hashtable
        ht.Add("TrialEntryId", trialEntryId)
        ht.Add("CourseSubjectTrialId", courseSubjectTrialId)
        ht.Add("CourseSubjectId", courseSubid)
        ht.Add("TermId", cboTerm.SelectedValue)
        saveRecords("USATrialMarkEntry", ht, "", conSchool, tranObj)
    End Sub

End Class
