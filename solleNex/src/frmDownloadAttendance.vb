' Downloads student attendance for a chosen date range from an online service and writes it into
' the local school database. The download button validates settings in isDownload, then either
' runs downLoad directly or opens the login dialog. downLoad empties a per-installation download
' folder and calls downLoadAttendance, which saves the service's response as the file name. It
' then calls readAttendance, which parses that JSON file and rewrites attendance rows inside one
' transaction, and confirmDownload, whose result decides commit or rollback. The fields
' strFileName, strOnlineResponse and downloadFolder carry results between these steps, so their
' order matters.
Imports System.IO
Imports telviLioOnline.UploadData
Imports Newtonsoft.Json

Public Class frmDownloadAttendance

    ''' <summary>
    ''' Read from stored parameters in initForm; isDownload refuses to run while either is empty.
    ''' </summary>
    Private strBaseAddress As String
    Private strBucketName As String
    ''' <summary>
    ''' Kept separately from strOnlineResponse because confirmDownload needs the downloaded file
    ''' name after that field has been overwritten.
    ''' </summary>
    Private strFileName As String
    ''' <summary>
    ''' Holds the last service reply: the file name after downLoadAttendance, then the confirmation
    ''' text after confirmDownload. downLoad searches it for message text.
    ''' </summary>
    Private strOnlineResponse As String
    ''' <summary>
    ''' Ends with a backslash, and readAttendance appends another before the file name.
    ''' </summary>
    Private downloadFolder As String
    Private strQry As String
    ''' <summary>
    ''' Shared command object that readAttendance keeps reusing by resetting its text, connection
    ''' and transaction.
    ''' </summary>
    Private cmd As OleDb.OleDbCommand

    ''' <summary>
    ''' initForm must run first so that stored settings are loaded before the form is reset.
    ''' </summary>
    Private Sub init()
        Call showTitleIcon(Me)
        Call initForm()
        Call refreshForm()
    End Sub

    Private Sub initForm()
        txtInstllationId.Text = getParams("INSTALLATION-ID", conReg)
        txteSSSchoolId.Text = geSSSchoolId
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg)
    End Sub

    Private Sub refreshForm()
        ' Both pickers start on the same day, which isDownload accepts as a one-day range.
        dtpFromAttendance.Value = gTranDate
        dtpToAttendance.Value = gTranDate
        strFileName = ""
        strOnlineResponse = ""
        dtpFromAttendance.Select()
    End Sub

    ''' <summary>
    ''' Checks run in order and only the first failure is reported. Equal from and to dates pass;
    ''' only a to date earlier than the from date fails.
    ''' </summary>
    Private Function isDownload() As Boolean
        If txtInstllationId.Text = "" Then
            Call uMsgE("Set Installation Id")
            Return False
        ElseIf txteSSSchoolId.Text = "" Then
            Call uMsgE("Set telviLio School Id")
            Return False
        ElseIf strBaseAddress = "" Then
            Call uMsgE("Set telviLio Base Address")
            Return False
        ElseIf strBucketName = "" Then
            Call uMsgE("Set telviLio Bucket Name")
            Return False
        ElseIf dtpToAttendance.Value < dtpFromAttendance.Value Then
            Call uMsgI("Check Date!")
            Return False
        Else
            Return True
        End If
    End Function

    Public Sub downLoad()
        Dim cn As OleDb.OleDbConnection = Nothing
        Dim tranObj As OleDb.OleDbTransaction = Nothing

        strFileName = ""
        strOnlineResponse = ""
        ' The folder is emptied or created so that readAttendance reads only this run's file.
        If Not FileIO.FileSystem.DirectoryExists("C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\ATTENDANCE") Then
            FileIO.FileSystem.CreateDirectory("C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\ATTENDANCE")
        Else
            FileIO.FileSystem.DeleteDirectory("C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\ATTENDANCE", FileIO.DeleteDirectoryOption.DeleteAllContents)
            FileIO.FileSystem.CreateDirectory("C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\ATTENDANCE")
        End If
        downloadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\ATTENDANCE\"
        If downLoadAttendance() Then
            Dim blnIsTrans As Boolean = False
            Try
                ' If conSchool is Nothing, the Open call below throws, and the Catch reports the
                ' error.
                If conSchool IsNot Nothing Then
                    If conSchool.State = ConnectionState.Open Then
                        conSchool.Close()
                    End If
                End If
                conSchool.Open()
                tranObj = conSchool.BeginTransaction
                ' Marks the transaction as open so that the Catch rolls back only a transaction
                ' that was never committed or rolled back.
                blnIsTrans = True
                cn = conSchool
                Call readAttendance(cn, tranObj)
                ' Rows written by readAttendance are kept only if the service confirms; any other
                ' confirmation reply undoes every insert and delete.
                If confirmDownload() Then
                    tranObj.Commit()
                    blnIsTrans = False
                    ' Passes the same value that btnDownload_Click compares against the stored
                    ' parameter.
                    Call UpdateParams("z†‰‰|z‹")
                    Call uMsgI("Attendance saved successfully")
                    Call startTimer()
                ElseIf strOnlineResponse.Contains("no student attendance details") Then
                    tranObj.Rollback()
                    blnIsTrans = False
                    Call UpdateParams("z†‰‰|z‹")
                    Call uMsgI(" No attendance details to download ")
                    Call startTimer()
                Else
                    tranObj.Rollback()
                    blnIsTrans = False
                    Call showFailedMessage(strOnlineResponse)
                End If
            Catch ex As Exception
                If blnIsTrans Then
                    tranObj.Rollback()
                End If
                ' The cursor is reset here because this exception never reaches the handler in
                ' btnDownload_Click.
                Cursor = Cursors.Default
                Call errorTrap(ex.Message, "Item")
            End Try
        Else
            ' This checks the download reply itself rather than the confirmation reply. Contains
            ' is case-sensitive, so the capitalisation differs from the text checked above.
            If strOnlineResponse.Contains("No attendance details to download") Then
                Call UpdateParams("z†‰‰|z‹")
                Call startTimer()
                Call uMsgI("No attendance details to download ")
                frmUserLogin.Close()
                Exit Sub
            Else
                Call showFailedMessage(strOnlineResponse)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the school id is taken from stored parameters, not from the txteSSSchoolId box. CInt
    ''' throws on a non-numeric installation id, because isDownload checks only that it is not
    ''' empty.
    ''' </summary>
    Private Function downLoadAttendance() As Boolean
        Dim dataUpload As New telviLioOnline.UploadData
        Dim intResult As Integer
        dataUpload.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg)
        dataUpload.installationId = CInt(txtInstllationId.Text)
        dataUpload.academicYear = gAcademicYearDesc
        dataUpload.baseAddress = strBaseAddress
        dataUpload.bucketName = strBucketName
        dataUpload.fileActionKey = "DOWNLOAD_ATTENDANCE"
        ' Dates are sent as a four-digit year, a two-digit month and a two-digit day, joined by
        ' hyphens.
        dataUpload.fromDate = Format(dtpFromAttendance.Value, "yyyy-MM-dd")
        dataUpload.toDate = Format(dtpToAttendance.Value, "yyyy-MM-dd")
        dataUpload.password = isAuthenticatedUser
        intResult = dataUpload.DownloadAttendance()
        strFileName = dataUpload.onlineResponse
        strOnlineResponse = strFileName
        dataUpload = Nothing
        ' Any non-zero result from the service counts as success.
        Return IIf(intResult = 0, False, True)
    End Function

    ''' <summary>
    ''' Expects a JSON list of dates, each holding divisions, each holding only its absent students.
    ''' For every division whose date is a working day, it removes any existing master and detail
    ''' rows and inserts fresh ones. All work runs on the caller's transaction.
    ''' </summary>
    Private Sub readAttendance(cn As OleDb.OleDbConnection, tranObj As OleDb.OleDbTransaction)
        Dim deserialised As List(Of StudDivisionList)
        deserialised = JsonConvert.DeserializeObject(Of List(Of StudDivisionList))(File.ReadAllText(downloadFolder & "\" & strOnlineResponse))

        Dim i As Integer
        Dim divisionId As Integer
        Dim dt As String
        Dim attendanceId As Integer
        Dim admissionNo As Integer
        Dim forenoon As String
        Dim afternoon As String

        For i = 0 To deserialised.Count() - 1
            ' The date is converted to Date and back to text, so dt holds it in the current
            ' culture's format.
            dt = CStr(CDate(deserialised(i).AttendanceDate))

            For d = 0 To deserialised(i).Divisions.Count() - 1
                ' The division id arrives with a one-character prefix that is removed before
                ' conversion, so a value such as X12 becomes 12.
                divisionId = CInt(CStr(deserialised(i).Divisions(d).OfflineDivisionId).Remove(0, 1))
                If isWorkingDay(CDate(dt), divisionId, tranObj) Then
                    Call sqlDate(dt, True)
                    'Attendance master
                    'First delete from any attendance detail table
                    strQry = "SELECT AttendanceId FROM StudentAttendanceMaster WHERE DivisionId=" & divisionId & " AND AttDate=" & sqlDate(CDate(dt), True)
                    cmd = New OleDb.OleDbCommand(strQry, cn, tranObj)
                    ' Existing rows are deleted only when a master row already exists for this
                    ' division and date. Detail rows go first, then the master row.
                    If IsDBNull(cmd.ExecuteScalar) = False And IsNothing(cmd.ExecuteScalar) = False Then
                        strQry = "DELETE FROM StudentAttendanceDetails WHERE AttendanceId= " & cmd.ExecuteScalar
                        cmd = New OleDb.OleDbCommand(strQry, cn, tranObj)
                        cmd.ExecuteNonQuery()

                        'Then delete from table StudentAttendanceMaster
                        strQry = "DELETE FROM StudentAttendanceMaster WHERE DivisionId = " & divisionId & " AND AttDate = " & sqlDate(CDate(dt), True)
                        cmd = New OleDb.OleDbCommand(strQry, cn, tranObj)
                        cmd.ExecuteNonQuery()
                    End If

                    'Insert to StudentAttendancemaster and then get Attendanceid
                    attendanceId = CInt(getNewId("AttendanceId", "StudentAttendanceMaster", cn, tranObj))
                    ' cmd still holds an earlier query, so its text, connection and transaction
                    ' are all reset before it runs.
                    strQry = "INSERT INTO StudentAttendanceMaster (AttendanceId,DivisionId,AttDate) VALUES (" & strCSV(New Object() {attendanceId, divisionId, strSQL(dt)}) & ")"
                    cmd.CommandText = strQry
                    cmd.Connection = cn
                    If Not IsNothing(tranObj) Then cmd.Transaction = tranObj
                    cmd.ExecuteNonQuery()

                    'Insert attendance details
                    For s = 0 To deserialised(i).Divisions(d).AbsentDetails.Count() - 1

                        ' Student ids carry the same one-character prefix as division ids.
                        admissionNo = CInt(CStr(deserialised(i).Divisions(d).AbsentDetails(s).StudentId).Remove(0, 1))
                        forenoon = deserialised(i).Divisions(d).AbsentDetails(s).Forenoon
                        afternoon = deserialised(i).Divisions(d).AbsentDetails(s).Afternoon

                        strQry = "INSERT INTO StudentAttendanceDetails (AttendanceId,AdmissionNo,ForNoon,AfterNoon) VALUES (" & strCSV(New Object() {attendanceId, admissionNo, strSQL(forenoon), strSQL(afternoon)}) & ")"
                        cmd.CommandText = strQry
                        cmd.Connection = cn
                        If Not IsNothing(tranObj) Then cmd.Transaction = tranObj
                        cmd.ExecuteNonQuery()

                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sends the same request fields as downLoadAttendance, except that it uses the downloaded file
    ''' name instead of an action key and password. Its reply replaces strOnlineResponse, which
    ''' downLoad then inspects.
    ''' </summary>
    Private Function confirmDownload() As Boolean
        Dim dataUpload As New telviLioOnline.UploadData
        Dim intResult As Integer

        dataUpload.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg)
        dataUpload.installationId = CInt(txtInstllationId.Text)
        dataUpload.academicYear = gAcademicYearDesc
        dataUpload.baseAddress = strBaseAddress
        dataUpload.bucketName = strBucketName
        dataUpload.fromDate = Format(dtpFromAttendance.Value, "yyyy-MM-dd")
        dataUpload.toDate = Format(dtpToAttendance.Value, "yyyy-MM-dd")
        dataUpload.fileName = strFileName
        intResult = dataUpload.ConfirmAttendance()
        strOnlineResponse = dataUpload.onlineResponse
        dataUpload = Nothing
        Return IIf(intResult = 0, False, True)
    End Function

    Private Sub frmDownloadAttendance_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Cursor = Cursors.WaitCursor
            Call init()
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            Call errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        Try
            Cursor = Cursors.WaitCursor
            If isDownload() Then
                ' Only when this stored parameter matches is the download run directly. Otherwise
                ' the login dialog opens, and its OK runs the download.
                If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg) = "z†‰‰|z‹" Then
                    frmUserLogin.strFormName = Me.Name
                    Call downLoad()
                Else
                    frmUserLogin.strFormName = Me.Name
                    frmUserLogin.BringToFront()
                    frmUserLogin.ShowDialog()
                End If
            End If
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            Call errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Dispose()
        Close()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Try
            Cursor = Cursors.WaitCursor
            Call refreshForm()
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            Call errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Only the number of calendar rows for the division's course on that date matters, not the
    ''' Holiday value. A Saturday or Sunday with a calendar row counts as a working day, and a
    ''' weekday without one also counts. A weekday with a row, or a weekend day without one, is
    ''' skipped.
    ''' </summary>
    Private Function isWorkingDay(attDate As Date, divisionId As Integer, tranObj As OleDb.OleDbTransaction) As Boolean
        Dim dt As New DataTable
        dt = getDataTable("SELECT StudentCalendarDetails.Holiday FROM Divisions INNER JOIN StudentCalendarDetails ON Divisions.CourseID = StudentCalendarDetails.CourseId Where Divisions.divisionID = " & divisionId & " And StudentCalendarDetails.Calendardate = " & sqlDate(attDate, True), conSchool, tranObj)
        If isSunOrSat(CDate(sqlDate(attDate, True))) = True And dt.Rows.Count > 0 Then
            Return True
        ElseIf isSunOrSat(CDate(sqlDate(attDate, True))) = False And dt.Rows.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function isSunOrSat(attDate As Date) As Boolean
        ' When Sunday is the first day of the week, Weekday returns 1 for Sunday and 7 for
        ' Saturday.
        If Weekday(CDate(sqlDate(attDate, True)), FirstDayOfWeek.Sunday) = 1 Or Weekday(CDate(sqlDate(attDate, True)), FirstDayOfWeek.Sunday) = 7 Then
            Return True
        End If
        Return False
    End Function

End Class
