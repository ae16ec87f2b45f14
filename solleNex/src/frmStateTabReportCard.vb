' Uploads report card JSON files to an online service and then marks the pending upload rows as
' sent. A button click runs uploadReportCard, which either reuses a stored, decrypted password or
' opens the login dialog after setting its strFormName to this form's name. On the direct path,
' upload runs ExportOrPrint, which gathers the pending UploadIds into struploadid before calling
' uploadtoeSSOnline. Only a nonzero result from the upload object leads to the table update and to
' saving the parameter and encrypted password. Otherwise the online response is shown through
' showFailedMessage.
Imports System.IO
Imports System.IO.File
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports telviLioOnline

Public Class frmStateTabReportCard
#Region "Declaration"

    Dim installationId As String
    Dim strSchoolId As String
    Dim strBaseAddress, strBucketName As String
    Dim errMessage As String
    ''' <summary>
    ''' Action key passed to the upload object as fileActionKey on every upload from this form.
    ''' </summary>
    Const strFileActionKey As String = "UAS_REPORT_CARDS"
    Dim strJsonFileName, strFileName As String
    Dim strSelAssessmentNames As String
    Dim strOnlineResponse As String
    Dim blnSuccessUpload As Boolean
    Dim fileNum As Long
    Dim uploadStatus As Integer = 0
    ''' <summary>
    ''' Comma-separated UploadIds collected by ExportOrPrint and read by updateTabupload; empty when
    ''' no row is pending.
    ''' </summary>
    Dim struploadid As String
#End Region

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Try
            uploadReportCard()
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True in every path, including the early exit when isNetwork reports no network, so
    ''' the result says nothing about whether the upload succeeded.
    ''' </summary>
    Public Function uploadReportCard() As Boolean
        Dim blnResult As Boolean = True
        If isNetwork() = False Then
            Return blnResult
        End If
        Me.Cursor = Cursors.WaitCursor
        ' When the stored value matches this fixed string, the saved password is decrypted into
        ' isAuthenticatedUser and the upload starts without a prompt; otherwise the login dialog
        ' opens instead.
        If getParams("STATE_TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
            frmUserLogin.strFormName = Me.Name
            isAuthenticatedUser = Decrypt(getParams("STATE_TELVILIO_ONLINE_AUTH_PWD", conReg, Nothing))
            upload()
        Else
            frmUserLogin.strFormName = Me.Name
            frmUserLogin.ShowDialog()
            frmUserLogin.BringToFront()
        End If
        Me.Cursor = Cursors.Default
        Return blnResult
    End Function

    Public Sub upload()
        Try
            ExportOrPrint("telviLioOnline")
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Checks installation id, school id, base address and bucket name in that order, shows a
    ''' message for the first empty one and returns False.
    ''' </summary>
    Private Function isValidUpload()
        If txtInstallationId.Text = "" Then
            uMsgE("Set Installation Id")
            Return False
        ElseIf txteSSSchoolId.Text = "" Then
            uMsgE("Set telviLio School Id")
            Return False
        ElseIf strBaseAddress = "" Then
            uMsgE("Set telviLio Base Address ")
            Return False
        ElseIf strBucketName = "" Then
            uMsgE("Set telviLio Bucket Name ")
            Return False
        End If
        Return True
    End Function

    Private Sub ExportOrPrint(val As String)

        Dim strSql As String = "SELECT UploadId FROM TabUploadReportCardeSSOnline WHERE UploadStatus = 'N'"
        Dim dt As DataTable
        dt = getDataTable(strSql, Nothing, Nothing)
        struploadid = ""
        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                ' The first id starts the list and each later one is appended after a comma, so
                ' rows 3, 7 and 9 give 3,7,9 for the IN clause.
                If struploadid = "" Then
                    struploadid = dt.Rows(i).Item("UploadId").ToString
                Else
                    struploadid = struploadid & "," & dt.Rows(i).Item("UploadId").ToString
                End If
            Next
        End If

        ' The upload runs even when no pending rows were found; updateTabupload then exits without
        ' touching the table.
        blnSuccessUpload = uploadtoeSSOnline(strFileActionKey)
        If blnSuccessUpload = True Then
            uploadStatus = 1
        Else
            uploadStatus = 0
        End If

        ' On success the same string that uploadReportCard compares against is passed to
        ' UpdateParams, and the password is encrypted and passed to UpdatePassword.
        If uploadStatus > 0 Then
            updateTabupload()
            UpdateParams("z†‰‰|z‹")
            UpdatePassword(Encrypt(isAuthenticatedUser))
            uMsgI("Report Card uploading completed")
        Else
            showFailedMessage(strOnlineResponse)
        End If

    End Sub

    Private Sub updateTabupload()

        Dim cmd As New OleDb.OleDbCommand
        Dim strSql As String

        ' Updating Report Card Table
        If struploadid = "" Then
            Exit Sub
        End If
        ' Marks only the ids gathered before the upload, so rows added while the upload ran stay
        ' pending.
        strSql = "UPDATE  TabUploadReportCardeSSOnline SET UploadStatus = 'Y' WHERE UploadId IN (" + struploadid + ")"
        cmd = New OleDb.OleDbCommand(strSql, conSchool)
        cmd.ExecuteNonQuery()
        cmd.Dispose()

    End Sub

    Private Function uploadtoeSSOnline(ByVal fileActionKey As String) As Boolean
        Dim objeSSOnlineUpload As New telviLioOnline.UploadData()
        Dim strInstallationId, strOnlineSchoolId As String
        Dim strOnlineBaseAddress As String = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg, Nothing)
        Dim strOnlineBucketName As String = getParams("TELVILIO_ONLINE_S3PATH", conReg, Nothing)
        strInstallationId = getParams("INSTALLATION-ID", conReg, Nothing)
        strOnlineSchoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        ' Takes the first file in the installation's JSON_REPORTCARDS folder; an empty folder
        ' makes the index throw, and the Try in upload reports it through errorTrap.
        strJsonFileName = Path.GetFileName(My.Computer.FileSystem.GetFiles("C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & strInstallationId & "\UAS\JSON_REPORTCARDS")(0))
        With objeSSOnlineUpload
            .schoolId = strOnlineSchoolId
            ' CInt throws if the stored installation id is not numeric.
            .installationId = CInt(strInstallationId)
            .academicYear = gAcademicYearDesc
            .baseAddress = strOnlineBaseAddress
            .bucketName = strOnlineBucketName
            .fileActionKey = fileActionKey
            .jsonFileName = strJsonFileName
            .password = isAuthenticatedUser
            Dim intResult As Integer = .UploadUASReportCards()
            strOnlineResponse = .onlineResponse
            ' Any nonzero result counts as success; onlineResponse is saved first so a failure can
            ' be reported afterwards.
            Return IIf(intResult = 0, False, True)

        End With
    End Function

    Private Sub frmStateTabReportCard_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Cursor = Cursors.WaitCursor
            init()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the values that isValidUpload checks; uploadtoeSSOnline reads the base address and
    ''' bucket name again through getParams at upload time.
    ''' </summary>
    Private Sub init()
        txtInstallationId.Text = getParams("INSTALLATION-ID", conReg, Nothing)
        txteSSSchoolId.Text = geSSSchoolId
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg, Nothing)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg, Nothing)
    End Sub

End Class
