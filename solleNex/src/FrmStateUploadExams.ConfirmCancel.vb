' Handles the confirm and cancel stages of uploading exam marks to the online service, plus the
' custom selection panel and a few form event handlers. uploadOnlyExams saves the exam rows,
' builds the JSON and uploads it inside one OleDb transaction on conSchool, committing only after
' the service accepts the file and the local rows are marked queued and completed.
' btnConfirm_Click and btnCancel_Click call confirm or cancel directly when a stored
' authentication parameter equals a fixed value; otherwise they store an action code in strAction
' and open the login form. confirm picks a branch by text found in strOnlineResponse, and each
' branch sets the button states and then commits or rolls back. Form fields such as
' strOnlineResponse, strFileName, jsonCreated and uploadId carry results between these calls.
Imports System.Data.OleDb
Imports Newtonsoft.Json

Partial Public Class FrmStateUploadExams
    Inherits Form

    'For Custom selection

    'ONLINE CODE - 08 JUN 2023

    Private Sub uploadOnlyExams()
        ' tran and blnTransaction together let the Catch block roll back only while a transaction
        ' is open and not yet committed or rolled back.
        Dim tran As OleDbTransaction = Nothing
        Dim blnTransaction As Boolean = False
        Try
            ' Each guard that fails reports to the user, unticks and disables chkUploadMark, and
            ' closes the login form, so a failed run leaves no partial state.
            If isNetwork() AndAlso isValidUpload() Then
                If isStudentsUploded() Then
                    If getDetails() Then
                        Me.Cursor = Cursors.WaitCursor
                        ' One transaction covers the local saves, JSON generation and the
                        ' post-upload updates, so a rejected upload also discards the saved exam
                        ' rows.
                        tran = conSchool.BeginTransaction()
                        blnTransaction = True
                        saveOnlyExams(tran)
                        generate_Json_Exams(tran)
                        ' A jsonCreated count of zero means no JSON was written, so the
                        ' transaction is rolled back and no upload is attempted.
                        If jsonCreated > 0 Then
                            Dim strFileActionKey As String = "MARK_ENTRY_NEW"
                            Dim blnUploaded As Boolean = uploadtoeSSOnline(strFileActionKey)
                            Me.Cursor = Cursors.Default
                            If blnUploaded Then
                                ' The response is parsed as a JSON object that must carry
                                ' "description" and "content" keys. A missing key throws, and the
                                ' Catch block then rolls everything back. The content value
                                ' becomes the batch id stored by updateIsJsonGenerated.
                                Dim dicResponse As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strOnlineResponse)
                                Dim strDescription As String = dicResponse("description")
                                Dim strContent As String = dicResponse("content")
                                updateIsJsonGenerated(tran, strContent)
                                updateMarkEntry(tran, "COMPLETED")
                                ' Passes the same fixed value that the click handlers compare the
                                ' authentication parameter against.
                                UpdateParams("z†‰‰|z‹")
                                uMsgI(" Uploaded Successfully")
                                startTimer()
                                ' The commit comes last, so an exception in any step above still
                                ' reaches the Catch with blnTransaction True and is rolled back.
                                tran.Commit()
                                blnTransaction = False
                                ' jsonCreated is reset on every exit path so that the next run
                                ' starts counting from zero.
                                jsonCreated = 0
                                btnUpload.Enabled = True
                                btnRefresh.Enabled = True
                                ' After a successful upload, Confirm is disabled and Upload and
                                ' Refresh are enabled again, ready for the next batch.
                                btnConfirm.Enabled = False
                                gbTop.Enabled = True
                            Else
                                tran.Rollback()
                                blnTransaction = False
                                jsonCreated = 0
                                showFailedMessage(strOnlineResponse)
                            End If
                        Else
                            My.Forms.frmUserLogin.Close()
                            tran.Rollback()
                            blnTransaction = False
                            chkUploadMark.Checked = False
                            chkUploadMark.Enabled = False
                            uMsgI("No data to upload")
                        End If
                        Me.Cursor = Cursors.Default
                    Else
                        ' PartId decides which missing setup steps the message names. Part 1 lists
                        ' max score, evaluation method and allotment; part 2 lists max score and
                        ' allotment; any other value lists allotment only.
                        If PartId = 1 Then
                            uMsgI(" Unable to Upload, Set Max Score or Set Evaluation Method or Userwise Allotment Not Done")
                        ElseIf PartId = 2 Then
                            uMsgI(" Unable to Upload, Set Max Score or Userwise Allotment Not Done")
                        Else
                            uMsgI(" Unable to Upload, Userwise Allotment Not Done")
                        End If
                        chkUploadMark.Checked = False
                        chkUploadMark.Enabled = False
                        My.Forms.frmUserLogin.Close()
                    End If
                Else
                    uMsgI("Some Students Of Selected Course are Not Uploaded.. " & vbCrLf & " Upload Students")
                    chkUploadMark.Checked = False
                    chkUploadMark.Enabled = False
                    My.Forms.frmUserLogin.Close()
                End If
            End If
        Catch ex As Exception
            chkUploadMark.Checked = False
            chkUploadMark.Enabled = False
            ' blnTransaction is False after any commit or rollback above, which prevents a second
            ' rollback on an already finished transaction.
            If blnTransaction Then
                tran.Rollback()
            End If
            jsonCreated = 0
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub btnConfirm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConfirm.Click
        Try
            If isEnableUpload() Then
                ' When the stored flag equals the fixed value, confirm runs at once. Otherwise
                ' strAction is set to "C" and the login form opens modally, holding this form's
                ' name in strFormName. ShowDialog blocks until the login form closes.
                If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
                    My.Forms.frmUserLogin.strFormName = Me.Name
                    confirm()
                Else
                    My.Forms.frmUserLogin.strFormName = Me.Name
                    strAction = "C"
                    My.Forms.frmUserLogin.BringToFront()
                    My.Forms.frmUserLogin.ShowDialog()
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Public Sub confirm()
        Dim tran As OleDbTransaction = Nothing
        Dim blnTransaction As Boolean = False
        Try
            If isEnableUpload() Then
                ' strFileName is cleared so that no file name left from an earlier upload stays in
                ' the form field during confirmation.
                strFileName = ""
                Me.Cursor = Cursors.WaitCursor
                tran = conSchool.BeginTransaction()
                blnTransaction = True
                ' confirmUpload receives strUploadIds, and its outcome leaves response text in
                ' strOnlineResponse, which the branches below inspect.
                Dim blnConfirmed As Boolean = confirmUpload(strUploadIds)
                Me.Cursor = Cursors.Default
                If blnConfirmed Then
                    ' Even after a successful confirmation, the mark entry is set to COMPLETED
                    ' only when the response reports completion; otherwise only the message is
                    ' shown and the empty transaction is committed.
                    If strOnlineResponse.Contains("MarkEntry upload completed...") Then
                        updateMarkEntry(tran, "COMPLETED")
                        UpdateParams("z†‰‰|z‹")
                    End If
                    uMsgI("Uploaded Successfully")
                    startTimer()
                    tran.Commit()
                    blnTransaction = False
                    btnUpload.Enabled = True
                    btnConfirm.Enabled = False
                    btnRefresh.Enabled = True
                    gbTop.Enabled = True
                    chkUploadMark.Checked = False
                    chkUploadMark.Enabled = False
                ElseIf strOnlineResponse.Contains("Failed") Then
                    updateMarkEntry(tran, "FAILED")
                    Dim dicResponse As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strOnlineResponse)
                    uMsgE(dicResponse("description") & dicResponse("content"))
                    tran.Commit()
                    blnTransaction = False
                    btnUpload.Enabled = True
                    btnConfirm.Enabled = False
                    btnRefresh.Enabled = True
                    btnClose.Enabled = True
                    gbTop.Enabled = True
                    UpdateParams("z†‰‰|z‹")
                    startTimer()
                    chkUploadMark.Checked = False
                    chkUploadMark.Enabled = False
                ElseIf strOnlineResponse.Contains("MarkEntry Upload not completed...") Then
                    UpdateParams("z†‰‰|z‹")
                    startTimer()
                    uMsgI("Upload Processing")
                    tran.Rollback()
                    blnTransaction = False
                ElseIf strOnlineResponse.Contains("MarkEntry upload Expired...") Then
                    updateMarkEntry(tran, "FAILED")
                    Dim dicExpired As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strOnlineResponse)
                    uMsgE("Exam Upload Expired..Please Upload Exam Again..")
                    tran.Commit()
                    blnTransaction = False
                    btnUpload.Enabled = True
                    btnConfirm.Enabled = False
                    btnRefresh.Enabled = True
                    btnClose.Enabled = True
                    gbTop.Enabled = True
                    UpdateParams("z†‰‰|z‹")
                    startTimer()
                    chkUploadMark.Checked = False
                    chkUploadMark.Enabled = False
                ElseIf strOnlineResponse.Contains("Invalid password") Then
                    showFailedMessage(strOnlineResponse)
                    tran.Rollback()
                    blnTransaction = False
                    btnUpload.Enabled = False
                    btnRefresh.Enabled = False
                    btnConfirm.Enabled = True
                    gbTop.Enabled = False
                    chkUploadMark.Checked = False
                    chkUploadMark.Enabled = False
                Else
                    showFailedMessage(strOnlineResponse)
                    tran.Rollback()
                    blnTransaction = False
                    btnUpload.Enabled = True
                    btnConfirm.Enabled = False
                    btnRefresh.Enabled = True
                    btnClose.Enabled = True
                    gbTop.Enabled = True
                    chkUploadMark.Checked = False
                    chkUploadMark.Enabled = False
                End If
            Else
                uMsgI("No Upload with specified condition")
                My.Forms.frmUserLogin.Close()
            End If
        Catch ex As Exception
            If blnTransaction Then
                tran.Rollback()
            End If
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Copies form state into a new UploadData object, calls UploadSchoolData, and copies its
    ''' onlineResponse into strOnlineResponse for the caller to parse. A zero result gives False;
    ''' any other value, such as 1 or -1, gives True. CInt on the installation text box throws for
    ''' non-numeric text, and the exception reaches the caller's Catch.
    ''' </summary>
    Private Function uploadtoeSSOnline(ByVal fileActionKey As String) As Boolean
        Dim objUpload As New telviLioOnline.UploadData
        objUpload.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        objUpload.installationId = CInt(txtInstllationId.Text)
        objUpload.academicYear = gAcademicYearDesc
        objUpload.baseAddress = strBaseAddress
        objUpload.bucketName = strBucketName
        objUpload.fileActionKey = fileActionKey
        objUpload.fileName = strFileName
        objUpload.password = isAuthenticatedUser
        objUpload.isNewUpload = blnNewUpload
        Dim intResult As Integer = objUpload.UploadSchoolData()
        strOnlineResponse = objUpload.onlineResponse
        objUpload = Nothing
        uploadtoeSSOnline = IIf(intResult = 0, False, True)
    End Function

    Private Sub updateIsJsonGenerated(ByVal tranObj As OleDbTransaction, ByVal batchId As String)
        Dim cmd As New OleDbCommand
        ' Marks every row whose IsJsonGenerated is still 'N' as generated and QUEUED and stamps it
        ' with the batch id, so the update is not limited to rows saved in this run. The batchId
        ' passes through strSQL before it is joined into the statement.
        Dim strQuery As String = "UPDATE tABUploadMarkEntryeSSOnline Set IsJsonGenerated = 'Y', UploadStatus = 'QUEUED' , OnlineBatchImportId = " & strSQL(batchId) & " WHERE IsJsonGenerated ='N'"
        ' The command runs on conSchool inside the caller's transaction, so it is undone together
        ' with the rest on rollback.
        cmd = New OleDbCommand(strQuery, conSchool, tranObj)
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    ''' <summary>
    ''' Appends to the uploadId field rather than resetting it, so ids build up across calls. Each
    ''' entry is the installation id text followed by an UploadId. For example, with uploadId at 0,
    ''' text "12" and rows 5 and 7, the result is "125" and then "125,127". With no rows and
    ''' uploadId empty, it becomes -1.
    ''' </summary>
    Private Function getUploadedId(ByVal divisionId As Integer, ByVal courseSubid As Integer, ByVal staffId As Integer) As Object
        Dim i As Integer
        ' Only rows for the selected term (cboTerm) with DownloadStatus 'N' for this division,
        ' subject and staff member are collected.
        Dim dt As DataTable = getDataTable("SELECT UploadId FROM TabUploadMarkEntryeSSOnline WHERE DivisionId=" & divisionId & " AND TabCourseSubjectId=" & courseSubid & " AND EvaluationId =" & cboTerm.SelectedValue & "  AND DownloadStatus='N' AND StaffId=" & staffId & "", conSchool, Nothing)
        If dt.Rows.Count > 0 Then
            For i = 0 To dt.Rows.Count - 1
                If uploadId = 0 Then
                    uploadId = txtInstllationId.Text & dt.Rows(i)("UploadId")
                Else
                    uploadId = uploadId & "," & txtInstllationId.Text & dt.Rows(i)("UploadId")
                End If
            Next
        ElseIf uploadId = "" Then
            uploadId = -1
        End If
        Return uploadId
    End Function

    Private Sub getBatchId()
        Dim dt As New DataTable
        ' strIdToUpdate must be a non-empty comma-separated id list. Only the first row's batch id
        ' is kept, and an empty result throws at Rows(0).
        dt = getDataTable("SELECT DISTINCT OnlineBatchImportId FROM TabUploadMarkEntryeSSOnline WHERE UploadId IN (" & strIdToUpdate & ")", conSchool, Nothing)
        strBatchId = dt.Rows(0)("OnlineBatchImportId")
    End Sub

    ''' <summary>
    ''' collectCheckedIds fills checkedIds and Index. When Index is above zero, the stored custom
    ''' set for staff or course is replaced and the dependent combos are refilled: staff refills
    ''' courses, and course refills parts and terms. When nothing is checked, the combo goes back to
    ''' All and its custom set is deleted.
    ''' </summary>
    Private Sub btnCustomOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCustomOK.Click
        Try
            collectCheckedIds()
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
                    fillTerm()
                End If
            Else
                ctrl.SelectedValue = gCnstAll
                If cmbString = clscustomarray.Staff Then
                    clscustomarray.contentDelete(clscustomarray.Staff)
                    getStaffId()
                    ' The dependent list is refilled only when the combo holds more than two
                    ' items.
                    If cboUser.Items.Count > 2 Then
                        fillCourse()
                    End If
                ElseIf cmbString = clscustomarray.Course Then
                    clscustomarray.contentDelete(clscustomarray.Course)
                    getCourseId()
                    If cboCourse.Items.Count > 2 Then
                        fillPart()
                        fillTerm()
                    End If
                End If
            End If
            ' With select-all ticked, the combo is switched back to Custom after the steps above
            ' and the dependent lists are recomputed.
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
                        fillTerm()
                    End If
                End If
            End If
            ctrl.Focus()
            pnlCustom.Visible = False
            ' Only the staff combo path also disables btnCancel; both paths re-enable the
            ' selection combos and the main buttons.
            If ctrl.Name = "cboUser" Then
                uEnableControls(False, New Control() {btnCancel})
                uEnableControls(True, New Control() {cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnUpload, btnClose})
            ElseIf ctrl.Name = "cboCourse" Then
                uEnableControls(True, New Control() {cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnUpload, btnClose})
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Scans column 0 of the first custom table for an entry matching cmbString. When no saved
    ''' custom set exists for this combo and nothing is selected, any partial entries are dropped
    ''' and the combo returns to All, so it never shows Custom without stored ids.
    ''' </summary>
    Private Sub btnCustomCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCustomCancel.Click
        pnlCustom.Visible = False
        uEnableControls(True, New Control() {cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnUpload, btnClose})
        Dim intFound As Integer
        If clscustomarray.dsCustom.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To clscustomarray.dsCustom.Tables(0).Rows.Count - 1
                If clscustomarray.dsCustom.Tables(0).Rows(i)(0) = cmbString Then
                    intFound = 1
                End If
            Next
        End If
        If intFound = 0 Then
            ctrl.Focus()
            If cmbString = clscustomarray.Staff Then
                If ctrl.SelectedIndex = -1L Then
                    clscustomarray.contentDelete(clscustomarray.Staff)
                End If
            ElseIf cmbString = clscustomarray.Course Then
                If ctrl.SelectedIndex = -1L Then
                    clscustomarray.contentDelete(clscustomarray.Course)
                End If
            End If
            ctrl.SelectedValue = gCnstAll
        End If
        ' Select-all is cleared so the panel opens unticked next time.
        chkCustomSelectAll.Checked = False
    End Sub

    Private Sub chkUploadMark_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkUploadMark.CheckedChanged
        ' lblExpired is visible exactly when chkUploadMark is ticked.
        If chkUploadMark.Checked Then
            lblExpired.Visible = True
        Else
            lblExpired.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Works like uploadtoeSSOnline but calls DeleteMarkEntry with markUploadedId and tabulation
    ''' code "STATE". It first sets TLS 1.2 on ServicePointManager, which affects the whole process.
    ''' Any nonzero result gives True.
    ''' </summary>
    Private Function deleteUploadedFiles(ByVal uploadId As String) As Object
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        Dim objUpload As New telviLioOnline.UploadData
        objUpload.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        objUpload.markUploadedId = uploadId
        objUpload.baseAddress = strBaseAddress
        objUpload.academicYear = gAcademicYearDesc
        objUpload.installationId = CInt(txtInstllationId.Text)
        objUpload.bucketName = strBucketName
        objUpload.tabulationTypeCode = "STATE"
        objUpload.password = isAuthenticatedUser
        Dim intResult As Integer = objUpload.DeleteMarkEntry()
        strOnlineResponse = objUpload.onlineResponse
        objUpload = Nothing
        deleteUploadedFiles = IIf(intResult = 0, False, True)
    End Function

    ''' <summary>
    ''' Deletes the local rows for a comma-separated id list in its own transaction, rolling back
    ''' and reporting on failure. upldId is placed straight into the IN clause, so it must be a
    ''' non-empty list.
    ''' </summary>
    Private Sub deleteUpldMrkEntry(ByVal upldId As String)
        Dim tran As OleDbTransaction = conSchool.BeginTransaction()
        Try
            deleteRecords("TabUploadMarkEntryeSSOnline", "UploadId in (" & upldId & ")", conSchool, tran)
            tran.Commit()
        Catch ex As Exception
            tran.Rollback()
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub FrmStateUploadExams_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Try
            ' KeyData must match the whole combination. Ctrl+Shift+F2 sets isKeyAll and Escape
            ' clears it, each followed by re-evaluating the remove option. Alt+E re-enables
            ' chkUploadMark after the upload paths have disabled it.
            Select Case e.KeyData
                Case Keys.Control Or Keys.Shift Or Keys.F2
                    isKeyAll = True
                    isEnableRemove()
                Case Keys.Escape
                    isKeyAll = False
                    isEnableRemove()
                Case Keys.Alt Or Keys.E
                    chkUploadMark.Enabled = True
            End Select
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Fills two form tables. dtStudent holds the division's students with blank placeholder
    ''' columns, filtered by a single course, by the custom course list in cboCourse.Tag, or not at
    ''' all for All. dtMarkEntryDetails holds the sub-subject scores for the selected term, with
    ''' every row marked present ('P').
    ''' </summary>
    Private Sub getSubSubjectMarkEntryDetails(ByVal divId As Long, ByVal courseSubId As Long, ByVal tranObj As OleDbTransaction, ByVal SubSubjectId As Long)
        Dim strQuery As String
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue <> gCnstCustom Then
                strQuery = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId FROM Students  WHERE Students.CourseID=" & cboCourse.SelectedValue & " AND Students.DivisionID=" & divId & ""
            Else
                strQuery = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId FROM Students  WHERE Students.CourseID IN (" & cboCourse.Tag & ") AND Students.DivisionID=" & divId & ""
            End If
        Else
            strQuery = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId FROM Students  WHERE  Students.DivisionID=" & divId & ""
        End If
        ' Students are ordered by ClassNo and then Name.
        strQuery &= " ORDER BY ClassNo,Name "
        If tranObj Is Nothing Then
            dtStudent = getDataTable(strQuery, conSchool, Nothing)
        Else
            dtStudent = getDataTable(strQuery, conSchool, tranObj)
        End If

        ' Rows where neither TEScore nor CEScore is above zero are left out of the score table.
        strQuery = "SELECT TabSubSubjectScoreEntryDetails.AdmissionNo, 'P' As Attendance,TabSubSubjectScoreEntryDetails.CEScore, TabSubSubjectScoreEntryDetails.CEGrade, TabSubSubjectScoreEntryDetails.TEScore, TabSubSubjectScoreEntryDetails.TEGrade ,'' As Theory,'' As Practical  FROM TabSubSubjectScoreEntryMaster INNER JOIN TabSubSubjectScoreEntryDetails ON TabSubSubjectScoreEntryMaster.TabSubSubjectScoreEntryID = TabSubSubjectScoreEntryDetails.TabSubSubjectScoreEntryID Where SubSubjectid=" & SubSubjectId & " And EvaluationId= " & cboTerm.SelectedValue & " And (TabSubSubjectScoreEntryDetails.TEScore>0 OR TabSubSubjectScoreEntryDetails.CEScore>0 )  " & " And Divisionid=" & divId & ""
        If tranObj Is Nothing Then
            dtMarkEntryDetails = getDataTable(strQuery, conSchool, Nothing)
        Else
            dtMarkEntryDetails = getDataTable(strQuery, conSchool, tranObj)
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Try
            If isValidCancel() Then
                ' Mirrors the confirm handler, but the action code stored for the login form is
                ' "R".
                If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
                    My.Forms.frmUserLogin.strFormName = Me.Name
                    cancel()
                Else
                    My.Forms.frmUserLogin.strFormName = Me.Name
                    strAction = "R"
                    My.Forms.frmUserLogin.BringToFront()
                    My.Forms.frmUserLogin.ShowDialog()
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Public Sub cancel()
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The checks are repeated here because cancel is public and can be called without
            ' going through the click handler's validation.
            If isValidCancel() Then
                If isNetwork() Then
                    If getDetails() Then
                        CancelUploading()
                        isKeyAll = False
                        isEnableRemove()
                    Else
                        uMsgI(" Subjects are not allotted to users")
                        My.Forms.frmUserLogin.Close()
                    End If
                End If
                ' cboUser gets the selection after a valid cancel request even when there is no
                ' network.
                cboUser.Select()
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub cboPart_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboPart.SelectedIndexChanged
        Try
            ' The term list is refilled only when the user changes cboPart while it has focus, not
            ' when code sets its selection while filling the combos.
            If Not IsNothing(Me.ActiveControl) AndAlso Me.ActiveControl.Name = "cboPart" AndAlso cboPart.SelectedValue <> Nothing Then
                fillTerm()
                cboPart.Focus()
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Function isValidCancel() As Object
        ' Part and Term must both move off the Select placeholder; focus goes to the first one
        ' still unset.
        If cboPart.SelectedValue = gCnstSelect Then
            uMsgI(" Select Part")
            cboPart.Focus()
            isValidCancel = False
        ElseIf cboTerm.SelectedValue = gCnstSelect Then
            uMsgI(" Select Term")
            cboTerm.Focus()
            isValidCancel = False
        Else
            isValidCancel = True
        End If
    End Function

    Private Function confirmationMsg() As Object
        ' The Yes/No box defaults to No, so pressing Enter returns False; the function returns
        ' True only when the user clicks Yes.
        Dim objResult As Object = MsgBox("Uploaded details of specified Criteria will be deleted!" & vbCrLf & "Do you want to continue ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Confirm " & cnstFormCaption & " Remove ")
        If objResult = MsgBoxResult.Yes Then
            confirmationMsg = True
        ElseIf objResult = MsgBoxResult.No Then
            confirmationMsg = False
        End If
    End Function
End Class
