' Downloads either student profile data or student photos from an online service for the
' configured installation and school, and records the result in the local school database.
' Settings are read from the registry connection when the form loads, and the download button
' checks them before it runs downLoad or opens the login dialog. Each download goes through the
' same steps in order: fetch, write locally inside an OleDb transaction, confirm with the server,
' then set sync flags and commit. Module-level strings carry the server reply and the id lists
' between these helper calls, so the calls must run in that order.
Imports telviLioOnline
Imports Newtonsoft.Json
Imports System.IO

Public Class frmDownloadStudentDetails
    Dim strBaseAddress As String
    Dim strBucketName As String
    Dim strFileName As String
    ''' <summary>
    ''' Holds the text of the last server reply. After downloadStudents it holds the name of the
    ''' downloaded JSON file, which readStudentDetails then opens.
    ''' </summary>
    Dim strOnlineResponse As String
    Dim downloadFolder As String
    Dim strResponseStatus As String
    ''' <summary>
    ''' Comma-separated admission numbers, such as "1024,1025", placed directly inside the SQL IN
    ''' lists of updateStudentData and updateStudentPhoto.
    ''' </summary>
    Dim strStudentIds As String
    Dim arrFileNames As String()
    ''' <summary>
    ''' Comma-separated ids sent to the server by confirmDownload. Each id is the installation id
    ''' with the admission number appended, so installation 7 and student 1024 give "71024".
    ''' </summary>
    Dim strIdtoUpdate As String
    Dim strFileActionKey As String

    Private Sub frmDownloadStudentDetails_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Cursor = Cursors.WaitCursor
            init()
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub


    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' The form is disposed before Close is called, so the next time it is shown it is built
        ' again and runs its Load handler.
        Dispose()
        Close()
    End Sub

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        Try
            Cursor = Cursors.WaitCursor
            If isValidDownload() Then
                ' The stored authentication parameter must equal this value before the download
                ' runs straight away. Otherwise the login dialog opens modally and is given this
                ' form's Name.
                If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg) = "z†‰‰|z‹" Then
                    frmUserLogin.strFormName = Name
                    downLoad()
                Else
                    frmUserLogin.strFormName = Name
                    frmUserLogin.BringToFront()
                    frmUserLogin.ShowDialog()
                End If
            End If
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub init()
        showTitleIcon(Me)
        initForm()
        refreshForm()
    End Sub
    Private Sub initForm()
        ' These registry values feed isValidDownload, which rejects the download if any of them is
        ' empty.
        txtInstllationId.Text = getParams("INSTALLATION-ID", conReg)
        txteSSSchoolId.Text = geSSSchoolId
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg)
    End Sub
    Private Sub refreshForm()
        ' The student-data option is selected by default, so downLoad takes the profile branch
        ' unless the user picks photos.
        rbnStudentDetails.Select()
    End Sub

    ''' <summary>
    ''' Checks each setting in turn and reports only the first one that is empty. The function has
    ''' no declared type, so its Boolean result comes back as Object.
    ''' </summary>
    Private Function isValidDownload()
        If txtInstllationId.Text = "" Then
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


    Public Sub downLoad()
        strFileName = ""
        strOnlineResponse = ""
        strFileActionKey = ""
        ' The radio button picks the branch. Any state other than student details, including the
        ' photo option, runs the photo branch.
        If rbnStudentDetails.Checked Then
            If Not FileIO.FileSystem.DirectoryExists("C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\STUDENTS\DATA\") Then
                FileIO.FileSystem.CreateDirectory("C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\STUDENTS\DATA\")
            End If
            ' The folder is built per installation id, so downloads for different installations do
            ' not mix.
            downloadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\STUDENTS\DATA\"
            strFileActionKey = "DOWNLOAD_STUDENT_DATA"
            Cursor = Cursors.WaitCursor
            ' A False result here means the service refused or had nothing to send. The else
            ' branch below tells the two cases apart by the reply text.
            If downloadStudents(strFileActionKey) Then
                Dim FTransOpen As Boolean = False
                Dim tranObj As OleDb.OleDbTransaction
                Try
                    ' The transaction opens only after the file has arrived. Every local save and
                    ' the flag update then share it, so a rejected confirmation undoes all of
                    ' them.
                    tranObj = conSchool.BeginTransaction()
                    FTransOpen = True
                    If readStudentDetails(conSchool, tranObj) Then
                        strFileActionKey = "CONFIRM_STUDENT_DATA"
                        ' The confirmation is sent only after every record has been saved locally,
                        ' using the id list that readStudentDetails built.
                        If confirmDownload(strFileActionKey) Then
                            ' Only a reply containing "Synchronized" counts as success. Any other
                            ' reply rolls back even when confirmDownload returned True.
                            If strOnlineResponse.Contains("Synchronized") Then
                                updateStudentData(tranObj)
                                UpdateParams("z†‰‰|z‹")
                                tranObj.Commit()
                                FTransOpen = False
                                uMsgI("Student details saved successfully")
                            Else
                                tranObj.Rollback()
                                FTransOpen = False
                                showFailedMessage(strOnlineResponse)
                            End If
                        Else
                            tranObj.Rollback()
                            FTransOpen = False
                            showFailedMessage(strOnlineResponse)
                        End If
                    Else
                        tranObj.Rollback()
                        FTransOpen = False
                        ' An empty student list still stores the same parameter value as a
                        ' success, before the user is told there was nothing to download.
                        UpdateParams("z†‰‰|z‹")
                        uMsgI("No data to download")
                    End If
                    FTransOpen = False
                    Cursor = Cursors.Default
                Catch ex As Exception
                    ' FTransOpen is True only between BeginTransaction and Commit or Rollback.
                    ' This keeps an exception raised after a commit from rolling back a finished
                    ' transaction.
                    If FTransOpen = True Then
                        tranObj.Rollback()
                        FTransOpen = False
                    End If
                    Cursor = Cursors.Default
                    errorTrap(ex.Message, "Item")
                End Try
            Else
                Cursor = Cursors.Default
                ' This reply text means no profiles are pending, which is handled like an empty
                ' download rather than as a failure.
                If strOnlineResponse.Contains("no student details for updation") Then
                    UpdateParams("z†‰‰|z‹")
                    uMsgI("No data to download")
                Else
                    showFailedMessage(strOnlineResponse)
                End If
                Exit Sub
            End If
        Else
            If Not FileIO.FileSystem.DirectoryExists("C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\STUDENTS\Photo") Then
                FileIO.FileSystem.CreateDirectory("C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\STUDENTS\Photo")
            End If
            downloadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\STUDENTS\Photo"
            strFileActionKey = "DOWNLOAD_STUDENT_PHOTO"
            Dim FTransOpen As Boolean = False
            Dim tranObj As OleDb.OleDbTransaction
            Dim IntCount As Integer
            strIdtoUpdate = ""
            strStudentIds = ""
            Try
                Cursor = Cursors.WaitCursor
                ' The photo branch first checks the user with the PHOTO_UPLOAD key. A refusal
                ' shows the reply stored by authUser.
                If authUser("PHOTO_UPLOAD") Then
                    If downloadStudentsPhoto(strFileActionKey) Then
                        tranObj = conSchool.BeginTransaction()
                        FTransOpen = True
                        IntCount = arrFileNames.Length
                        ' The ids come from every file now in the download folder, not from
                        ' arrFileNames. The folder is only deleted after a successful commit, so
                        ' files left by an earlier failed run are included again.
                        For Each foundFile As String In My.Computer.FileSystem.GetFiles(downloadFolder)
                            ' FileInfo.Name keeps the extension, so a photo file must be named
                            ' with its bare admission number. A name like "1024.jpg" makes
                            ' toAdmissionNo throw, and the Catch rolls back.
                            Dim photoStudentId As String = toAdmissionNo(My.Computer.FileSystem.GetFileInfo(foundFile).Name)
                            ' The first file starts both lists and later files are appended after
                            ' a comma. Three files named 1, 2 and 3 under installation 7 give
                            ' "1,2,3" and "71,72,73".
                            If strIdtoUpdate = "" Or strStudentIds = "" Then
                                strIdtoUpdate = txtInstllationId.Text & photoStudentId
                                strStudentIds = photoStudentId
                            Else
                                strIdtoUpdate = strIdtoUpdate & "," & txtInstllationId.Text & photoStudentId
                                strStudentIds = strStudentIds & "," & photoStudentId
                            End If
                        Next

                        If confirmDownload(strFileActionKey) Then
                            If strOnlineResponse.Contains("Synchronized") Then
                                Dim pathLinkedFiles As String = gDataPath & "linkedFiles"
                                ' Call Directory Copy method 
                                My.Computer.FileSystem.CopyDirectory(downloadFolder, pathLinkedFiles, True)
                                updateStudentPhoto(tranObj)
                                UpdateParams("z†‰‰|z‹")
                                tranObj.Commit()
                                FTransOpen = False
                                ' The download folder is removed only after the commit, so a
                                ' failed run leaves the photos in place for the next attempt.
                                If Dir(downloadFolder, FileAttribute.Directory) <> "" Then

                                    FileIO.FileSystem.DeleteDirectory(downloadFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
                                End If
                                Cursor = Cursors.Default
                                uMsgI("Student Photos Saved successfully")
                            Else
                                tranObj.Rollback()
                                FTransOpen = False
                                Cursor = Cursors.Default
                                showFailedMessage(strOnlineResponse)
                            End If
                        Else
                            tranObj.Rollback()
                            FTransOpen = False
                            Cursor = Cursors.Default
                            showFailedMessage(strOnlineResponse)
                        End If
                    Else
                        Cursor = Cursors.Default
                        ' This reply means no photo is pending; any other is a failure.
                        If strOnlineResponse.Contains("no photos to download") Then
                            UpdateParams("z†‰‰|z‹")
                            uMsgI("No photo to download")
                        Else
                            showFailedMessage(strOnlineResponse)
                        End If
                    End If
                Else
                    Cursor = Cursors.Default
                    showFailedMessage(strOnlineResponse)
                End If
            Catch ex As Exception
                If FTransOpen = True Then
                    tranObj.Rollback()
                    FTransOpen = False
                End If
                Cursor = Cursors.Default
                errorTrap(ex.Message, "Item")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Asks the service whether the current user may perform the given action. A nonzero return
    ''' means yes, and the reply text is kept for error messages.
    ''' </summary>
    Private Function authUser(ByVal fileActionKey As String)
        Dim uploadData As New UploadData
        uploadData.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg)
        uploadData.installationId = CInt(txtInstllationId.Text)
        uploadData.academicYear = gAcademicYearDesc
        uploadData.fileActionKey = fileActionKey
        uploadData.baseAddress = strBaseAddress
        uploadData.bucketName = strBucketName
        uploadData.password = isAuthenticatedUser

        Dim rValue As Integer = uploadData.IsAuthenticatedUser()
        strOnlineResponse = uploadData.onlineResponse
        uploadData = Nothing

        Return IIf(rValue = 0, False, True)
    End Function

    Private Function downloadStudents(ByVal fileActionKey As String)
        Dim uploadData As New UploadData
        uploadData.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg)
        uploadData.installationId = CInt(txtInstllationId.Text)
        uploadData.academicYear = gAcademicYearDesc
        uploadData.baseAddress = strBaseAddress
        uploadData.bucketName = strBucketName
        uploadData.fileActionKey = fileActionKey
        uploadData.password = isAuthenticatedUser
        ' A return of 0 means failure. The reply is stored both as the file name and as the
        ' response text, because a successful reply names the downloaded file.
        Dim rValue As Integer = uploadData.DownloadStudentData()
        strFileName = uploadData.onlineResponse
        strOnlineResponse = strFileName
        uploadData = Nothing
        Return IIf(rValue = 0, False, True)
    End Function

    Private Function downloadStudentsPhoto(ByVal fileActionKey As String)
        strStudentIds = ""
        Dim uploadData As New UploadData
        uploadData.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg)
        uploadData.installationId = CInt(txtInstllationId.Text)
        uploadData.academicYear = gAcademicYearDesc
        uploadData.baseAddress = strBaseAddress
        uploadData.bucketName = strBucketName
        uploadData.fileActionKey = fileActionKey
        ' The service writes the photos into downloadFolder, which downLoad must set before this
        ' call.
        uploadData.dataPath = downloadFolder
        Dim IsSuccess As Boolean = False
        IsSuccess = uploadData.DownloadDirectory()
        arrFileNames = uploadData.fileNames
        strOnlineResponse = uploadData.onlineResponse
        uploadData = Nothing
        ' Converting a Boolean to a number gives -1 for True and 0 for False, so negating it gives
        ' 1 or 0. True becomes 1, which is nonzero and returns True, while False becomes 0 and
        ' returns False.
        Return IIf(-IsSuccess = 0, False, True)
    End Function

    Private Function confirmDownload(ByVal fileActionKey As String) As Boolean
        Dim uploadData As New UploadData
        uploadData.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg)
        uploadData.installationId = CInt(txtInstllationId.Text)
        uploadData.academicYear = gAcademicYearDesc
        uploadData.baseAddress = strBaseAddress
        uploadData.bucketName = strBucketName
        uploadData.fileActionKey = fileActionKey
        ' Sends the installation-prefixed id list built by readStudentDetails or by the photo
        ' loop. The reply is checked by the caller for "Synchronized".
        uploadData.studentIds = strIdtoUpdate
        uploadData.password = isAuthenticatedUser
        Dim rValue As Integer = uploadData.ConfirmDownloadStudentData()
        strOnlineResponse = uploadData.onlineResponse

        uploadData = Nothing

        Return IIf(rValue = 0, False, True)
    End Function

    Private Sub updateStudentData(ByVal tranObj As OleDb.OleDbTransaction)
        Dim cmd As New OleDb.OleDbCommand
        ' Sets the profile sync flag inside the caller's transaction for every admission number in
        ' strStudentIds, so it commits or rolls back together with the saved records.
        Dim strUpdate As String = "UPDATE Students SET IsStudentProfileSyncedTELVILIOOnline = 'Y' WHERE AdmissionNo IN ( " & strStudentIds & " )"
        Dim cmdMark As New OleDb.OleDbCommand(strUpdate, conSchool, tranObj)
        cmdMark.ExecuteNonQuery()
        cmdMark.Dispose()
    End Sub

    Private Sub updateStudentPhoto(ByVal tranObj As OleDb.OleDbTransaction)
        Dim cmd As New OleDb.OleDbCommand
        ' Works like updateStudentData, but sets the photo sync flag for the admission numbers
        ' taken from the downloaded file names.
        Dim strUpdate As String = "UPDATE Students SET IsStudentPhotoSyncedTELVILIOOnline = 'Y' WHERE AdmissionNo IN ( " & strStudentIds & " )"
        Dim cmdMark As New OleDb.OleDbCommand(strUpdate, conSchool, tranObj)
        cmdMark.ExecuteNonQuery()
        cmdMark.Dispose()
    End Sub

    Private Function readStudentDetails(ByVal con As OleDb.OleDbConnection, ByVal tranObj As OleDb.OleDbTransaction) As Boolean

        ' Reads the JSON array from the downloaded file into StudentList objects. The file name is
        ' the server reply kept by downloadStudents.
        Dim arrStudentList As List(Of StudentList) = JsonConvert.DeserializeObject(Of List(Of StudentList))(System.IO.File.ReadAllText(downloadFolder & "\" & strOnlineResponse))
        Dim strStudentId As String
        Dim record As Hashtable

        strStudentIds = ""
        strIdtoUpdate = ""
        'Save Student
        Dim IntCount As Integer
        IntCount = arrStudentList.Count
        ' An empty array returns False, which makes downLoad roll back and report that there is
        ' nothing to download.
        If IntCount > 0 Then
            For i As Integer = 0 To IntCount - 1
                ' Entries without an OfflineStudentId are skipped. They add nothing to the id
                ' lists and nothing is saved for them.
                If arrStudentList(i).OfflineStudentId IsNot Nothing Then
                    ' The first character of the online id is dropped, and the rest must be an
                    ' integer. For example, "S1024" becomes "1024", while "S10a4" throws.
                    strStudentId = toAdmissionNo(arrStudentList(i).OfflineStudentId.Remove(0, 1))
                    If strStudentIds = "" Then
                        strStudentIds = strStudentId.ToString
                    Else
                        strStudentIds = strStudentIds & "," & strStudentId.ToString
                    End If
                    If strIdtoUpdate = "" Then
                        strIdtoUpdate = txtInstllationId.Text & strStudentId
                    Else
                        strIdtoUpdate = strIdtoUpdate & "," & txtInstllationId.Text & strStudentId
                    End If
                    ' Only the fields present in the JSON go into the record, so saveRecords
                    ' receives only the columns that have values. The record is matched by
                    ' AdmissionNo and saved within the caller's transaction.
                    record = New Hashtable
                    If arrStudentList(i).GuardianName IsNot Nothing Then record.Add("GName", strSQL(arrStudentList(i).GuardianName))
                    If arrStudentList(i).Address IsNot Nothing Then record.Add("Address", strSQL(arrStudentList(i).Address))
                    If arrStudentList(i).EmailId IsNot Nothing Then record.Add("GEmail", strSQL(arrStudentList(i).EmailId))
                    If arrStudentList(i).MobileNo IsNot Nothing Then record.Add("GMobileno", strSQL(arrStudentList(i).MobileNo))
                    saveRecords("Students", record, " AdmissionNo=" & strStudentId & "", conSchool, tranObj)
                End If
            Next
            Return True
        Else
            Return False
        End If
    End Function

    Private Function downloadStudentPhoto(ByVal con As OleDb.OleDbConnection, ByVal tranObj As OleDb.OleDbTransaction) As Boolean

        Return Nothing
    End Function

    Private Function toAdmissionNo(ByVal value As String) As String
        Dim number As Long
        ' Only integer text under invariant culture is accepted, and NumberStyles.Integer also
        ' allows a leading sign and surrounding spaces. Nothing throws any other input, including
        ' Nothing.
        If value Is Nothing OrElse Not Long.TryParse(value, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, number) Then
            Throw New FormatException("Invalid admission number: " & value)
        End If
        ' The original text is returned, not the parsed number, so "0042" stays "0042" in the id
        ' lists and SQL.
        Return value
    End Function
End Class
