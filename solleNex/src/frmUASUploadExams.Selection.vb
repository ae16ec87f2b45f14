' Drives the selection side of the exam upload form. It runs a chain of combo boxes (user, course,
' part, assessment, term, trial) in which each change refills the combos that follow it, and a
' checklist panel for choosing a custom subset of users or courses. The resolved ids for user and
' course are written into each combo's Tag before the dependent fill routines run. Custom picks
' are stored as rows of clscustomarray.dsCustom, and the handlers share ctrl (the combo that
' opened the panel), cmbString (which list the panel serves), checkedIds and Index. Upload checks
' a stored authentication parameter and then either sends exams only or saves marks and their JSON
' inside one OleDb transaction, committing or rolling back on the online response.
Imports System.Data.OleDb
Imports Newtonsoft.Json

Partial Public Class frmUASUploadExams
    Inherits System.Windows.Forms.Form

#Region "Custom Combo Botton Panel Design"
    Private Sub showSelectCustom(ByVal cbo As ComboBox)
        pnlCustom.Visible = True
        checkCustomSelection()

        ' The branch is picked from ctrl, not from the cbo argument, so the caller must set ctrl
        ' before calling; the whole filter row is disabled so the panel can only be left through
        ' OK or Cancel.
        If ctrl.Name = "cboUser" Then
            Call uEnableControls(False, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnRefresh, btnUpload, btnClose)
        ElseIf ctrl.Name = "cboCourse" Then
            Call uEnableControls(False, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnRefresh, btnUpload, btnClose)
        End If

        pnlCustom.Focus()
        ' The combo's Left and Top are relative to gbTop, so the group box offsets are added to
        ' place the panel directly under the combo in its container's coordinates.
        pnlCustom.Location = New System.Drawing.Point(cbo.Left + gbTop.Left, cbo.Top + cbo.Height + gbTop.Top)
        pnlCustom.BringToFront()
    End Sub

    ''' <summary>
    ''' Syncs the select-all box with the list: it ends checked only when the list is non-empty and
    ''' every item is checked, e.g. three items with two checked gives unchecked; an empty list
    ''' hides the box and leaves it unchecked.
    ''' </summary>
    Private Sub checkCustomSelection()
        Dim bl As Boolean = True

        For x As Integer = 0 To lstCustom.Items.Count - 1
            If Not lstCustom.Items(x).Checked Then
                bl = False
                Exit For
            End If
        Next

        chkCustomSelectAll.Visible = True
        If lstCustom.Items.Count = 0 Then
            bl = False
            chkCustomSelectAll.Visible = False
        End If

        chkCustomSelectAll.Checked = bl
    End Sub
#End Region

#Region "Get Ids based on selected selection"
    ''' <summary>
    ''' Resolves the user selection into Tag as an id string. For All, index 0 is skipped and items
    ''' 1 onward are joined with ", ", e.g. items [All, 4, 7] give "4, 7". For Custom it takes
    ''' customUserId as built by customAdd (joined with "," and no space). Otherwise it takes the
    ''' single selected value.
    ''' </summary>
    Private Sub getStaffId()
        cboUser.Tag = ""

        If cboUser.SelectedValue = gCnstAll Then
            For x As Integer = 1 To cboUser.Items.Count - 1
                If x = 1 Then
                    Dim dRowView As DataRowView = CType(cboUser.Items(x), DataRowView)
                    cboUser.Tag = dRowView.Item("Id").ToString()
                Else
                    Dim dRowView As DataRowView = CType(cboUser.Items(x), DataRowView)
                    cboUser.Tag += ", " & dRowView.Item("Id").ToString()
                End If
            Next
        ElseIf cboUser.SelectedValue = gCnstCustom Then
            cboUser.Tag = customUserId
        Else
            cboUser.Tag = cboUser.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' Same resolution as getStaffId, applied to the course combo and customCourseId.
    ''' </summary>
    Private Sub getCourseId()
        cboCourse.Tag = ""

        If cboCourse.SelectedValue = gCnstAll Then
            For x As Integer = 1 To cboCourse.Items.Count - 1
                If x = 1 Then
                    Dim dRowView As DataRowView = CType(cboCourse.Items(x), DataRowView)
                    cboCourse.Tag = dRowView.Item("Id").ToString()
                Else
                    Dim dRowView As DataRowView = CType(cboCourse.Items(x), DataRowView)
                    cboCourse.Tag += ", " & dRowView.Item("Id").ToString()
                End If
            Next
        ElseIf cboCourse.SelectedValue = gCnstCustom Then
            cboCourse.Tag = customCourseId
        Else
            cboCourse.Tag = cboCourse.SelectedValue
        End If
    End Sub
#End Region

#Region "Combo Selection Changed Events"
    Private Sub cboUser_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboUser.SelectedIndexChanged
        Try
            ' Reacts only when cboUser itself is the active control, so selections set from code
            ' during refills do not start another cascade.
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboUser" Then
                    If cboUser.SelectedValue <> gCnstSelect And cboUser.SelectedValue <> Nothing Then
                        ctrl = cboUser
                        ' Custom opens the checklist panel for staff. Both the staff and course
                        ' custom rows are dropped because the course list depends on which staff
                        ' are chosen.
                        If cboUser.SelectedValue = gCnstCustom Then
                            chkCustomSelectAll.Checked = False
                            listCheck(clscustomarray.Staff, cboUser)
                            showSelectCustom(cboUser)
                            cmbString = clscustomarray.Staff
                            clscustomarray.contentDelete(clscustomarray.Staff)
                            clscustomarray.contentDelete(clscustomarray.Course)
                            cboUser.Focus()
                        Else
                            ' A normal pick discards any earlier custom state before refilling.
                            If Not IsNothing(arrayId) Then
                                Array.Clear(arrayId, 0, arrayId.Length)
                            End If

                            pnlCustom.Visible = False
                            Call uEnableControls(False, btnCancel)
                            Call uEnableControls(True, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnRefresh, btnUpload, btnClose)

                            clscustomarray.contentDelete(clscustomarray.Staff)
                            clscustomarray.contentDelete(clscustomarray.Course)

                            ' Order matters: staff ids go into cboUser.Tag before fillCourse, and
                            ' course ids are resolved before the part, assessment, term and trial
                            ' combos are refilled.
                            getStaffId()
                            fillCourse()
                            getCourseId()
                            fillPart()
                            fillAssessment()
                            fillTerm()
                            fillTrial()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Call errorTrap(ex.Message, "Item")
        End Try
    End Sub

    'Custom Select All Check Box Checked Changed
    Private Sub chkCustomSelectAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCustomSelectAll.CheckedChanged
        Try
            ' A nonzero chkLod suppresses the check/uncheck of every list item for a single event;
            ' the flag is cleared at the end of every run.
            If chkLod = 0 Then
                If chkCustomSelectAll.Checked = True Then
                    For x As Integer = 0 To lstCustom.Items.Count - 1
                        lstCustom.Items(x).Checked = True
                    Next
                Else
                    For x As Integer = 0 To lstCustom.Items.Count - 1
                        lstCustom.Items(x).Checked = False
                    Next
                End If
            End If

            chkLod = 0
        Catch ex As Exception
            Call errorTrap(ex.Message, "Item")
        End Try
    End Sub

    'Custom Select OK Button Clicked
    Private Sub btnCustomOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCustomOK.Click
        Try
            ' collectCheckedIds leaves the checked ids in checkedIds and their count in Index, and
            ' the rest of this handler depends on both.
            collectCheckedIds()

            ' With at least one checked item the custom row is rebuilt and the dependents
            ' refilled; with none, the combo falls back to All and its custom row is removed.
            If Index > 0 Then
                If cmbString = clscustomarray.Staff Then
                    clscustomarray.contentDelete(clscustomarray.Staff)
                    customAdd(clscustomarray.Staff, checkedIds)

                    getStaffId()
                    fillCourse()
                ElseIf cmbString = clscustomarray.Course Then
                    clscustomarray.contentDelete(clscustomarray.Course)
                    customAdd(clscustomarray.Course, checkedIds)

                    getCourseId()
                    fillPart()
                    fillAssessment()
                    fillTerm()
                    fillTrial()
                End If
            Else
                ctrl.SelectedValue = gCnstAll

                If cmbString = clscustomarray.Staff Then
                    clscustomarray.contentDelete(clscustomarray.Staff)

                    getStaffId()
                    fillCourse()
                ElseIf cmbString = clscustomarray.Course Then
                    clscustomarray.contentDelete(clscustomarray.Course)

                    getCourseId()
                    fillPart()
                    fillAssessment()
                    fillTerm()
                    fillTrial()
                End If
            End If

            ' When select-all is ticked, the combo is set back to Custom and the ids are resolved
            ' again. Dependents are refilled only when the combo holds more than two entries.
            If chkCustomSelectAll.Checked Then
                ctrl.SelectedValue = gCnstCustom

                If cmbString = clscustomarray.Staff Then
                    getStaffId()

                    If cboUser.Items.Count > 2 Then
                        fillCourse()
                    End If
                ElseIf cmbString = clscustomarray.Course Then
                    getCourseId()

                    If cboCourse.Items.Count > 2 Then
                        fillPart()
                        fillAssessment()
                        fillTerm()
                        fillTrial()
                    End If
                End If
            End If

            ctrl.Focus()
            pnlCustom.Visible = False

            ' Re-enables the filter row after the panel closes, and for the user combo also
            ' disables btnCancel.
            If ctrl.Name = "cboUser" Then
                Call uEnableControls(False, btnCancel)
                Call uEnableControls(True, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnRefresh, btnUpload, btnClose)
            ElseIf ctrl.Name = "cboCourse" Then
                Call uEnableControls(True, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnRefresh, btnUpload, btnClose)
            End If
        Catch ex As Exception
            Call errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub customAdd(ByVal Name As String, ByVal value() As Integer)
        Dim strCondition As String
        Dim intRow As Integer

        ' Pending changes on the custom dataset are accepted before the new row is appended.
        clscustomarray.dsCustom.AcceptChanges()

        If cmbString = clscustomarray.Staff Then
            ' Only the first Index entries of value are used, since the array is sized for every
            ' list row, e.g. value {3, 8, 0} with Index 2 gives "3,8" and a condition of Name
            ' followed by " IN(3,8) ".
            For x As Integer = 0 To Index - 1
                If x = 0 Then
                    customUserId = CStr(value(x))
                Else
                    customUserId = customUserId & "," & CStr(value(x))
                End If
            Next

            strCondition = Name + " IN(" + customUserId + ") "
        ElseIf cmbString = clscustomarray.Course Then
            For x As Integer = 0 To Index - 1
                If x = 0 Then
                    customCourseId = CStr(value(x))
                Else
                    customCourseId = customCourseId & "," & CStr(value(x))
                End If
            Next

            strCondition = Name + " IN(" + customCourseId + ") "
        End If

        ' The new row's position is the row count taken before Rows.Add, so the Name, Condition
        ' and Id columns are written into the row just appended.
        intRow = clscustomarray.dsCustom.Tables(0).Rows.Count
        clscustomarray.dsCustom.Tables(0).Rows.Add()

        clscustomarray.dsCustom.Tables(0).Rows(intRow).Item("Name") = Name
        clscustomarray.dsCustom.Tables(0).Rows(intRow).Item("Condition") = strCondition

        If cmbString = clscustomarray.Staff Then
            clscustomarray.dsCustom.Tables(0).Rows(intRow).Item("Id") = customUserId
        ElseIf cmbString = clscustomarray.Course Then
            clscustomarray.dsCustom.Tables(0).Rows(intRow).Item("Id") = customCourseId
        End If
    End Sub

    ''' <summary>
    ''' Collects the Id from column 1 of every checked row. Index ends as the count of checked rows.
    ''' checkedIds is first sized with room for every row.
    ''' </summary>
    Private Sub collectCheckedIds()
        ReDim checkedIds(lstCustom.Items.Count - 1)
        Array.Clear(checkedIds, 0, checkedIds.Length)
        Index = 0

        For x As Integer = 0 To lstCustom.Items.Count - 1
            If lstCustom.Items(x).Checked Then
                ' Column 1 of each list item must hold integer text; CInt throws otherwise, and
                ' the calling handler's Try reports the error.
                checkedIds(Index) = CInt(lstCustom.Items(x).SubItems(1).Text)
                Index = Index + 1
            End If
        Next
    End Sub

    'Custom Select Cancel Button Clicked
    Private Sub btnCustomCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCustomCancel.Click
        Dim intCustomCancel As Integer

        pnlCustom.Visible = False
        Call uEnableControls(True, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnRefresh, btnUpload, btnClose)

        ' intCustomCancel becomes 1 when dsCustom already holds a row whose first column equals
        ' cmbString, so an earlier custom choice for this list is kept unchanged.
        If clscustomarray.dsCustom.Tables(0).Rows.Count > 0 Then
            For x As Integer = 0 To clscustomarray.dsCustom.Tables(0).Rows.Count - 1
                If clscustomarray.dsCustom.Tables(0).Rows(x).Item(0) = cmbString Then
                    intCustomCancel = 1
                End If
            Next
        Else
            ' With no custom rows at all, the course combo is put back to All.
            cboCourse.SelectedValue = gCnstAll
        End If

        ' No stored custom row for this list: the combo loses focus of the half-made pick, its
        ' custom row is cleared when nothing is selected, and it falls back to All.
        If intCustomCancel = 0 Then
            ctrl.Focus()

            If cmbString = clscustomarray.Staff Then
                If ctrl.SelectedIndex = -1 Then
                    clscustomarray.contentDelete(clscustomarray.Staff)
                End If
            ElseIf cmbString = clscustomarray.Course Then
                If ctrl.SelectedIndex = -1 Then
                    clscustomarray.contentDelete(clscustomarray.Course)
                End If
            End If

            ctrl.SelectedValue = gCnstAll
        End If

        chkCustomSelectAll.Checked = False
    End Sub

    'Combo Part Change
    Private Sub cboPart_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPart.SelectedIndexChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                ' Changing the part refills assessment, term and trial in that order, since each
                ' depends on the ones before it.
                If Me.ActiveControl.Name = "cboPart" Then
                    If cboPart.SelectedValue <> Nothing Then
                        fillAssessment()
                        fillTerm()
                        fillTrial()
                        cboPart.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            Call errorTrap(ex.Message, "Item")
        End Try
    End Sub

    'Combo Assessment Change
    Private Sub cboAssessment_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAssessment.SelectedIndexChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboAssessment" Then
                    ' existTerm decides whether the term list must be rebuilt for the new
                    ' assessment.
                    If cboAssessment.SelectedValue <> Nothing Then

                        existTerm()
                        cboAssessment.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            Call errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Checks the current term and trial against the subject details table. Terms are refilled when
    ''' no row matches the assessment and term, or when one does but none also matches the trial.
    ''' E.g. assessment 5, term 2, trial 1, with rows (5,2,3) only: the term list is refilled.
    ''' </summary>
    Private Sub existTerm()
        Dim dt As New DataTable


        dt = getSubjectDetails()

        ' The filter is built by joining the selected values into the expression text, so these
        ' values must be numeric for DataTable.Select to parse it.
        If dt.Select(" AssessmentId=" & cboAssessment.SelectedValue & " AND TermId=" & cboTerm.SelectedValue).Count > 0 Then
            If dt.Select(" AssessmentId=" & cboAssessment.SelectedValue & " AND TermId=" & cboTerm.SelectedValue & " AND TrialId=" & cboTrial.SelectedValue).Count <= 0 Then
                fillTerm()
            End If
        Else
            fillTerm()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the trial list after a term change, checking the current assessment, term and trial
    ''' against the subject details table.
    ''' </summary>
    Private Sub existTrial()
        Dim dt As New DataTable
        dt = getSubjectDetails()

        If dt.Select(" AssessmentId=" & cboAssessment.SelectedValue & " AND TermId=" & cboTerm.SelectedValue & " AND TrialId=" & cboTrial.SelectedValue).Count <= 0 Then
            fillTrial()
        End If

        fillTrial()
    End Sub

    'Combo Term Change
    Private Sub cboTerm_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTerm.SelectedIndexChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboTerm" Then
                    If cboTerm.SelectedValue <> Nothing Then
                        existTrial()
                        cboTerm.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            Call errorTrap(ex.Message, "Item")
        End Try
    End Sub

    'Combo Trial Change
    Private Sub cboTrial_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTrial.SelectedIndexChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboTrial" Then
                    If cboTrial.SelectedValue <> Nothing Then
                        cboTrial.Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            Call errorTrap(ex.Message, "Item")
        End Try
    End Sub
#End Region

    'Upload Button
    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Try
            If isValidUpload() Then
                strAction = "U"

                ' A match with the fixed value stored under this parameter uploads at once.
                ' Otherwise the login dialog is shown modally, and strFormName tells it which form
                ' asked.
                If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
                    frmUserLogin.strFormName = Me.Name
                    upload()
                Else
                    frmUserLogin.strFormName = Me.Name
                    frmUserLogin.BringToFront()
                    frmUserLogin.ShowDialog()
                End If
            End If
        Catch ex As Exception
            Call errorTrap(ex.Message, "Item")
            ' The cursor is reset here because upload may have set the wait cursor before failing.
            Cursor = Cursors.Default
        End Try
    End Sub

    'uploads Marks and Exams
    Public Sub upload()

        Dim sqlTrans As OleDbTransaction
        Dim blnTrans As Boolean = False
        blnNewUpload = False

        ' blnNewUpload is worked out before either upload path runs.
        blnNewUpload = isNewExamUpload()

        ' With mark upload unticked only exams are sent; the transactional mark path below is
        ' skipped.
        If chkUploadMark.Checked = False Then
            uploadOnlyExams()
        Else


            Try
                If isNetwork() Then
                    If isValidUpload() Then

                        If isStudentsUploded() Then
                            If getDetails() Then

                                Cursor = Cursors.WaitCursor

                                ' The save, the JSON generation and the batch-id update all share
                                ' this transaction, so a rollback undoes every one of them
                                ' together.
                                sqlTrans = conSchool.BeginTransaction
                                blnTrans = True

                                save(sqlTrans)
                                generate_Json_MarkEntry(sqlTrans)


                                'Sync to telviLio online
                                If jsonCreated > 0 Then


                                    Dim strFileActionKey As String = "MARK_ENTRY"
                                    ' jsonCreated above zero means mark entry JSON was produced
                                    ' and must be sent online; the call leaves the raw reply in
                                    ' strOnlineResponse.
                                    Dim state As Boolean = uploadtoeSSOnline(strFileActionKey)

                                    Cursor = Cursors.Default
                                    If state Then
                                        ' The reply is read as a JSON object, and its "content"
                                        ' value is kept as the online batch id. A missing key
                                        ' throws, and the Catch below then rolls back because
                                        ' blnTrans is still true.
                                        Dim responseDictionary = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strOnlineResponse)
                                        Dim description As String = responseDictionary("description")
                                        Dim onlineBatchId As String = responseDictionary("content")
                                        updateIsJsonGenerated(sqlTrans, onlineBatchId)

                                        ' The authentication parameter is set to the same value
                                        ' btnUpload checks, so later uploads skip the login
                                        ' dialog.
                                        UpdateParams("z†‰‰|z‹")


                                        Call uMsgI(" MarkEntry upload started...")
                                        ' The commit comes after the timer starts and the batch id
                                        ' is stored. The form is then locked to the confirm step,
                                        ' with upload, refresh and the filter group disabled.
                                        startTimer()
                                        sqlTrans.Commit()
                                        blnTrans = False
                                        jsonCreated = 0
                                        btnUpload.Enabled = False
                                        btnRefresh.Enabled = False
                                        btnConfirm.Enabled = True
                                        gbTop.Enabled = False
                                        btnConfirm.Select()
                                    Else
                                        ' A failed online call discards the saved marks and
                                        ' disables mark upload before showing the reply.
                                        sqlTrans.Rollback()
                                        blnTrans = False

                                        jsonCreated = 0
                                        chkUploadMark.Checked = False
                                        chkUploadMark.Enabled = False

                                        showFailedMessage(strOnlineResponse)

                                    End If
                                Else
                                    ' No JSON was produced, so the transaction is committed anyway
                                    ' and the message explains why. Part 2 or 3 with
                                    ' isPart2Or3MarkEntry set asks for grade entry; any other case
                                    ' reports the marks as already uploaded.
                                    chkUploadMark.Checked = False
                                    chkUploadMark.Enabled = False
                                    sqlTrans.Commit()
                                    blnTrans = False
                                    If cboPart.SelectedValue = gcnstPart2Id And isPart2Or3MarkEntry = True Then
                                        Call uMsgI("Set Grade Entry for Part 2 Exam Upload.")
                                    ElseIf cboPart.SelectedValue = gcnstPart3Id And isPart2Or3MarkEntry = True Then
                                        Call uMsgI("Set Grade Entry for Part 3 Exam Upload.")
                                    Else
                                        Call uMsgI("Already uploaded.")
                                    End If
                                    ' Any open login form is cleared of its password and closed,
                                    ' here and in each failure branch below.
                                    If Application.OpenForms.OfType(Of frmUserLogin).Any Then
                                        frmUserLogin.txtPassword.Text = ""
                                        frmUserLogin.Close()
                                    End If
                                End If

                                Cursor = Cursors.Default
                            Else
                                chkUploadMark.Checked = False
                                chkUploadMark.Enabled = False
                                ' getDetails returned False, meaning the subject assessment setup
                                ' is incomplete, so nothing is saved.
                                Call uMsgI(" Unable to Upload.. CourseSubject Assessment/SubSubject Assessment/Divisions/Maximum Mark Not Set")
                                If Application.OpenForms.OfType(Of frmUserLogin).Any Then
                                    frmUserLogin.txtPassword.Text = ""
                                    frmUserLogin.Close()
                                End If

                            End If
                        Else
                            chkUploadMark.Checked = False
                            chkUploadMark.Enabled = False
                            Call uMsgI("Some Students of Selected Course are not Uploaded.. " & vbNewLine & " Upload Students")
                            If Application.OpenForms.OfType(Of frmUserLogin).Any Then
                                frmUserLogin.txtPassword.Text = ""
                                frmUserLogin.Close()
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                chkUploadMark.Checked = False
                chkUploadMark.Enabled = False
                ' blnTrans is true only between BeginTransaction and a commit or rollback, so
                ' Rollback runs only on a transaction still open.
                If blnTrans Then
                    sqlTrans.Rollback()
                End If
                jsonCreated = 0
                Cursor = Cursors.Default
                Call errorTrap(ex.Message, "Item")
            End Try
        End If


    End Sub


End Class
