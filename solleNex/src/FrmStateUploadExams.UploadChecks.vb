' Part of the exam-upload form: checks that let an upload proceed and gathers the data it needs
' from the school database. The Course combo's event switches between a custom multi-course
' selection and a single value; customAdd records a custom selection as an SQL IN condition.
' isValidUpload and isNetwork check settings and connectivity. isStudentsUploded and
' getUserDetails build their SQL from the User, Course, Part and Term combos, where a combo holds
' a single ID, the gCnstAll value, or gCnstCustom with a comma-separated ID list in its Tag. The
' form fields strDivisionID and dtTempUsers1 carry results between methods.
Imports System.IO.Directory
Imports System.IO.Compression
Imports Newtonsoft.Json

Partial Public Class FrmStateUploadExams
    Inherits System.Windows.Forms.Form

#Region "Variable"

#End Region

#Region "Custom Add"
    ''' <summary>
    ''' Joins the first Index entries of value into a comma list and appends a row (Name, Condition,
    ''' Id) to the first table of dsCustom. For example, with value {4,7,9}, Index 2 and Name
    ''' "UserId" on the staff combo, the list is "4,7" and Condition is "UserId IN(4,7) ". cmbString
    ''' picks whether the list is stored in customUserId or customCourseId.
    ''' </summary>
    Private Sub customAdd(ByVal Name As String, ByVal value As Integer())
        ' Commits any pending edits in the custom data set before the new row is added.
        clscustomarray.dsCustom.AcceptChanges()
        Dim condition As String = Nothing
        Dim i As Integer

        ' If cmbString matches neither the staff nor the course value, condition stays Nothing and
        ' the row gets no Id. If Index is 0 the loop does not run and the list field keeps the
        ' value it already held.
        If cmbString = clscustomarray.Staff Then
            For j As Integer = 0 To Index - 1
                If j = 0 Then
                    customUserId = value(j)
                Else
                    customUserId = customUserId & "," & value(j)
                End If
            Next
            condition = Name & " IN(" & customUserId & ") "
        ElseIf cmbString = clscustomarray.Course Then
            For j As Integer = 0 To Index - 1
                If j = 0 Then
                    customCourseId = value(j)
                Else
                    customCourseId = customCourseId & "," & value(j)
                End If
            Next
            condition = Name & " IN(" & customCourseId & ") "
        End If

        ' The count is read before Rows.Add, so i is the index of the row about to be added.
        i = clscustomarray.dsCustom.Tables(0).Rows.Count
        clscustomarray.dsCustom.Tables(0).Rows.Add()
        clscustomarray.dsCustom.Tables(0).Rows(i)("Name") = Name
        clscustomarray.dsCustom.Tables(0).Rows(i)("Condition") = condition

        If cmbString = clscustomarray.Staff Then
            clscustomarray.dsCustom.Tables(0).Rows(i)("Id") = customUserId
        ElseIf cmbString = clscustomarray.Course Then
            clscustomarray.dsCustom.Tables(0).Rows(i)("Id") = customCourseId
        End If
    End Sub
#End Region

#Region "Student"

#Region "Combobox Events"

    ''' <summary>
    ''' Acts on a course change only when the combo itself has focus. This separates a user's pick
    ''' from changes made while the combo is being filled in code.
    ''' </summary>
    Private Sub cboCourse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCourse.SelectedIndexChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboCourse" Then

                    ' The "select" placeholder and an empty value are ignored, so nothing is
                    ' reloaded until a real choice is made.
                    If cboCourse.SelectedValue <> gCnstSelect And cboCourse.SelectedValue <> Nothing Then
                        ctrl = cboCourse
                        ' For a custom selection, the checklist panel is filled with courses and
                        ' shown. cmbString is set so that customAdd later stores the ticked IDs as
                        ' course IDs.
                        If cboCourse.SelectedValue = gCnstCustom Then    'If Custom Course is Selected Then
                            chkCustomSelectAll.Checked = False     'Standard Checked is False for Starting
                            listCheck(clscustomarray.Course, cboCourse)
                            showSelectCustom(cboCourse)
                            cmbString = clscustomarray.Course      'Combo String is Set to Course
                            Me.cboCourse.Focus()
                        Else
                            ' For a normal course, any earlier custom selection is cleared: the ID
                            ' array is emptied, the panel is hidden, the controls are enabled
                            ' again and the stored custom course row is deleted. Then the staff
                            ' and course IDs are reloaded before the Part and Term lists are
                            ' refilled from them.
                            If Not IsNothing(arrayId) Then                             'clear Array for Edit Mode
                                Array.Clear(arrayId, 0, arrayId.Length)
                            End If
                            pnlCustom.Visible = False       'Pnl Custom is Hided
                            uEnableControls(True, cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnUpload, btnClose)
                            clscustomarray.contentDelete(clscustomarray.Course)
                            getStaffId()
                            getCourseId()
                            fillPart()
                            fillTerm()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception from the reload steps is reported through errorTrap instead of leaving
            ' the handler.
            errorTrap(ex.Message, "Item")
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Returns True only when the address in My.Settings.InternetCheckAddress can be reached.
    ''' Otherwise it shows a message and exits, so the Boolean result is its default, False.
    ''' </summary>
    Public Function isNetwork() As Boolean

        If Not checkNetConnection(My.Settings.InternetCheckAddress) Then
            uMsgI("Check your internet connection.")
            Exit Function
        End If
        Return True    'If Net Connection is Establisted then its True
    End Function
    ''' <summary>
    ''' Checks the prerequisites in a fixed order and stops at the first one missing: installation
    ''' ID, school ID, base address and bucket name, then the Part and Term selections. For a combo
    ''' failure, focus moves to that combo so the user can correct it.
    ''' </summary>
    Private Function isValidUpload()
        If txtInstllationId.Text = "" Then
            uMsgI("Set Installation Id")
            Return False
        ElseIf txteSSSchoolId.Text = "" Then
            uMsgI("Set telviLio School Id")
            Return False
        ElseIf strBaseAddress = "" Then
            uMsgI("Set telviLio Base Address ")
            Return False
        ElseIf strBucketName = "" Then
            uMsgI("Set telviLio Bucket Name ")
            Return False
        ElseIf cboPart.SelectedValue = gCnstSelect Then
            uMsgI(" Select Part")
            cboPart.Focus()
            Return False
        ElseIf cboTerm.SelectedValue = gCnstSelect Then
            uMsgI(" Select Evaluation")
            cboTerm.Focus()
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Appends the IDs of all divisions that match the course selection to strDivisionID, separated
    ''' by ", ". The query's joins keep only divisions that have user power settings and course
    ''' subjects. A custom selection uses the Tag list, All uses no course filter, and anything else
    ''' uses the single SelectedValue.
    ''' </summary>
    Private Sub getDivisionId()
        Dim strSQL As String
        Dim dtTemp As New DataTable
        If cboCourse.SelectedValue = gCnstCustom Then            'Combo Course Custom
            strSQL = "SELECT DISTINCT Divisions.Description, Divisions.DivisionID
                        FROM (Divisions INNER JOIN TabUserPowerSettings ON Divisions.DivisionID = TabUserPowerSettings.DivisionId) INNER JOIN TabCourseSubject ON Divisions.CourseID = TabCourseSubject.CourseID WHERE " & "Divisions.CourseID IN (" & cboCourse.Tag & ")"
        ElseIf cboCourse.SelectedValue = gCnstAll Then        'Combo Course NIL 
            strSQL = "SELECT DISTINCT Divisions.Description, Divisions.DivisionID
                      FROM (Divisions INNER JOIN TabUserPowerSettings ON Divisions.DivisionID = TabUserPowerSettings.DivisionId) INNER JOIN TabCourseSubject ON Divisions.CourseID = TabCourseSubject.CourseID"
        Else
            strSQL = "SELECT DISTINCT Divisions.Description, Divisions.DivisionID
                      FROM (Divisions INNER JOIN TabUserPowerSettings ON Divisions.DivisionID = TabUserPowerSettings.DivisionId) INNER JOIN TabCourseSubject ON Divisions.CourseID = TabCourseSubject.CourseID WHERE " & "Divisions.CourseID=" & cboCourse.SelectedValue & ""
        End If
        Dim i As Integer = Nothing

        dtTemp = getDataTable(strSQL, Nothing, Nothing)

        ' strDivisionID is not cleared here, so new IDs are added after whatever it already holds.
        ' Starting empty with rows 3 and 5, it becomes "3, 5".
        If dtTemp.Rows.Count > 0 Then
            For i = 0 To dtTemp.Rows.Count - 1
                If strDivisionID <> "" Then
                    strDivisionID = strDivisionID & ", " & dtTemp.Rows(i)("DivisionID").ToString
                Else
                    strDivisionID = dtTemp.Rows(i)("DivisionID").ToString
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns False as soon as one active (TerminationStatus = False) student in the selected
    ''' course and divisions has IsInsertedTELVILIOOnline still null. It returns True only when no
    ''' such student exists.
    ''' </summary>
    Private Function isStudentsUploded() As Boolean
        Dim cmd As New OleDb.OleDbCommand

        ' Fills strDivisionID first, because every query variant below puts it in its IN list.
        getDivisionId()

        isStudentsUploded = True

        Dim strSQL As String
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then            'Combo Course Custom
                strSQL = "SELECT AdmissionNo FROM Students WHERE " & "CourseId IN (" & cboCourse.Tag & ") AND DivisionID IN (" & strDivisionID & ") AND IsInsertedTELVILIOOnline Is Null AND TerminationStatus = False"
            Else
                strSQL = "SELECT AdmissionNo FROM Students WHERE " & "CourseId =" & cboCourse.SelectedValue & " AND DivisionID IN (" & strDivisionID & ") AND IsInsertedTELVILIOOnline Is Null AND TerminationStatus = False"
            End If
        Else
            strSQL = "SELECT AdmissionNo FROM Students WHERE " & "DivisionId IN (" & strDivisionID & ") AND IsInsertedTELVILIOOnline Is Null AND TerminationStatus = False"
        End If

        ' Uses conSchool directly; ExecuteReader needs that connection to be open already.
        cmd = New OleDb.OleDbCommand(strSQL, conSchool)

        Dim dr As OleDb.OleDbDataReader
        dr = cmd.ExecuteReader()

        ' Only the first row matters: one active student in the selected divisions without
        ' IsInsertedTELVILIOOnline set makes the result False.
        Do While dr.Read()
            isStudentsUploded = False
            Exit Do
        Loop
        dr.Close()
        Return isStudentsUploded
    End Function

#End Region

#Region "Staff"

#Region "Combobox Events"


#End Region

    ''' <summary>
    ''' Builds the list of staff, subject and division assignments with their maximum scores for the
    ''' chosen Part, and stores it in dtTempUsers1. The query shape depends on PartId. Part 1 gets a
    ''' second query for sub-subjects, whose rows are merged into the same table.
    ''' </summary>
    Private Function getUserDetails()

        Dim strCondition1 As String
        ' Only the part 1 main query uses strCondition1: it keeps rows without a sub-subject and
        ' for staff flagged 'Y'. Both condition strings start as " 1=1", so each filter can be
        ' appended with " AND " without checking whether it is the first.
        strCondition1 = "TabUserPowerSettings.SubjectId IS NULL AND Staffs.IsInsertedTELVILIOOnline='Y' AND "
        Dim strCondition As String = " 1=1"
        Dim strCondition3 As String = " 1=1"

        gDataPath = getPath()
        PartId = cboPart.SelectedValue
        EvaltnId = cboTerm.SelectedValue

        Dim strSQL As String
        ' Staff names come from the StaffRegister table in Register.mdb under the data path. It is
        ' embedded as a subquery, with its password produced by Decrypt.
        Dim strSQL4 As String = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].StaffRegister"

        If cboUser.SelectedValue <> gCnstAll Then
            If cboUser.SelectedValue = gCnstCustom Then
                strCondition = strCondition & " AND " & "TabUserPowerSettings.UserId IN (" & cboUser.Tag & ")"
            Else
                strCondition = strCondition & " AND " & "TabUserPowerSettings.UserId =" & cboUser.SelectedValue
            End If
        End If
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then            'Combo Course Custom
                strCondition = strCondition & " AND " & "TabCourseSubject.CourseID IN (" & cboCourse.Tag & ")"
            Else
                strCondition = strCondition & " AND " & "TabCourseSubject.CourseID =" & cboCourse.SelectedValue
            End If
        End If
        If cboPart.SelectedValue <> gCnstSelect Then
            strCondition = strCondition & " AND " & "((TabCourseSubject.PartId)= " & cboPart.SelectedValue & " )"
        End If
        ' The term filter is skipped for part 3 because the query for parts other than 1 and 2 has
        ' no Evaluation join, so an Evaluation condition would refer to a table that is not in the
        ' query.
        If Not (PartId = 3) Then
            If cboTerm.SelectedValue <> gCnstSelect Then
                strCondition = strCondition & " AND " & "((Evaluation.EvaluationId)= " & cboTerm.SelectedValue & " )"
            End If
        End If

        ' Part 1 takes CE, TE and PE maxima and the entry method from TabScoreSettings and
        ' EvalutionMehtod. The score settings row must match both the course subject and the
        ' evaluation.
        If PartId = 1 Then
            strSQL = "SELECT DISTINCT " & "reg.StaffID AS StaffId, " & "reg.Name, " & "TabUserPowerSettings.TabCourseSubjectId AS TabCourseSubjectId, " & "TabUserPowerSettings.DivisionId AS DivisionId, " & "TabScoreSettings.CEMAX AS CEMax, " & "TabScoreSettings.TEMAX AS TeMax, " & "TabScoreSettings.PEMax AS PEMax, " & "EvalutionMehtod.EvaluationMethod AS EntryMethod, " & "Subjects.SubjectID AS SubjectId, " & "TabUserPowerSettings.SubjectId AS SubSubjectId, " & "Evaluation.EvaluationID AS EvaluationId, " & "TabScoreSettings.TheoryMax AS TheoryMax, " & "Divisions.IsInsertedTELVILIOOnline AS IsInserted " & "FROM (Subjects INNER JOIN ((Evaluation INNER JOIN (((TabCourseSubject INNER JOIN (TabUserPowerSettings INNER JOIN (SELECT *  FROM " & strSQL4 & ")  AS reg ON TabUserPowerSettings.UserId = reg.UserId) ON TabCourseSubject.TabCourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) INNER JOIN EvalutionMehtod ON TabCourseSubject.CourseID = EvalutionMehtod.CourseId) INNER JOIN Divisions ON TabUserPowerSettings.DivisionId = Divisions.DivisionID) ON Evaluation.EvaluationID = EvalutionMehtod.EvaluationID) INNER JOIN TabScoreSettings ON " & " (TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId) And (Evaluation.EvaluationId = TabScoreSettings.EvaluationId)) ON Subjects.SubjectID = TabCourseSubject.SubjectID) INNER JOIN Staffs ON reg.StaffID = Staffs.StaffID Where  " & strCondition1 & strCondition
            dtTempUsers1 = New DataTable
            dtTempUsers1 = getDataTable(strSQL, conSchool, Nothing)
        ElseIf PartId = 2 Then

            ' Part 2 fixes CEMax and PEMax at 0 and the entry method at 'G', adds the confirmed
            ' section, and keeps only subjects whose TEMAX is above 0.
            strSQL = "SELECT DISTINCT " & "reg.StaffID AS StaffId, " & "reg.Name, " & "TabUserPowerSettings.TabCourseSubjectId AS TabCourseSubjectId, " & "TabUserPowerSettings.DivisionId AS DivisionId, " & "0 AS CEMax, " & "TabScoreSettings.TEMAX AS TeMax, " & "0 AS PEMax, " & "'G' AS EntryMethod, " & "Subjects.SubjectID AS SubjectId, " & "TabUserPowerSettings.SubjectId AS SubSubjectId, " & "Evaluation.EvaluationID AS EvaluationId, " & "TabScoreSettings.TheoryMax AS TheoryMax, " & "Sections.ConfirmSection AS [Section], " & "Divisions.IsInsertedTELVILIOOnline AS IsInserted  " & "FROM (Subjects INNER JOIN ((Sections INNER JOIN (Courses INNER JOIN ((TabCourseSubject INNER JOIN (TabUserPowerSettings INNER JOIN (SELECT *  FROM " & strSQL4 & ")  AS reg ON TabUserPowerSettings.UserId = reg.UserId) ON TabCourseSubject.TabCourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) INNER JOIN Divisions ON TabUserPowerSettings.DivisionId = Divisions.DivisionID) ON Courses.CourseID = TabCourseSubject.CourseID) ON (Sections.SectionID = Courses.SectionID)  AND (Sections.SectionId = Courses.SectionId)) INNER JOIN (Evaluation INNER JOIN TabScoreSettings ON Evaluation.EvaluationId = TabScoreSettings.EvaluationId) ON TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId) ON Subjects.SubjectID = TabCourseSubject.SubjectID) INNER JOIN Staffs ON reg.StaffID = Staffs.StaffID WHERE Staffs.IsInsertedTELVILIOOnline='Y' and TabScoreSettings.TEMAX > 0 and  " & strCondition
            dtTempUsers1 = New DataTable
            dtTempUsers1 = getDataTable(strSQL, conSchool, Nothing)
        Else
            ' For any other part the maxima are constants (TE 10, CE and PE 0), and the evaluation
            ' and theory columns are empty strings.
            strSQL = "SELECT DISTINCT " & "reg.StaffID AS StaffId, " & "reg.Name, " & "TabUserPowerSettings.TabCourseSubjectId AS TabCourseSubjectId, " & "TabUserPowerSettings.DivisionId AS DivisionId, " & "0 AS CEMax, " & "10 AS TEMAX, " & "0 AS PEMax, " & "'G' AS EntryMethod, " & "Subjects.SubjectID AS SubjectId, " & "TabUserPowerSettings.SubjectId AS SubSubjectId, " & "'' AS EvaluationId, " & "'' AS TheoryMax, " & "Divisions.IsInsertedTELVILIOOnline AS IsInserted " & " " & "FROM (Subjects INNER JOIN ((TabCourseSubject INNER JOIN (TabUserPowerSettings INNER JOIN (SELECT *  FROM " & strSQL4 & ")  AS reg ON TabUserPowerSettings.UserId = reg.UserId) ON TabCourseSubject.TabCourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) INNER JOIN Divisions ON TabUserPowerSettings.DivisionId = Divisions.DivisionID) ON Subjects.SubjectID = TabCourseSubject.SubjectID) INNER JOIN Staffs ON reg.StaffID = Staffs.StaffID " & " WHERE Staffs.IsInsertedTELVILIOOnline='Y' AND " & strCondition
            dtTempUsers1 = New DataTable
            dtTempUsers1 = getDataTable(strSQL, conSchool, Nothing)

        End If

        ' strCondition3 repeats the user, course and part filters of strCondition, but here the
        ' term filter is always applied when a term is chosen.
        If PartId = 1 Then
            If cboUser.SelectedValue <> gCnstAll Then
                If cboUser.SelectedValue = gCnstCustom Then 'Combo User Custom
                    strCondition3 = strCondition3 & " AND " & "TabUserPowerSettings.UserId IN (" & cboUser.Tag & ")"
                Else
                    strCondition3 = strCondition3 & " AND " & "TabUserPowerSettings.UserId =" & cboUser.SelectedValue
                End If
            End If
            If cboCourse.SelectedValue <> gCnstAll Then
                If cboCourse.SelectedValue = gCnstCustom Then   'Combo Course Custom
                    strCondition3 = strCondition3 & " AND " & "TabCourseSubject.CourseID IN (" & cboCourse.Tag & ")"
                Else
                    strCondition3 = strCondition3 & " AND " & "TabCourseSubject.CourseID =" & cboCourse.SelectedValue
                End If
            End If
            If cboPart.SelectedValue <> gCnstSelect Then
                strCondition3 = strCondition3 & " AND " & "((TabCourseSubject.PartId)= " & cboPart.SelectedValue & " )"
            End If

            If cboTerm.SelectedValue <> gCnstSelect Then
                strCondition3 = strCondition3 & " AND " & "((Evaluation.EvaluationId)= " & cboTerm.SelectedValue & " )"
            End If
            ' For part 1 this second query adds the sub-subject rows, with maxima from
            ' TabSubSubjectMaxScore and entry method 'S'. The first query only takes rows where
            ' TabUserPowerSettings.SubjectId is null. Unlike the first query, this one has no
            ' Staffs join and no IsInsertedTELVILIOOnline filter.
            strSQL = "SELECT DISTINCT " & "reg.StaffID AS StaffId, " & "reg.Name, " & "TabUserPowerSettings.TabCourseSubjectId AS TabCourseSubjectId, " & "TabUserPowerSettings.DivisionId AS DivisionId, " & "TabSubSubjectMaxScore.CEMaxScore AS CEMax, " & "TabSubSubjectMaxScore.TEMaxScore AS TeMax, " & "'' AS PEMax, " & "'S' AS EntryMethod, " & "Subjects.SubjectID AS SubjectId, " & "TabUserPowerSettings.SubjectId AS SubSubjectId, " & "Evaluation.EvaluationID AS EvaluationId, " & "Divisions.IsInsertedTELVILIOOnline AS IsInserted " & " " & "FROM Subjects INNER JOIN ((Evaluation INNER JOIN ((TabCourseSubject INNER JOIN (TabUserPowerSettings INNER JOIN (SELECT *  FROM " & strSQL4 & ")  AS reg ON TabUserPowerSettings.UserId = reg.UserId) ON TabCourseSubject.TabCourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) INNER JOIN TabSubSubjectMaxScore ON (TabSubSubjectMaxScore.SubSubjectId = TabUserPowerSettings.SubjectId)  AND (TabCourseSubject.TabCourseSubjectId = TabSubSubjectMaxScore.TabCourseSubjectId)) ON Evaluation.EvaluationId = TabSubSubjectMaxScore.EvaluationId) INNER JOIN Divisions ON TabUserPowerSettings.DivisionId = Divisions.DivisionID) ON Subjects.SubjectID = TabCourseSubject.SubjectID " & " Where " & strCondition3


            dtTempUsers2 = New DataTable
            dtTempUsers2 = getDataTable(strSQL, conSchool, Nothing)

            ' Copies each sub-subject row into dtTempUsers1 by position. The values line up with
            ' the part 1 columns StaffId through EvaluationId, with PEMax set to DBNull. The final
            ' DBNull goes into TheoryMax, and IsInserted is left unset. Adding a column to the
            ' first query would shift this mapping.
            If dtTempUsers2.Rows.Count > 0 Then
                Dim i As Integer
                For i = 0 To dtTempUsers2.Rows.Count - 1
                    dtTempUsers1.Rows.Add(dtTempUsers2.Rows(i)("StaffID"), dtTempUsers2.Rows(i)("Name"), dtTempUsers2.Rows(i)("TabCourseSubjectId"), dtTempUsers2.Rows(i)("DivisionId"), dtTempUsers2.Rows(i)("CEMax"), dtTempUsers2.Rows(i)("TeMax"), DBNull.Value, dtTempUsers2.Rows(i)("EntryMethod"), dtTempUsers2.Rows(i)("SubjectId"), dtTempUsers2.Rows(i)("SubSubjectId"), dtTempUsers2.Rows(i)("EvaluationId"), DBNull.Value)
                Next
            End If

        End If

        ' Marks the merged rows as unchanged so the table holds no pending additions.
        dtTempUsers1.AcceptChanges()
        Return dtTempUsers1
    End Function

    ''' <summary>
    ''' Reports True when getUserDetails found at least one assignment. It reads the dtTempUsers1
    ''' field that the call fills, not the call's return value.
    ''' </summary>
    Private Function getDetails()

        Call getUserDetails()
        If dtTempUsers1.Rows.Count > 0 Then
            getDetails = True
        Else
            getDetails = False
        End If

    End Function

#End Region


End Class
