' Recomputes and clears stored trial marks for the form, running each query on conSchool inside
' the given OleDb transaction. update walks comma-separated trial and sub-subject trial entry ids,
' rolls each detail row's tool marks up into a total, percentage and grade, and writes them back.
' getOverAllGrade averages tool grades along the way through the shared fields tot, dt and
' overAllGradeId. deleteMarks removes a trial's detail and tool rows for the students the course
' and option selections cover, and the two tool functions return a trial's configured tools.
' Because dt, tot, cmd and the id fields are form-level state, each call overwrites what an
' earlier call left in them.
Imports System.Data.OleDb
Partial Public Class frmUASDownloadMarks
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the current sub-subject trial's tools with their names and maximum marks, ordered by
    ''' ToolOrder and then name. getCourseSubSubjectTrialId runs first so courseSubSubjectTrialId is
    ''' current before the SQL is built. A tool of 0 returns every tool; any other value keeps only
    ''' that ToolId. The table is also left in the form-level dt, so later readers of dt see it.
    ''' </summary>
    Private Function getCourseSubSubjectTrialTools(Optional ByVal transObj As OleDbTransaction = Nothing, Optional ByVal tool As Long = 0) As DataTable
        Dim str As String = String.Empty
        getCourseSubSubjectTrialId(transObj)
        If tool = 0 Then
            str = "SELECT USACourseSubSubjectTrialTool.CourseSubSubjectTrialToolId, USAToolMaster.ToolName,MaxMark " & _
                                        " FROM USACourseSubSubjectTrialTool INNER JOIN USAToolMaster ON USACourseSubSubjectTrialTool.ToolId = USAToolMaster.ToolId " & _
                                        " WHERE USACourseSubSubjectTrialTool.CourseSubSubjectTrialId=" & courseSubSubjectTrialId & _
                                        " ORDER BY USACourseSubSubjectTrialTool.ToolOrder,ToolName"
        Else
            str = "SELECT USACourseSubSubjectTrialTool.CourseSubSubjectTrialToolId, USAToolMaster.ToolName,MaxMark " & _
                                        " FROM USACourseSubSubjectTrialTool INNER JOIN USAToolMaster ON USACourseSubSubjectTrialTool.ToolId = USAToolMaster.ToolId " & _
                                        " WHERE USACourseSubSubjectTrialTool.CourseSubSubjectTrialId=" & courseSubSubjectTrialId & " And USACourseSubSubjectTrialTool.ToolId IN(" & tool & ")" & _
                                        " ORDER BY USACourseSubSubjectTrialTool.ToolOrder,ToolName"
        End If

        If transObj Is Nothing Then
            dt = getDataTable(str, conSchool, Nothing)
        Else
            dt = getDataTable(str, conSchool, transObj)
        End If
        Return dt
    End Function
    ''' <summary>
    ''' Adds the grade point of gradeId to the running total tot and turns it into an overall grade
    ''' by dividing by toolCount. update resets tot and calls this once per graded tool row, so only
    ''' the last call sees the full sum and earlier values of overAllGradeId are overwritten.
    ''' toolCount counts every tool row, graded or not, so ungraded tools pull the average down.
    ''' </summary>
    Private Sub getOverAllGrade(ByVal gradeId As Long, ByVal toolCount As Long, ByVal tranObj As OleDbTransaction)
        ' The Select calls below read dt right after getGrade, relying on it to hold the grade
        ' table with GradeId and GradePoint columns.
        getGrade(tranObj)
        Dim row() As DataRow = dt.Select("GradeId=" & gradeId)
        ' An unknown gradeId adds nothing to tot but still counts in toolCount.
        If row.Count > 0 Then
            tot = tot + row(0).Item("GradePoint")
        End If
        If tot <> 0 Then
            Dim avgPoint As Decimal = tot / toolCount
            ' Any fractional part rounds up: tot 7 over 3 tools gives 2.33, which becomes 3; an
            ' exact 2.0 stays 2.
            If avgPoint = 0 Or avgPoint - Int(avgPoint) > 0 Then   'Round off
                avgPoint = Int(avgPoint) + 1
            End If
            ' If no grade has exactly that point, overAllGradeId keeps the value from the previous
            ' call.
            row = dt.Select("GradePoint=" & avgPoint)
            If row.Count > 0 Then
                overAllGradeId = row(0).Item("GradeId")

            End If
        Else
            ' A zero total clears the overall grade, so update issues no GradeId change for that
            ' row.
            overAllGradeId = 0
        End If
    End Sub
    ''' <summary>
    ''' Rewrites marks and grades for each detail row under the entry ids in strTrialEntryId and
    ''' strSubSubjectTrialEntryId, all inside tranObj. For a detail row with tool rows, it first
    ''' stores the averaged tool grade; then, when the tool marks sum above zero, it overwrites
    ''' Mark, Attendance, MarkInPer and GradeId from that sum, so the grade from getPercentage
    ''' replaces the averaged tool grade in that case.
    ''' </summary>
    Private Sub update(ByVal tranObj As OleDbTransaction)
        Dim Str As String
        Dim dtDet, dt1 As DataTable
        Dim i, j As Integer
        tot = 0
        overAllGradeId = 0
        Dim trialEntryIdArray() As String
        Dim subSubjectTrailEntryIdArray() As String
        Dim avgMarkObt As Double
        avgMarkObt = 0

        ' An empty id string leaves its array Nothing, which the Is Nothing checks below skip.
        If strTrialEntryId <> "" Then
            trialEntryIdArray = Split(strTrialEntryId, ",")
        End If
        If strSubSubjectTrialEntryId <> "" Then
            subSubjectTrailEntryIdArray = Split(strSubSubjectTrialEntryId, ",")
        End If
        If Not trialEntryIdArray Is Nothing Then

            If trialEntryIdArray.Length > 0 Then
                Dim trialEntryId As Long
                For k = 0 To trialEntryIdArray.Length - 1
                    ' trialEntryId holds only the previous id, so back-to-back duplicates such as
                    ' 5,5,7 handle 5 once, while 5,7,5 handles it twice. It starts at 0, so an id
                    ' of 0 is skipped; the string is converted to a number for the comparison.
                    If trialEntryId <> trialEntryIdArray(k) Then
                        Str = "SELECT TrialEntryDetId,GradeId,Mark FROM USATrialMarkEntryDet WHERE TrialEntryId=" & trialEntryIdArray(k) & ""
                        dtDet = getDataTable(Str, conSchool, tranObj)
                        If dtDet.Rows.Count > 0 Then
                            For i = 0 To dtDet.Rows.Count - 1
                                Str = "SELECT ToolEntryDetId,GradeId,Mark FROM USAToolMarkEntryDet WHERE TrialEntryDetId=" & dtDet.Rows(i).Item("TrialEntryDetId") & ""
                                dt1 = getDataTable(Str, conSchool, tranObj)
                                If dt1.Rows.Count > 0 Then
                                    ' Totals restart for each detail row, so one student's grades
                                    ' and marks never carry into the next.
                                    tot = 0
                                    overAllGradeId = 0
                                    avgMarkObt = 0
                                    For j = 0 To dt1.Rows.Count - 1
                                        If Not IsDBNull(dt1.Rows(j).Item("GradeId")) Then
                                            ' With three tool rows graded 4, 3 and null, tot
                                            ' reaches 7 and the divisor is 3, giving 2.33, which
                                            ' rounds up to grade point 3.
                                            getOverAllGrade(dt1.Rows(j).Item("GradeId"), dt1.Rows.Count, tranObj)
                                        End If
                                    Next
                                    If overAllGradeId > 0 Then
                                        Str = "UPDATE USATrialMarkEntryDet SET GradeId = " & overAllGradeId & " WHERE TrialEntryDetId=" & dtDet.Rows(i).Item("TrialEntryDetId") & ""
                                        Dim updateCmd As New OleDbCommand(Str, conSchool, tranObj)
                                        updateCmd.ExecuteNonQuery()
                                        updateCmd.Dispose()
                                    End If

                                    For j = 0 To dt1.Rows.Count - 1
                                        If Not IsDBNull(dt1.Rows(j).Item("Mark")) Then

                                            ' Null marks are skipped, so the value is a plain sum
                                            ' of entered tool marks, not an average.
                                            avgMarkObt = avgMarkObt + dt1.Rows(j).Item("Mark")
                                        End If
                                    Next
                                    ' A sum of zero leaves Mark and MarkInPer as stored; only the
                                    ' tool-grade update above applies.
                                    If avgMarkObt > 0 Then
                                        Str = "SELECT CourseSubjectTrialId FROM USATrialMarkEntry WHERE TrialEntryId=" & trialEntryIdArray(k) & ""
                                        dt = New DataTable
                                        dt = getDataTable(Str, conSchool, tranObj)
                                        ' The maximum comes from the subject trial the entry
                                        ' belongs to, found through the entry header row.
                                        Str = "SELECT MaxMark FROM USACourseSubjectTrial WHERE CourseSubjectTrialId=" & dt.Rows(0).Item("CourseSubjectTrialId") & " "
                                        cmd = New OleDbCommand(Str, conSchool, tranObj)

                                        Dim maxMark As Long
                                        maxMark = cmd.ExecuteScalar
                                        ' Its results are read back from the form-level percentage
                                        ' and gradeId fields in the next UPDATE, so this call must
                                        ' come before that string is built.
                                        getPercentage(avgMarkObt, maxMark, tranObj)
                                        ' Attendance is forced to P whenever a positive mark sum
                                        ' is written.
                                        Str = "UPDATE USATrialMarkEntryDet SET Mark = " & avgMarkObt & ",Attendance=" & strSQL("P") & ",MarkInPer=" & percentage & ",GradeId=" & gradeId & " WHERE TrialEntryDetId=" & dtDet.Rows(i).Item("TrialEntryDetId") & ""
                                        Dim updateCmd As New OleDbCommand(Str, conSchool, tranObj)
                                        updateCmd.ExecuteNonQuery()
                                        updateCmd.Dispose()
                                    End If
                                End If
                            Next
                        End If
                        trialEntryId = trialEntryIdArray(k)
                    End If
                Next
            End If
        End If
        ' Same roll-up for sub-subject entries, using the sub-subject detail and tool tables and
        ' MaxScore from USACourseSubSubjectTrial as the maximum.
        If Not subSubjectTrailEntryIdArray Is Nothing Then

            If subSubjectTrailEntryIdArray.Length > 0 Then
                Dim trialEntryId As Long
                For k = 0 To subSubjectTrailEntryIdArray.Length - 1
                    If trialEntryId <> subSubjectTrailEntryIdArray(k) Then
                        Str = "SELECT SubSubjectTrialEntryDetId,GradeId,Mark FROM USASubSubjectTrialMarkEntryDet WHERE SubSubjectTrialEntryId=" & subSubjectTrailEntryIdArray(k) & ""
                        dtDet = getDataTable(Str, conSchool, tranObj)
                        If dtDet.Rows.Count > 0 Then
                            For i = 0 To dtDet.Rows.Count - 1
                                Str = "SELECT SubSubjectToolEntryDetId,GradeId,Mark FROM USASubSubjectToolMarkEntryDet WHERE SubSubjectTrialEntryDetId=" & dtDet.Rows(i).Item("SubSubjectTrialEntryDetId") & ""
                                dt1 = getDataTable(Str, conSchool, tranObj)
                                If dt1.Rows.Count > 0 Then
                                    tot = 0
                                    overAllGradeId = 0
                                    avgMarkObt = 0
                                    For j = 0 To dt1.Rows.Count - 1
                                        If Not IsDBNull(dt1.Rows(j).Item("GradeId")) Then
                                            getOverAllGrade(dt1.Rows(j).Item("GradeId"), dt1.Rows.Count, tranObj)
                                        End If
                                    Next
                                    If overAllGradeId > 0 Then
                                        Str = "UPDATE USASubSubjectTrialMarkEntryDet SET GradeId = " & overAllGradeId & " WHERE SubSubjectTrialEntryDetId=" & dtDet.Rows(i).Item("SubSubjectTrialEntryDetId") & ""
                                        Dim updateCmd As New OleDbCommand(Str, conSchool, tranObj)
                                        updateCmd.ExecuteNonQuery()
                                        updateCmd.Dispose()
                                    End If

                                    For j = 0 To dt1.Rows.Count - 1
                                        If Not IsDBNull(dt1.Rows(j).Item("Mark")) Then

                                            avgMarkObt = avgMarkObt + dt1.Rows(j).Item("Mark")
                                        End If
                                    Next
                                    If avgMarkObt > 0 Then
                                        Str = "SELECT CourseSubSubjectTrialId FROM USASubSubjectTrialMarkEntry WHERE SubSubjectTrialEntryId=" & subSubjectTrailEntryIdArray(k) & ""
                                        dt = New DataTable
                                        dt = getDataTable(Str, conSchool, tranObj)
                                        Str = "SELECT MaxScore FROM USACourseSubSubjectTrial WHERE CourseSubSubjectTrialId=" & dt.Rows(0).Item("CourseSubSubjectTrialId") & " "
                                        cmd = New OleDbCommand(Str, conSchool, tranObj)
                                        Dim maxMark As Long
                                        maxMark = cmd.ExecuteScalar
                                        getPercentage(avgMarkObt, maxMark, tranObj)
                                        Str = "UPDATE USASubSubjectTrialMarkEntryDet SET Mark = " & avgMarkObt & ",Attendance=" & strSQL("P") & ",MarkInPer=" & percentage & ",GradeId=" & gradeId & " WHERE SubSubjectTrialEntryDetId=" & dtDet.Rows(i).Item("SubSubjectTrialEntryDetId") & ""
                                        Dim updateCmd As New OleDbCommand(Str, conSchool, tranObj)
                                        updateCmd.ExecuteNonQuery()
                                        updateCmd.Dispose()
                                    End If
                                End If
                            Next
                        End If
                    End If
                    ' Assigned after the If here; an equal id leaves it unchanged, so the effect
                    ' matches the first loop.
                    trialEntryId = subSubjectTrailEntryIdArray(k)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Deletes trialId's stored marks for each current student the course selection covers: one
    ''' course, the comma list in cboCourse.Tag for the custom choice, or every course of DivisionId
    ''' for the all choice. Only students with TerminationStatus 0 are included.
    ''' </summary>
    Private Sub deleteMarks(ByVal trialId As Long, Optional ByVal tranObj As OleDbTransaction = Nothing)
        Dim Str As String
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue <> gCnstCustom Then
                Str = "Select ClassNo, AdmissionNo, Name," & _
                        "AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId" & _
                        " FROM Students " & _
                        " WHERE Students.CourseID=" & cboCourse.SelectedValue & " AND Students.DivisionID=" & DivisionId & " AND Students.TerminationStatus=0"
            Else
                Str = "Select ClassNo, AdmissionNo, Name," & _
                       "AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId" & _
                       " FROM Students " & _
                       " WHERE Students.CourseID IN (" & cboCourse.Tag & ") AND Students.DivisionID=" & DivisionId & " AND Students.TerminationStatus=0"
            End If
        Else
            Str = "Select ClassNo, AdmissionNo, Name," & _
                        "AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId" & _
                        " FROM Students " & _
                        " WHERE  Students.DivisionID=" & DivisionId & " AND Students.TerminationStatus=0"
        End If
        If optionSubjectId <> 0 Then
            ' When an option subject is set, only students with an option row for courseSubid and
            ' optionSubjectId remain.
            Str = Str & " AND AdmissionNo IN(SELECT USAStudentOptions.AdmissionNo FROM USAStudentOptions WHERE USAStudentOptions.CourseSubjectId=" & courseSubid & " And USAStudentOptions.SubjectId=" & optionSubjectId & ")"

        End If
        Str = Str & " ORDER BY ClassNo,Name "
        ' This local dt shadows the form-level dt, so the student list leaves the shared table
        ' untouched.
        Dim dt As New DataTable
        If tranObj Is Nothing Then
            dt = getDataTable(Str, conSchool, Nothing)
        Else
            dt = getDataTable(Str, conSchool, tranObj)
        End If
        If dt.Rows.Count > 0 Then
            For i = 0 To dt.Rows.Count - 1
                ' Reset per student so a student without a detail row never reuses the previous
                ' student's id.
                trialEntryDetId = 0
                Str = "SELECT TrialEntryDetId FROM USATrialMarkEntryDet WHERE TrialEntryId=" & trialId & " AND AdmissionNo=" & dt.Rows(i).Item("AdmissionNo") & ""
                Dim dt1 As New DataTable
                dt1 = getDataTable(Str, conSchool, tranObj)
                If dt1.Rows.Count > 0 Then
                    trialEntryDetId = dt1.Rows(0).Item("TrialEntryDetId")
                End If

                ' Deletion runs only when the form-level toolId is 0; with a specific tool chosen,
                ' nothing is deleted here.
                If trialEntryDetId <> 0 AndAlso toolId = 0 Then
                    ' Tool rows go first because they are keyed by the detail row's
                    ' TrialEntryDetId.
                    Str = "DELETE FROM USAToolMarkEntryDet WHERE TrialEntryDetId=" & trialEntryDetId & ""
                    cmd = New OleDbCommand(Str, conSchool, tranObj)
                    cmd.ExecuteNonQuery()

                    Str = "DELETE FROM USATrialMarkEntryDet WHERE TrialEntryDetId=" & trialEntryDetId & " AND AdmissionNo=" & dt.Rows(i).Item("AdmissionNo") & ""
                    cmd = New OleDbCommand(Str, conSchool, tranObj)
                    cmd.ExecuteNonQuery()
                End If

            Next
        End If

    End Sub
    ''' <summary>
    ''' Subject-level counterpart of getCourseSubSubjectTrialTools: refreshes courseSubjectTrialId
    ''' via getCourseSubjectTrialId, then returns the subject trial's tools, all of them when tool
    ''' is 0 or only that ToolId otherwise, and also leaves the table in dt.
    ''' </summary>
    Private Function getCourseSubjectTrialTools(Optional ByVal transObj As OleDbTransaction = Nothing, Optional tool As Long = 0) As DataTable
        Dim str As String = String.Empty
        getCourseSubjectTrialId(transObj)
        If tool = 0 Then
            str = "SELECT USACourseSubjectTrialTool.CourseSubjectTrialToolId, USAToolMaster.ToolName,MaxMark " & _
                                        " FROM USACourseSubjectTrialTool INNER JOIN USAToolMaster ON USACourseSubjectTrialTool.ToolId = USAToolMaster.ToolId " & _
                                        " WHERE USACourseSubjectTrialTool.CourseSubjectTrialId=" & courseSubjectTrialId & _
                                        " ORDER BY USACourseSubjectTrialTool.ToolOrder,ToolName"
        Else
            str = "SELECT USACourseSubjectTrialTool.CourseSubjectTrialToolId, USAToolMaster.ToolName,MaxMark " & _
                                       " FROM USACourseSubjectTrialTool INNER JOIN USAToolMaster ON USACourseSubjectTrialTool.ToolId = USAToolMaster.ToolId " & _
                                       " WHERE USACourseSubjectTrialTool.CourseSubjectTrialId=" & courseSubjectTrialId & " And USACourseSubjectTrialTool.ToolId IN(" & tool & ")" & _
                                       " ORDER BY USACourseSubjectTrialTool.ToolOrder,ToolName"
        End If
        If transObj Is Nothing Then
            dt = getDataTable(str, conSchool, Nothing)
        Else
            dt = getDataTable(str, conSchool, transObj)
        End If
        Return dt
    End Function
End Class
