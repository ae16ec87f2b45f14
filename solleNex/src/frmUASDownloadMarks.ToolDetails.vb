' Rebuilds stored marks for one assessment on the marks download form, at either subject or
' sub-subject level. getCurrentTrialIds and getSubSubjectTrialIds resolve the assessment, trial,
' entry and entered-by ids into form fields. Each then passes any entry it found to deleteMarks or
' deleteSubSubjectMarks to clear student detail rows. saveToolDetails and
' saveSubSubjectToolDetails then write one row per trial tool for a student's detail record,
' updating rows that already exist and inserting the rest. Every query runs on conSchool, inside
' tranObj when one is given, and form-level fields such as courseSubjectTrialId, dt, ht and cmd
' carry values between these calls, so the id lookups must finish before the deletes and saves
' that read them.
Imports solleNex.mdlStart


Partial Public Class frmUASDownloadMarks
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Resolves the subject-level ids for the selected assessment and term, then clears existing
    ''' marks for the trial entry it finds. Without a transaction each command runs on conSchool
    ''' alone.
    ''' </summary>
    Private Sub getCurrentTrialIds(Optional ByVal tranObj As OleDb.OleDbTransaction = Nothing)
        Dim sqlStr As String
        Dim cmd As New OleDb.OleDbCommand
        ' -1 means "not found". Resetting here means the deletion check at the end reacts only to
        ' an entry located in this call, not to one left over from an earlier course or term.
        trialEntryId = -1
        trialEntryById = -1

        sqlStr = "SELECT USACourseSubjectAssessment.CourseSubjectAssessmentId
                    FROM USACourseSubjectAssessment
                    WHERE CourseSubjectId= " & courseSubid & " AND AssessmentId=" & cboAssessment.SelectedValue & ""
        ' On a connection with a pending transaction, OleDb runs a command only if that
        ' transaction is assigned to it, so every query in this file repeats this branch.
        If tranObj Is Nothing Then
            cmd = New OleDb.OleDbCommand(sqlStr, conSchool)
        Else
            cmd = New OleDb.OleDbCommand(sqlStr, conSchool, tranObj)
        End If
        ' ExecuteScalar returns Nothing when no row matches; courseSubAssessmentId then keeps
        ' whatever value it already held. The query is executed a second time to read the value.
        If cmd.ExecuteScalar IsNot Nothing Then
            courseSubAssessmentId = cmd.ExecuteScalar
        End If
        ' Runs before the next query, which filters on courseSubjectTrialId.
        Call getCourseSubjectTrialId(tranObj)

        ' An entry is keyed by trial, course subject and term; ExecuteScalar keeps only the first
        ' column of the first matching row.
        sqlStr = "Select USATrialMarkEntry.TrialEntryId FROM USATrialMarkEntry WHERE USATrialMarkEntry.CourseSubjectTrialId=" & courseSubjectTrialId & " AND USATrialMarkEntry.CourseSubjectId=" & courseSubid & " AND TermId=" & termId & ""
        If tranObj Is Nothing Then
            cmd = New OleDb.OleDbCommand(sqlStr, conSchool)
        Else
            cmd = New OleDb.OleDbCommand(sqlStr, conSchool, tranObj)
        End If
        If cmd.ExecuteScalar IsNot Nothing Then
            trialEntryId = cmd.ExecuteScalar

            ' Searched only when a trial entry exists, so trialEntryById stays -1 whenever
            ' trialEntryId is -1.
            sqlStr = "Select USATrialEntryBy.TrialEntryById FROM USATrialEntryBy WHERE USATrialEntryBy.TrialEntryId=" & trialEntryId & " And USATrialEntryBy.DivisionId=" & DivisionId
            ' When optionSubjectId holds a value, the match is narrowed to that SubjectId; DBNull
            ' leaves the match on entry and division only.
            If Not IsDBNull(optionSubjectId) Then
                sqlStr = sqlStr & " And USATrialEntryBy.SubjectId =" & optionSubjectId
            End If
            If tranObj Is Nothing Then
                cmd = New OleDb.OleDbCommand(sqlStr, conSchool)
            Else
                cmd = New OleDb.OleDbCommand(sqlStr, conSchool, tranObj)
            End If
            If cmd.ExecuteScalar IsNot Nothing Then
                trialEntryById = cmd.ExecuteScalar
            End If
        End If

        ' The delete runs only for an entry found above, and inside the same transaction as the
        ' lookups.
        If trialEntryId <> -1 Then
            Call deleteMarks(trialEntryId, tranObj)
        End If

    End Sub

    ''' <summary>
    ''' Sub-subject counterpart of getCurrentTrialIds. It resets the sub-subject entry ids, resolves
    ''' them for the selected assessment, division and term, and clears marks through
    ''' deleteSubSubjectMarks.
    ''' </summary>
    Private Sub getSubSubjectTrialIds(Optional ByVal tranObj As OleDb.OleDbTransaction = Nothing)
        Dim sqlStr As String
        Dim cmd As New OleDb.OleDbCommand
        trialEntryId = -1
        SubSubjectTrialEntryById = -1
        SubSubjectTrialEntryId = -1
        sqlStr = "SELECT USACourseSubjectAssessment.CourseSubjectAssessmentId
                    FROM USACourseSubjectAssessment
                    WHERE CourseSubjectId= " & courseSubid & " AND AssessmentId=" & cboAssessment.SelectedValue & ""
        If tranObj Is Nothing Then
            cmd = New OleDb.OleDbCommand(sqlStr, conSchool)
        Else
            cmd = New OleDb.OleDbCommand(sqlStr, conSchool, tranObj)
        End If
        If cmd.ExecuteScalar IsNot Nothing Then
            courseSubAssessmentId = cmd.ExecuteScalar
        End If
        Call getCourseSubjectTrialId(tranObj)
        ' This join reads courseSubSubjectTrialId as it stands at this point;
        ' getCourseSubSubjectTrialId is called only after it, so moving that call changes which
        ' value the join sees.
        sqlStr = "SELECT USATrialMarkEntry.TrialEntryId
                FROM ((USACourseSubjectTrial INNER JOIN USATrialMarkEntry ON USACourseSubjectTrial.CourseSubjectTrialId = USATrialMarkEntry.CourseSubjectTrialId) INNER JOIN USACourseSubSubjectTrial ON USACourseSubjectTrial.CourseSubjectTrialId = USACourseSubSubjectTrial.CourseSubjectTrialId) INNER JOIN USASubSubjectTrialMarkEntry ON USACourseSubSubjectTrial.CourseSubSubjectTrialId = USASubSubjectTrialMarkEntry.CourseSubSubjectTrialId
                WHERE (((USACourseSubSubjectTrial.CourseSubSubjectTrialId)=" & courseSubSubjectTrialId & ") AND ((USATrialMarkEntry.CourseSubjectTrialId)=" & courseSubjectTrialId & "))"
        If tranObj Is Nothing Then
            cmd = New OleDb.OleDbCommand(sqlStr, conSchool)
        Else
            cmd = New OleDb.OleDbCommand(sqlStr, conSchool, tranObj)
        End If
        If cmd.ExecuteScalar IsNot Nothing Then
            trialEntryId = cmd.ExecuteScalar
        End If
        Call getCourseSubSubjectTrialId(tranObj)
        ' A sub-subject entry is keyed by sub-subject trial, course subject and term, matching the
        ' subject-level key above.
        sqlStr = "SELECT USASubSubjectTrialMarkEntry.SubSubjectTrialEntryId
                            FROM USASubSubjectTrialMarkEntry
                            WHERE USASubSubjectTrialMarkEntry.CourseSubSubjectTrialId=" & courseSubSubjectTrialId & " AND CourseSubjectId=" & courseSubid & " AND TermId=" & termId & ""
        If tranObj Is Nothing Then
            cmd = New OleDb.OleDbCommand(sqlStr, conSchool)
        Else
            cmd = New OleDb.OleDbCommand(sqlStr, conSchool, tranObj)
        End If
        If cmd.ExecuteScalar IsNot Nothing Then
            SubSubjectTrialEntryId = cmd.ExecuteScalar
            ' Unlike the subject-level lookup, this one matches on division only and never filters
            ' by SubjectId.
            sqlStr = "Select USASubSubjectTrialEntryBy.SubSubjectTrialEntryById FROM USASubSubjectTrialEntryBy WHERE USASubSubjectTrialEntryBy.SubSubjectTrialEntryId=" & SubSubjectTrialEntryId & " And USASubSubjectTrialEntryBy.DivisionId=" & DivisionId
            If tranObj Is Nothing Then
                cmd = New OleDb.OleDbCommand(sqlStr, conSchool)
            Else
                cmd = New OleDb.OleDbCommand(sqlStr, conSchool, tranObj)
            End If
            If cmd.ExecuteScalar IsNot Nothing Then
                SubSubjectTrialEntryById = cmd.ExecuteScalar
            End If
        End If
        ' Only the sub-subject entry id drives the delete; trialEntryId found by the join is left
        ' in the form field for other code.
        If SubSubjectTrialEntryId <> -1 Then
            Call deleteSubSubjectMarks(SubSubjectTrialEntryId, tranObj)
        End If

    End Sub

    ''' <summary>
    ''' Removes each current student's sub-subject mark detail for entry trialId, but only while no
    ''' tool is selected in the form field toolId. The student list follows the course combo.
    ''' </summary>
    Private Sub deleteSubSubjectMarks(ByVal trialId As Long, Optional ByVal tranObj As OleDb.OleDbTransaction = Nothing)
        Dim sqlStr As String
        ' Three cases: a single course id, the custom set kept in cboCourse.Tag, or every course
        ' when "all" is chosen. In every case the list is limited to this division and
        ' TerminationStatus 0.
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue <> gCnstCustom Then
                ' The empty columns give the table the shape of the mark grid; this method reads
                ' only AdmissionNo from it.
                sqlStr = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId FROM Students " &
                    " WHERE Students.CourseID=" & cboCourse.SelectedValue & " AND Students.DivisionID=" & Me.DivisionId & " AND Students.TerminationStatus=0"
            Else
                ' cboCourse.Tag is placed as-is inside IN (...), so it must hold a comma-separated
                ' list of course ids, for example "3,5,8".
                sqlStr = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId FROM Students " &
                    " WHERE Students.CourseID IN (" & cboCourse.Tag & ") AND Students.DivisionID=" & Me.DivisionId & " AND Students.TerminationStatus=0"
            End If
        Else

            sqlStr = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId FROM Students " &
                " WHERE  Students.DivisionID=" & Me.DivisionId & " AND Students.TerminationStatus=0"

        End If

        ' Ordering by class number, then name, sets the order in which students are processed.
        sqlStr = sqlStr & " ORDER BY ClassNo,Name "
        Dim dtstudents As New DataTable
        If tranObj Is Nothing Then
            dtstudents = getDataTable(sqlStr, conSchool, Nothing)
        Else
            dtstudents = getDataTable(sqlStr, conSchool, tranObj)
        End If
        If dtstudents.Rows.Count > 0 Then
            For cnt As Integer = 0 To dtstudents.Rows.Count - 1
                ' Reset for each student so that an id found for the previous student can never be
                ' deleted under this one.
                subSubjectTrialEntryDetId = 0
                sqlStr = "SELECT SubSubjectTrialEntryDetId FROM USASubSubjectTrialMarkEntryDet WHERE SubSubjectTrialEntryId=" & trialId & " AND AdmissionNo=" & dtstudents.Rows(cnt).Item("AdmissionNo") & ""
                ' Only the first matching detail row is read, so at most one row per student is
                ' removed in each call.
                dt = getDataTable(sqlStr, conSchool, tranObj)
                If dt.Rows.Count > 0 Then
                    subSubjectTrialEntryDetId = dt.Rows(0).Item("SubSubjectTrialEntryDetId")
                End If
                ' toolId here is the form field, not a parameter. With a tool selected the
                ' existing detail rows are kept, so the tool-level saves can write against them.
                If subSubjectTrialEntryDetId <> 0 AndAlso toolId = 0 Then
                    sqlStr = "DELETE FROM USASubSubjectTrialMarkEntryDet WHERE SubSubjectTrialEntryDetId=" & subSubjectTrialEntryDetId & " AND AdmissionNo=" & dtstudents.Rows(cnt).Item("AdmissionNo") & " "
                    cmd = New OleDb.OleDbCommand(sqlStr, conSchool, tranObj)
                    cmd.ExecuteNonQuery()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes one USAToolMarkEntryDet row for every trial tool under detail record
    ''' trialEntrysDetId. Only the tool whose id is toolId receives the new mark or grade; every
    ''' other tool keeps its stored value. Row 0 of the toolId lookup is read on every branch, so
    ''' that lookup must return at least one row.
    ''' </summary>
    Private Sub saveToolDetails(ByVal mark As Double, ByVal toolId As Long, ByVal attendance As String, ByVal trialEntrysDetId As Long, ByVal dtStud As DataTable, ByVal tranObj As OleDb.OleDbTransaction, Optional ByVal gradeIds As Long = 0)
        Dim sqlStr As String
        Dim dtCourseSubjectTrialTools, dtTrialTools As New DataTable
        ' The table from the call with 0 drives the loop; the table from the call with toolId
        ' supplies the id of the tool being entered.
        dtCourseSubjectTrialTools = getCourseSubjectTrialTools(tranObj, 0)
        dtTrialTools = getCourseSubjectTrialTools(tranObj, toolId)
        For a As Integer = 0 To dtCourseSubjectTrialTools.Rows.Count - 1

            sqlStr = "SELECT ToolEntryDetId,Mark,GradeId FROM USAToolMarkEntryDet WHERE TrialEntryDetId=" & trialEntrysDetId & " AND CourseSubjectTrialToolId =" & dtCourseSubjectTrialTools.Rows(a).Item("CourseSubjectTrialToolId") & ""

            dt = New DataTable
            dt = getDataTable(sqlStr, conSchool, tranObj)

            ' toolEntryDetId is a form field, reset for each tool so that an update never targets
            ' the previous tool's row.
            toolEntryDetId = 0
            ' -1 stands for "no mark" and is written as DBNull, so a real mark of -1 could not be
            ' stored. A grade id of 0 likewise stands for "no grade".
            Dim tmark As Double = -1
            Dim tGradeId As Double = 0
            If dt.Rows.Count > 0 Then
                toolEntryDetId = dt.Rows(0).Item("ToolEntryDetId")
                If Not IsDBNull(dt.Rows(0).Item("Mark")) Then
                    tmark = dt.Rows(0).Item("Mark")
                End If

                If Not IsDBNull(dt.Rows(0).Item("GradeId")) Then
                    tGradeId = dt.Rows(0).Item("GradeId")
                End If
            Else
                tmark = -1
                tGradeId = 0
            End If

            ht = New Hashtable
            ' Part 1 and entry method "M" run identical mark-entry code; any other case stores a
            ' grade instead.
            If cboPart.SelectedValue = gcnstPart1Id Then
                ht.Add("TrialEntryDetId", trialEntrysDetId)
                ht.Add("CourseSubjectTrialToolId", dtCourseSubjectTrialTools.Rows(a).Item("CourseSubjectTrialToolId"))
                ' Example: tools 11 and 12, toolId selects 12, attendance "P", mark 7.5, stored
                ' mark for 11 is 6. Tool 11 is rewritten with 6 and tool 12 with 7.5. With any
                ' attendance other than "P", tool 12's Mark becomes DBNull.
                If dtTrialTools.Rows(0).Item("CourseSubjectTrialToolId") = dtCourseSubjectTrialTools.Rows(a).Item("CourseSubjectTrialToolId") Then
                    If attendance = "P" Then
                        tmark = mark
                    Else
                        tmark = -1
                    End If
                End If

                If tmark <> -1 Then
                    ht.Add("Mark", tmark)
                Else
                    ht.Add("Mark", DBNull.Value)
                End If
                ' In mark mode the percentage, grade and description are cleared on every tool's
                ' row, not only the selected one.
                ht.Add("MarkInPer", DBNull.Value)
                ht.Add("GradeId", DBNull.Value)
                ht.Add("Description", DBNull.Value)

                ' An existing row is updated by its id, which is also put in the hashtable.
                ' Otherwise a new id comes from getNewId within the same transaction and the row
                ' is inserted with an empty condition.
                If toolEntryDetId <> 0 Then
                    ht.Add("ToolEntryDetId", toolEntryDetId)
                    saveRecords("USAToolMarkEntryDet", ht, "ToolEntryDetId=" & toolEntryDetId & "", conSchool, tranObj)
                Else
                    ht.Add("ToolEntryDetId", getNewId("ToolEntryDetId", "USAToolMarkEntryDet", conSchool, tranObj))
                    saveRecords("USAToolMarkEntryDet", ht, "", conSchool, tranObj)
                End If

            ElseIf entryMethod = "M" Then
                ht.Add("TrialEntryDetId", trialEntrysDetId)
                ht.Add("CourseSubjectTrialToolId", dtCourseSubjectTrialTools.Rows(a).Item("CourseSubjectTrialToolId"))

                If dtTrialTools.Rows(0).Item("CourseSubjectTrialToolId") = dtCourseSubjectTrialTools.Rows(a).Item("CourseSubjectTrialToolId") Then
                    If attendance = "P" Then
                        tmark = mark
                    Else
                        tmark = -1
                    End If
                End If

                If tmark <> -1 Then
                    ht.Add("Mark", tmark)
                Else
                    ht.Add("Mark", DBNull.Value)
                End If
                ht.Add("MarkInPer", DBNull.Value)
                ht.Add("GradeId", DBNull.Value)
                ht.Add("Description", DBNull.Value)

                If toolEntryDetId <> 0 Then
                    ht.Add("ToolEntryDetId", toolEntryDetId)
                    saveRecords("USAToolMarkEntryDet", ht, "ToolEntryDetId=" & toolEntryDetId & "", conSchool, tranObj)
                Else
                    ht.Add("ToolEntryDetId", getNewId("ToolEntryDetId", "USAToolMarkEntryDet", conSchool, tranObj))
                    saveRecords("USAToolMarkEntryDet", ht, "", conSchool, tranObj)
                End If

            Else
                ' Grade mode: Mark and MarkInPer are cleared for every tool, and grades are
                ' carried over from the stored rows.
                ht = New Hashtable
                ht.Add("TrialEntryDetId", trialEntrysDetId)
                ht.Add("CourseSubjectTrialToolId", dtCourseSubjectTrialTools.Rows(a).Item("CourseSubjectTrialToolId"))

                ht.Add("Mark", DBNull.Value)
                ht.Add("MarkInPer", DBNull.Value)

                ' Example: toolId selects tool 12 and gradeIds is 4. Tool 12 gets GradeId 4, while
                ' tool 11 keeps its stored grade or DBNull. Passing gradeIds 0 clears the selected
                ' tool's grade.
                If dtTrialTools.Rows(0).Item("CourseSubjectTrialToolId") = dtCourseSubjectTrialTools.Rows(a).Item("CourseSubjectTrialToolId") Then
                    tGradeId = gradeIds
                End If

                If tGradeId <> 0 Then
                    ht.Add("GradeId", tGradeId)
                Else
                    ht.Add("GradeId", DBNull.Value)
                End If
                ht.Add("Description", DBNull.Value)

                If toolEntryDetId <> 0 Then
                    ht.Add("ToolEntryDetId", toolEntryDetId)
                    saveRecords("USAToolMarkEntryDet", ht, "ToolEntryDetId=" & toolEntryDetId & "", conSchool, tranObj)
                Else
                    ht.Add("ToolEntryDetId", getNewId("ToolEntryDetId", "USAToolMarkEntryDet", conSchool, tranObj))
                    saveRecords("USAToolMarkEntryDet", ht, "", conSchool, tranObj)
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Sub-subject version of saveToolDetails, writing to USASubSubjectToolMarkEntryDet with the
    ''' same rules for marks, attendance and grades. These rows carry no Description column. Row 0
    ''' of the toolId lookup must exist here too.
    ''' </summary>
    Private Sub saveSubSubjectToolDetails(ByVal mark As Double, ByVal toolId As Long, ByVal attendance As String, ByVal subSubjecttrialEntryDetId As Long, ByVal dtStud As DataTable, ByVal tranObj As OleDb.OleDbTransaction, Optional ByVal gradeIds As Long = 0)
        Dim sqlStr As String
        Dim dtCourseSubSubjectTrialTools, dtTrialTools As New DataTable
        dtCourseSubSubjectTrialTools = getCourseSubSubjectTrialTools(tranObj, 0)
        dtTrialTools = getCourseSubSubjectTrialTools(tranObj, toolId)
        For a As Integer = 0 To dtCourseSubSubjectTrialTools.Rows.Count - 1


            sqlStr = "SELECT SubSubjectToolEntryDetId,Mark,GradeId FROM USASubSubjectToolMarkEntryDet WHERE SubSubjectTrialEntryDetId=" & subSubjecttrialEntryDetId & " AND CourseSubSubjectTrialToolId =" & dtCourseSubSubjectTrialTools.Rows(a).Item("CourseSubSubjectTrialToolId") & ""

            dt = New DataTable
            dt = getDataTable(sqlStr, conSchool, tranObj)

            ' SubSubjectToolEntryDetId is a form field, reset for each tool so that inserts and
            ' updates target the current tool only.
            SubSubjectToolEntryDetId = 0
            Dim tmark As Double = -1
            Dim tGradeId As Double = 0

            If dt.Rows.Count > 0 Then
                SubSubjectToolEntryDetId = dt.Rows(0).Item("SubSubjectToolEntryDetId")
                If Not IsDBNull(dt.Rows(0).Item("Mark")) Then
                    tmark = dt.Rows(0).Item("Mark")
                End If

                If Not IsDBNull(dt.Rows(0).Item("GradeId")) Then
                    tGradeId = dt.Rows(0).Item("GradeId")
                End If
            Else
                tmark = -1
                tGradeId = 0
            End If

            ht = New Hashtable
            ' Part 1 and entry method "M" again share one mark path; the final Else stores grades.
            If cboPart.SelectedValue = gcnstPart1Id Then
                ht.Add("SubSubjectTrialEntryDetId", subSubjecttrialEntryDetId)
                ht.Add("CourseSubSubjectTrialToolId", dtCourseSubSubjectTrialTools.Rows(a).Item("CourseSubSubjectTrialToolId"))

                If dtTrialTools.Rows(0).Item("CourseSubSubjectTrialToolId") = dtCourseSubSubjectTrialTools.Rows(a).Item("CourseSubSubjectTrialToolId") Then

                    If attendance = "P" Then
                        tmark = mark
                    Else
                        tmark = -1
                    End If

                End If

                ' The ElseIf covers exactly the remaining case, so Mark is always added: the
                ' stored or new mark, or DBNull for -1.
                If tmark <> -1 Then
                    ht.Add("Mark", tmark)
                ElseIf tmark = -1 Then
                    ht.Add("Mark", DBNull.Value)
                End If
                ht.Add("MarkInPer", DBNull.Value)
                ' GradeId is cleared on every tool's row whenever marks are entered.
                ht.Add("GradeId", DBNull.Value)

                ' An existing row is updated by its id, otherwise a new id is taken with getNewId
                ' and the row is inserted, both inside tranObj.
                If SubSubjectToolEntryDetId <> 0 Then
                    ht.Add("SubSubjectToolEntryDetId", SubSubjectToolEntryDetId)
                    saveRecords("USASubSubjectToolMarkEntryDet", ht, " SubSubjectToolEntryDetId=" & SubSubjectToolEntryDetId & "", conSchool, tranObj)
                Else
                    ht.Add("SubSubjectToolEntryDetId", getNewId("SubSubjectToolEntryDetId", "USASubSubjectToolMarkEntryDet", conSchool, tranObj))
                    saveRecords("USASubSubjectToolMarkEntryDet", ht, "", conSchool, tranObj)
                End If

            ElseIf entryMethod = "M" Then
                ht.Add("SubSubjectTrialEntryDetId", subSubjecttrialEntryDetId)
                ht.Add("CourseSubSubjectTrialToolId", dtCourseSubSubjectTrialTools.Rows(a).Item("CourseSubSubjectTrialToolId"))

                If dtTrialTools.Rows(0).Item("CourseSubSubjectTrialToolId") = dtCourseSubSubjectTrialTools.Rows(a).Item("CourseSubSubjectTrialToolId") Then

                    If attendance = "P" Then
                        tmark = mark
                    Else
                        tmark = -1
                    End If
                End If
                If tmark <> -1 Then
                    ht.Add("Mark", tmark)
                ElseIf tmark = -1 Then
                    ht.Add("Mark", DBNull.Value)
                End If
                ht.Add("MarkInPer", DBNull.Value)
                ht.Add("GradeId", DBNull.Value)

                If SubSubjectToolEntryDetId <> 0 Then
                    ht.Add("SubSubjectToolEntryDetId", SubSubjectToolEntryDetId)
                    saveRecords("USASubSubjectToolMarkEntryDet", ht, "SubSubjectToolEntryDetId=" & SubSubjectToolEntryDetId & "", conSchool, tranObj)
                Else
                    ht.Add("SubSubjectToolEntryDetId", getNewId("SubSubjectToolEntryDetId", "USASubSubjectToolMarkEntryDet", conSchool, tranObj))
                    saveRecords("USASubSubjectToolMarkEntryDet", ht, "", conSchool, tranObj)
                End If

            Else
                ' Grade mode clears Mark and MarkInPer for every tool. Only the selected tool
                ' takes gradeIds; other tools keep their stored grade, and a grade id of 0 is
                ' written as DBNull.
                ht = New Hashtable
                ht.Add("SubSubjectTrialEntryDetId", subSubjecttrialEntryDetId)
                ht.Add("CourseSubSubjectTrialToolId", dtCourseSubSubjectTrialTools.Rows(a).Item("CourseSubSubjectTrialToolId"))

                ht.Add("Mark", DBNull.Value)
                ht.Add("MarkInPer", DBNull.Value)

                If dtTrialTools.Rows(0).Item("CourseSubSubjectTrialToolId") = dtCourseSubSubjectTrialTools.Rows(a).Item("CourseSubSubjectTrialToolId") Then
                    tGradeId = gradeIds
                End If
                If tGradeId <> 0 Then
                    ht.Add("GradeId", tGradeId)
                Else
                    ht.Add("GradeId", DBNull.Value)
                End If

                ' Same upsert rule as the mark branches: update by the found id, or insert under a
                ' newly issued one.
                If SubSubjectToolEntryDetId <> 0 Then
                    ht.Add("SubSubjectToolEntryDetId", SubSubjectToolEntryDetId)
                    saveRecords("USASubSubjectToolMarkEntryDet", ht, "SubSubjectToolEntryDetId=" & SubSubjectToolEntryDetId & "", conSchool, tranObj)
                Else
                    ht.Add("SubSubjectToolEntryDetId", getNewId("SubSubjectToolEntryDetId", "USASubSubjectToolMarkEntryDet", conSchool, tranObj))
                    saveRecords("USASubSubjectToolMarkEntryDet", ht, "", conSchool, tranObj)
                End If


            End If

        Next

    End Sub

End Class
