' Removes mark entries that were already uploaded to the online service, and confirms a pending
' upload, for the criteria chosen on the form. Removal flows cancel → CancelUploading →
' getUploadedId (once per row of dtTempUsers1) → deleteUploadedFiles → deleteUpldMrkEntry. The
' shared field uploadId collects the remote ids along the way. Confirmation runs confirm inside
' one OleDb transaction on conSchool and turns the reply text into a status update, a commit or
' rollback, and a button layout. Both paths read the shared strOnlineResponse right after the
' remote call, so it must hold the reply to the call just made. The small helpers run UPDATE or
' SELECT statements against USAUploadMarkEntryeSSOnline inside a transaction the caller passes in.
Imports System.Net
Imports System.Data.OleDb
Imports telviLioOnline
Imports Newtonsoft.Json

Partial Public Class frmUASUploadExams
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Entry point for removal. The cursor is reset on both the normal and the exception path, so
    ''' an error never leaves the wait cursor showing.
    ''' </summary>
    Sub cancel()
        Try
            Me.Cursor = Cursors.WaitCursor
            If isValidCancel() Then
                ' If the network check fails, nothing is shown here; only focus moves back to
                ' cboUser.
                If isNetwork() = True Then
                    If getDetails() = True Then
                        CancelUploading()
                        isKeyAll = False
                        isEnableRemove()
                    Else
                        ' When getDetails returns False, the removal stops and the login form is
                        ' closed.
                        uMsgI(" Subjects are not allotted to users")
                        frmUserLogin.Close()
                    End If


                End If
                cboUser.Select()
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Checks the four criteria in the order Part, Assessment type, Term, Assessment. The first one
    ''' still on gCnstSelect gets a message and focus. The result is True only when none of them is
    ''' on gCnstSelect. No return type is declared, so the Boolean comes back boxed as Object.
    ''' </summary>
    Private Function isValidCancel()
        If cboPart.SelectedValue = gCnstSelect Then
            uMsgI(" Select Part")
            cboPart.Focus()
            Return False
        ElseIf cboAssessment.SelectedValue = gCnstSelect Then
            uMsgI(" Select Assessment Type")
            cboAssessment.Focus()
            Return False
        ElseIf cboTerm.SelectedValue = gCnstSelect Then
            uMsgI(" Select Term")
            cboTerm.Focus()
            Return False
        ElseIf cboTrial.SelectedValue = gCnstSelect Then
            uMsgI(" Select Assessment")
            cboTrial.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' DefaultButton2 makes No the default answer, so pressing Enter does not delete anything. Any
    ''' other result falls out of the Select and returns Nothing.
    ''' </summary>
    Private Function confirmationMsg()
        Select Case MsgBox("Uploaded details of specified Criteria will be deleted!" & vbNewLine & "Do you want to continue ?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question, "Confirm " & cnstFormCaption & " Remove ")
            Case vbYes
                Return True
            Case vbNo
                Return False
        End Select
    End Function


    ''' <summary>
    ''' Gathers the upload ids for every allotted row, asks for confirmation, deletes them remotely,
    ''' then deletes the matching local rows. Every outcome after the remote call writes the same
    ''' parameter and restarts the timer.
    ''' </summary>
    Private Sub CancelUploading()
        Dim strSubSubjectId As String
        Dim lngCount, lngCount1 As Long
        Dim subCount As Long = 0
        ' Must be cleared first, because getUploadedId appends to uploadId rather than replacing
        ' it.
        uploadId = ""
        Dim cancelCount As Long
        Dim divisionId, courseSubjectId, staffId As Integer
        For lngCount = 0 To dtTempUsers1.Rows.Count() - 1
            divisionId = dtTempUsers1.Rows(lngCount)("DivisionId")
            courseSubjectId = dtTempUsers1.Rows(lngCount)("CourseSubjectId")
            staffId = dtTempUsers1.Rows(lngCount)("StaffId")
            strSubSubjectId = uNullStr(dtTempUsers1.Rows(lngCount)("SubSubjectId"))
            ' The return value is ignored; the ids pile up in uploadId across the loop.
            getUploadedId(divisionId, courseSubjectId, staffId, strSubSubjectId)
        Next
        ' Still empty here means no local row with DownloadStatus 'N' matched any of the allotted
        ' rows.
        If uploadId <> "" Then
            If confirmationMsg() Then
                blnSuccessDelete = deleteUploadedFiles(uploadId)
                ' Text replies are tested before JSON parsing, because a "No Data" or "Invalid
                ' password" reply is not the expected dictionary and would fail to deserialize.
                If strOnlineResponse.Contains("No Data") Then
                    subCount = 0
                    uMsgI("Can't delete Uploaded files")
                    UpdateParams("z†‰‰|z‹")
                    startTimer()
                    Exit Sub
                ElseIf strOnlineResponse.Contains("Invalid password") Then
                    showFailedMessage(strOnlineResponse)
                    Exit Sub
                End If
                ' A successful reply is a JSON object whose "uploadedId" entry holds a
                ' comma-separated list of ids.
                Dim deserializedObjDelete As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strOnlineResponse)
                Dim strDeleteResponse As String = deserializedObjDelete("uploadedId")
                Dim id As String()
                id = strDeleteResponse.Split(",")
                Dim upldMrkId As String = ""
                ' Drops the first character of each id before rebuilding the list. For example,
                ' the reply "X12,X15" becomes "12,15".
                For lngCount1 = 0 To id.Length() - 1
                    If upldMrkId = "" Then
                        upldMrkId = id(lngCount1).Remove(0, 1)
                    Else
                        upldMrkId += "," & id(lngCount1).Remove(0, 1)
                    End If
                Next
                ' Local rows are deleted only when DeleteMarkEntry returned a nonzero code.
                If blnSuccessDelete = True Then
                    deleteUpldMrkEntry(upldMrkId)
                    subCount += 1
                End If
                ' subCount can only become 1, and only when the remote delete succeeded. So the
                ' first branch reports success and the last branch reports failure.
                If subCount > 0 Then
                    uMsgI("Successfully Deleted Uploaded files")
                    UpdateParams("z†‰‰|z‹")
                    startTimer()
                ElseIf subCount = 0 AndAlso blnSuccessDelete = True Then
                    uMsgI("No exams to remove")
                    UpdateParams("z†‰‰|z‹")
                    startTimer()
                Else
                    uMsgI("Can't delete Uploaded files")
                    UpdateParams("z†‰‰|z‹")
                    startTimer()
                End If
            End If
        Else
            cancelCount += 1
            uMsgI("No exams are uploaded with specific criteria")
            frmUserLogin.Close()
        End If
    End Sub
    ''' <summary>
    ''' Appends to uploadId, comma-separated, every UploadId matching one division, course subject,
    ''' staff member and optional sub-subject for the chosen term and trial. Each id gets
    ''' txtInstllationId.Text in front. For example, with installation text "7" and UploadIds 3 and
    ''' 4, an empty uploadId becomes "73,74", and the next call continues that list.
    ''' </summary>
    Private Function getUploadedId(divisionId As Long, courseSubid As Long, staffId As Long, Optional subSubjectId As String = Nothing)
        Dim strSQL As String
        Dim cntExam As Integer
        Dim dtUploadedId As DataTable
        Dim strUserCond As String = ""
        If cboUser.SelectedValue <> gCnstAll Then
            If cboUser.SelectedValue = gCnstCustom Then
                strUserCond = strUserCond & " USAUploadMarkEntryeSSOnline.StaffId IN (" & cboUser.Tag & ")"
            Else
                strUserCond = strUserCond & " USAUploadMarkEntryeSSOnline.StaffId =" & cboUser.SelectedValue
            End If
        Else
            strUserCond = strUserCond & " USAUploadMarkEntryeSSOnline.StaffId IN (" & cboUser.Tag & ")"
        End If
        Dim examCount As Integer = dtTempUsers1.DefaultView.Count

        ' In VB a String compared with = Nothing is also True when it is empty. So an empty
        ' sub-subject id uses the query without the SubSubjectId filter.
        If subSubjectId = Nothing Then
            ' Only rows with DownloadStatus 'N' are picked. updateMarkEntry sets that value when a
            ' confirm finishes.
            strSQL = "SELECT UploadId FROM USAUploadMarkEntryeSSOnline WHERE " &
                    "DivisionId=" & divisionId & " AND CourseSubjectId=" & courseSubid & " AND TermId=" & cboTerm.SelectedValue &
                    " AND TrialId=" & cboTrial.SelectedValue & " AND DownloadStatus='N' AND StaffId=" & staffId & ""
        Else
            strSQL = "SELECT UploadId FROM USAUploadMarkEntryeSSOnline WHERE " &
                "DivisionId=" & divisionId & " AND CourseSubjectId=" & courseSubid & " AND TermId=" & cboTerm.SelectedValue &
                " AND TrialId=" & cboTrial.SelectedValue & " AND DownloadStatus='N' AND StaffId=" & staffId & " AND SubSubjectId=" & subSubjectId & " "
        End If
        dtUploadedId = getDataTable(strSQL, conSchool)
        If dtUploadedId.Rows.Count > 0 Then
            For cntExam = 0 To dtUploadedId.Rows.Count - 1
                If uploadId = "" Then
                    uploadId = txtInstllationId.Text & dtUploadedId.Rows(cntExam)("UploadId")

                Else
                    uploadId = uploadId & "," & txtInstllationId.Text & dtUploadedId.Rows(cntExam)("UploadId")

                End If
            Next
        End If
        Return uploadId
    End Function

    ''' <summary>
    ''' Sends the remote delete for the prefixed id list and leaves the reply text in
    ''' strOnlineResponse for CancelUploading. Returns False only when DeleteMarkEntry returns 0.
    ''' </summary>
    Private Function deleteUploadedFiles(uploadId As String)
        ' 3072 is the SecurityProtocolType value for TLS 1.2. It is set before the request is
        ' made.
        System.Net.ServicePointManager.SecurityProtocol = CType(3072, SecurityProtocolType)
        Dim obj As New UploadData()
        obj.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg)
        obj.markUploadedId = uploadId
        obj.baseAddress = strBaseAddress
        obj.academicYear = gAcademicYearDesc
        obj.installationId = txtInstllationId.Text
        obj.bucketName = strBucketName
        obj.tabulationTypeCode = "UAS"
        obj.password = isAuthenticatedUser
        Dim returnCodes As Integer = obj.DeleteMarkEntry()
        ' The reply is copied to the shared field before the object is released.
        strOnlineResponse = obj.onlineResponse
        obj = Nothing
        Return IIf(returnCodes = 0, False, True)
    End Function

    ''' <summary>
    ''' Deletes the local rows for the cleaned id list in its own transaction. Any error rolls back
    ''' and is reported through errorTrap instead of being thrown.
    ''' </summary>
    Private Sub deleteUpldMrkEntry(upldId As String)
        Dim tranObj As OleDbTransaction
        tranObj = conSchool.BeginTransaction
        Try
            ' The list is placed directly inside an IN clause. Anything other than digits, commas,
            ' whitespace and hyphens throws, which leads to the rollback below.
            If Not System.Text.RegularExpressions.Regex.IsMatch(If(upldId, ""), "^[0-9,\s\-]*$") Then
                Throw New ArgumentException("Invalid upload id list")
            End If
            deleteRecords("USAUploadMarkEntryeSSOnline", "UploadId IN (" & upldId & " )", conSchool, tranObj)
            tranObj.Commit()
        Catch ex As Exception
            tranObj.Rollback()
            errorTrap(ex.Message, "Item")
        End Try

    End Sub
    ''' <summary>
    ''' Marks one upload row as needing JSON again and stores its TEMax. Ids of zero or below are
    ''' skipped. maxMark goes into the SQL text as-is, so it must already be a valid SQL numeric
    ''' literal.
    ''' </summary>
    Private Sub updateUploadMarkEntryeSSOnline(id As Long, maxMark As String, tranObj As OleDbTransaction)
        Dim strUpdate As String
        Dim dbCommand1 As OleDbCommand
        If id > 0 Then
            strUpdate = "UPDATE USAUploadMarkEntryeSSOnline SET IsJsonGenerated = 'N', TEMax=" & maxMark & " WHERE UploadId =" & id & ""
            dbCommand1 = New OleDbCommand(strUpdate, conSchool, tranObj)
            dbCommand1.ExecuteNonQuery()
            dbCommand1.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Like updateUploadMarkEntryeSSOnline, but it records an upload status instead of a maximum
    ''' mark. The status passes through strSQL before it goes into the statement.
    ''' </summary>
    Private Sub updateFailedRecords(id As Long, maxMark As String, status As String, tranObj As OleDbTransaction)
        Dim strUpdate As String
        Dim dbCommand1 As OleDbCommand
        strUpdate = "UPDATE USAUploadMarkEntryeSSOnline SET IsJsonGenerated = 'N', UploadStatus = " & strSQL(status) & " WHERE UploadId =" & id & ""
        dbCommand1 = New OleDbCommand(strUpdate, conSchool, tranObj)
        dbCommand1.ExecuteNonQuery()
        dbCommand1.Dispose()

    End Sub
    ''' <summary>
    ''' Stamps every row whose IsJsonGenerated is 'N' with the batch id and QUEUED, whatever its
    ''' upload id. Rows therefore have to be set to 'N' by the two helpers above before this runs,
    ''' or they are left out of the batch.
    ''' </summary>
    Private Sub updateIsJsonGenerated(tranObj As OleDbTransaction, batchId As String)
        Dim strUpdate As String
        Dim dbCommand1 As OleDbCommand
        strUpdate = "UPDATE USAUploadMarkEntryeSSOnline SET IsJsonGenerated = 'Y', UploadStatus = 'QUEUED', OnlineBatchImportId = " & strSQL(batchId) & "  WHERE IsJsonGenerated ='N'"
        dbCommand1 = New OleDbCommand(strUpdate, conSchool, tranObj)
        dbCommand1.ExecuteNonQuery()
        dbCommand1.Dispose()
    End Sub
    ''' <summary>
    ''' Moves every QUEUED row to the given status and resets DownloadStatus to 'N'. That reset
    ''' makes the rows visible again to getUploadedId.
    ''' </summary>
    Private Sub updateMarkEntry(tranObj As OleDbTransaction, status As String)
        Dim strUpdate As String
        Dim dbCommand1 As OleDbCommand
        strUpdate = "UPDATE USAUploadMarkEntryeSSOnline SET UploadStatus = " & strSQL(status) & " , DownloadStatus='N' WHERE UploadStatus = 'QUEUED'"
        dbCommand1 = New OleDbCommand(strUpdate, conSchool, tranObj)
        dbCommand1.ExecuteNonQuery()
        dbCommand1.Dispose()
    End Sub

    ''' <summary>
    ''' True only when the row exists and its DownloadStatus is exactly "Y". A missing row leaves
    ''' strDownload as Nothing, which gives False.
    ''' </summary>
    Private Function isDownloaded(ByVal id As Long, tranObj As OleDbTransaction) As Boolean
        Dim dtStatus As DataTable
        dtStatus = getDataTable("SELECT DownloadStatus FROM USAUploadMarkEntryeSSOnline WHERE UploadId=" & id & "", conSchool, tranObj)
        Dim strDownload As String
        If dtStatus.Rows.Count > 0 Then
            strDownload = dtStatus.Rows(0)("DownloadStatus").ToString
        End If
        If strDownload = "Y" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same pattern as isDownloaded, for UploadStatus "FAILED". A missing row gives False.
    ''' </summary>
    Private Function isFailed(ByVal id As Long, tranObj As OleDbTransaction) As Boolean
        Dim dtUpload As DataTable
        dtUpload = getDataTable("SELECT UploadStatus FROM USAUploadMarkEntryeSSOnline WHERE UploadId=" & id & "", conSchool, tranObj)
        Dim strStatus As String
        If dtUpload.Rows.Count > 0 Then
            strStatus = dtUpload.Rows(0)("UploadStatus").ToString
        End If
        If strStatus = "FAILED" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns True only when no active student in the chosen course and divisions is missing
    ''' IsInsertedTELVILIOOnline. Returns False when there are no division ids.
    ''' </summary>
    Private Function isStudentsUploded() As Boolean
        Dim strStudentSQL As String
        Dim dbStudent As OleDbCommand
        Dim dbRead As OleDbDataReader
        Dim IsAvail As Boolean = True
        ' Fills strDivisionID, which the queries below put inside IN clauses.
        getDivisionId()
        If strDivisionID <> "" Then
            If cboCourse.SelectedValue <> gCnstAll Then
                If cboCourse.SelectedValue = gCnstCustom Then
                    strStudentSQL = "SELECT AdmissionNo FROM Students WHERE CourseId IN (" & cboCourse.Tag & ") AND DivisionID IN (" & strDivisionID & ") AND IsInsertedTELVILIOOnline Is Null AND TerminationStatus = 0"
                Else
                    strStudentSQL = "SELECT AdmissionNo FROM Students WHERE CourseId =" & cboCourse.SelectedValue & " AND DivisionID IN (" & strDivisionID & ") AND IsInsertedTELVILIOOnline Is Null AND TerminationStatus = 0"
                End If
            Else
                strStudentSQL = "SELECT AdmissionNo FROM Students WHERE DivisionId IN (" & strDivisionID & ") AND IsInsertedTELVILIOOnline Is Null AND TerminationStatus = 0"
            End If
            dbStudent = New OleDbCommand(strStudentSQL, conSchool)
            dbRead = dbStudent.ExecuteReader
            ' Reading one row is enough to know that at least one student is still missing, so the
            ' loop exits at once.
            Do While dbRead.Read()
                IsAvail = False
                Exit Do
            Loop
            dbRead.Close()
        Else
            IsAvail = False
        End If
        Return IsAvail
    End Function
    ''' <summary>
    ''' Sets strAction to "C", then runs confirm directly when the stored parameter equals the
    ''' literal this file writes through UpdateParams. Otherwise it opens the login dialog, tagged
    ''' with this form's name.
    ''' </summary>
    Private Sub btnConfirm_Click(sender As Object, e As EventArgs) Handles btnConfirm.Click
        Try
            If isEnableUpload() Then
                strAction = "C"
                If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg) = "z†‰‰|z‹" Then
                    frmUserLogin.strFormName = Me.Name
                    confirm()

                Else
                    frmUserLogin.strFormName = Me.Name
                    frmUserLogin.BringToFront()
                    frmUserLogin.ShowDialog()
                End If

            End If

        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Me.Cursor = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' The transaction is opened before confirmUpload so that status changes and the commit or
    ''' rollback follow the reply. blnTranStarted tells the Catch block whether a rollback is still
    ''' owed.
    ''' </summary>
    Sub confirm()
        Dim objTran As OleDbTransaction
        Dim blnTranStarted As Boolean = False
        Dim blnSuccess As Boolean
        Try
            If isEnableUpload() Then
                strFileName = ""
                Me.Cursor = Cursors.WaitCursor
                objTran = conSchool.BeginTransaction
                blnTranStarted = True
                blnSuccess = confirmUpload(strUploadIds)
                Me.Cursor = Cursors.Default
                If blnSuccess = True Then
                    ' Only this reply text moves QUEUED rows to COMPLETED. Other successful
                    ' replies commit with no row change.
                    If strOnlineResponse.Contains("MarkEntry upload completed...") Then
                        updateMarkEntry(objTran, "COMPLETED")
                        UpdateParams("z†‰‰|z‹")
                    End If
                    uMsgI("Uploaded Successfully")
                    startTimer()
                    objTran.Commit()
                    blnTranStarted = False
                    btnUpload.Enabled = True
                    btnConfirm.Enabled = False
                    btnRefresh.Enabled = True
                    gbTop.Enabled = True
                    chkUploadMark.Checked = False
                    chkUploadMark.Enabled = False
                ElseIf strOnlineResponse.Contains("Failed") Then
                    updateMarkEntry(objTran, "FAILED")
                    Dim deserializedObjFailed As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strOnlineResponse)
                    uMsgE(deserializedObjFailed("description") & deserializedObjFailed("content"))
                    objTran.Commit()
                    blnTranStarted = False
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
                    uMsgI("Upload Processing")
                    objTran.Rollback()
                    blnTranStarted = False
                    UpdateParams("z†‰‰|z‹")
                    startTimer()
                    chkUploadMark.Checked = False
                    chkUploadMark.Enabled = False
                ElseIf strOnlineResponse.Contains("MarkEntry upload Expired...") Then
                    updateMarkEntry(objTran, "FAILED")
                    Dim deserializedObjFailed As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strOnlineResponse)
                    uMsgE("Exam Upload Expired..Please Upload Exam Again..")
                    objTran.Commit()
                    blnTranStarted = False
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
                    objTran.Rollback()
                    blnTranStarted = False
                    btnUpload.Enabled = False
                    btnRefresh.Enabled = False
                    btnConfirm.Enabled = True
                    gbTop.Enabled = False
                    chkUploadMark.Checked = False
                    chkUploadMark.Enabled = False
                Else
                    showFailedMessage(strOnlineResponse)
                    objTran.Rollback()
                    blnTranStarted = False
                    btnUpload.Enabled = True
                    btnConfirm.Enabled = False
                    btnRefresh.Enabled = True
                    btnClose.Enabled = True
                    gbTop.Enabled = True
                    chkUploadMark.Checked = False
                    chkUploadMark.Enabled = False
                End If
            Else
                ' Reached when isEnableUpload is False at this point; the login form is closed.
                uMsgI("No Upload with specified condition")
                frmUserLogin.Close()
            End If
        Catch ex As Exception
            ' objTran is assigned only when blnTranStarted is True, so this check keeps a rollback
            ' from running on an unassigned transaction.
            If blnTranStarted = True Then
                objTran.Rollback()
            End If
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

End Class
