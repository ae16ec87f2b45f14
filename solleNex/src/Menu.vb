''' <summary>
''' Main MDI window of the application. On Load it reads a comma-separated command line and opens
''' the register and per-academic-year school Access databases through the shared conReg and
''' conSchool connections. It then fills the global login, school and year values that the title
''' bar, status strip and child forms read. The init steps run in a fixed order because later ones
''' read globals set by earlier ones, and any exception skips the rest and shows only its message.
''' In STATE tabulation mode it uploads report cards and ends the process; otherwise each menu item
''' opens one default-instance form as an MDI child, and closing the window resets the login globals
''' and writes a parameter back to the register database.
''' </summary>
Public Class Menu
    Dim m_ChildFormNumber As Integer

    Private Sub init()
        Try
            ' gDataPath is joined directly to file names such as Register.mdb, so it has to end
            ' with a path separator for Data Source to be correct.
            gDataPath = getPath()
            Dim mConString As String
            mConString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gDataPath & "Register.mdb;Persist Security Info=False;Jet OLEDB:Database Password=" & Decrypt("§ši")

            ' An open OleDbConnection throws if its ConnectionString is changed, so a connection
            ' left open by an earlier call is closed before the new string is set.
            If conReg IsNot Nothing Then
                If conReg.State = ConnectionState.Open Then
                    conReg.Close()
                End If
            End If

            conReg.ConnectionString = mConString
            conReg.Open()

            ' Command is the process's argument string split on commas. For example, "5,01 Apr
            ' 2013,3,STATE" gives year 5, date "01 Apr 2013", user 3 and type STATE. With fewer
            ' than four fields the index lookup throws, and the Catch below shows the message and
            ' skips every later step.
            gAcademicYearID = getacademicYearID(Command)
            gTranDate = getTranDate(Command)
            gLoginUserId = getUserId(Command)
            gTabulationType = getTabulationType(Command)

            ' The connection-string variable is reused here to hold SQL text. If no user row
            ' matches, gLoginUserName and gLoginUserPowerId keep whatever values they had before.
            mConString = "SELECT * FROM Users WHERE UserID=" & strCSV(gLoginUserId)
            Dim tblDummy As New DataTable
            tblDummy = getDataTable(mConString, conReg)
            If tblDummy.Rows.Count > 0 Then
                gLoginUserName = tblDummy.Rows(0)("Name")
                gLoginUserPowerId = tblDummy.Rows(0)("UserPowerID")
            End If

            ' schoolDet runs after the user lookup because the window title includes
            ' gLoginUserName. ConnectFinancialYear runs before initStatusStrip because the strip
            ' shows gAcademicYearDesc.
            schoolDet()
            ConnectFinancialYear()
            Call designMenu()
            initStatusStrip()

            ' These parameters are read before the STATE check, so they are already set when the
            ' upload runs.
            gInstallationId = getParams("INSTALLATION-ID", conReg)
            geSSSchoolId = maskDigits(getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg))

            ' In STATE mode the report cards are uploaded and the application quits (End: under
            ' Mono, Application.Exit inside Load disposes the main form before it is shown, and the
            ' run loop then throws). DoEvents first lets pending window messages, such as painting, run.
            If gTabulationType = "STATE" Then
                Application.DoEvents()
                frmStateTabReportCard.uploadReportCard()
                End
            End If

        Catch ex As Exception
            uMsgE(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The first field is implicitly converted to Long, so non-numeric text throws
    ''' InvalidCastException, which init's Catch reports.
    ''' </summary>
    Private Function getacademicYearID(str As String) As Long
        Dim ar() As String
        ar = Split(str, ",")
        getacademicYearID = ar(0)
    End Function
    Private Function getTranDate(str As String) As String
        Dim ar() As String
        ar = Split(str, ",")
        ' Format with no pattern only returns the text form. The date stays a string until
        ' initStatusStrip parses it with CDate.
        getTranDate = Format(ar(1)) ' 01 Apr 2013
    End Function
    Private Function getUserId(str As String) As String
        Dim ar() As String
        ar = Split(str, ",")
        ' The round trip through CLng normalises the text: "007" becomes 7 and is returned as "7".
        ' A non-numeric value throws.
        getUserId = CLng(ar(2))
    End Function
    Private Function getTabulationType(str As String) As String
        Dim ar() As String
        ar = Split(str, ",")
        ' The fourth field is kept exactly as given, and the STATE check in init compares it
        ' case-sensitively.
        getTabulationType = ar(3)
    End Function

    Public Sub schoolDet()
        Dim strQuery As String = "SELECT * FROM School"
        Dim tblDummy As New DataTable
        tblDummy = getDataTable(strQuery, conReg)
        If tblDummy.Rows.Count > 0 Then
            gSchoolFirstName = Decrypt(tblDummy.Rows(0)("FirstName"))
            gSchoolSecondName = Decrypt(tblDummy.Rows(0)("SecondName"))
            gSchoolPlace = Decrypt(tblDummy.Rows(0)("Place"))
        End If
        ' With names A and B, place C and user Ravi, the title reads "solleNex [ A, B, C ] -
        ' Ravi". If School has no rows, the previous global values are used.
        Me.Text = "solleNex [ " & gSchoolFirstName & ", " & gSchoolSecondName & ", " & gSchoolPlace & " ]" & " - " & gLoginUserName
    End Sub

    Private Sub ConnectFinancialYear()
        Dim mConString As String
        Dim mtblName As String
        mConString = "SELECT Description FROM AcademicYear WHERE AcademicYearID = " & gAcademicYearID
        Dim mDataTable As New DataTable
        mDataTable = getDataTable(mConString, conReg)
        If mDataTable.Rows.Count > 0 Then
            gAcademicYearDesc = mDataTable.Rows(0)("Description")
            ' The school database file name is built from the year description, so each academic
            ' year opens its own .mdb in gDataPath.
            mtblName = "School" & getConShort(gAcademicYearDesc) & ".mdb"
            mConString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gDataPath & mtblName & ";Persist Security Info=False;Jet OLEDB:Database Password=" & Decrypt("§šj")
            If conSchool IsNot Nothing Then
                If conSchool.State = ConnectionState.Open Then
                    conSchool.Close()
                End If
            End If
            conSchool.ConnectionString = mConString
            conSchool.Open()
        Else
            ' When the year id has no AcademicYear row, End stops the whole process at once.
            ' init's Catch never runs, and conSchool is left unopened.
            MsgBox("Database is Not Properly Configured !" & vbNewLine & "Contact Program Vendor !!!", MsgBoxStyle.Critical, "Alert")
            End
        End If
    End Sub

    ''' <summary>
    ''' Each handler works on the VB default instance, which is recreated if the user has closed it.
    ''' Setting MdiParent before Show makes the form open inside this window, and BringToFront
    ''' raises it above the other children.
    ''' </summary>
    Private Sub mnuSchoolUploadData_Click(sender As Object, e As EventArgs) Handles mnuSchoolUploadData.Click
        frmSchoolUploadData.MdiParent = Me
        frmSchoolUploadData.Show()
        frmSchoolUploadData.BringToFront()
    End Sub
    Private Sub mnuSchoolUploadPhoto_Click(sender As Object, e As EventArgs) Handles mnuSchoolUploadPhoto.Click
        frmSchoolUploadPhoto.MdiParent = Me
        frmSchoolUploadPhoto.Show()
        frmSchoolUploadPhoto.BringToFront()
    End Sub

    Private Sub Menu_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            showTitleIcon(Me)
            ' init catches its own errors, so this Catch mainly covers showTitleIcon.
            init()
        Catch ex As Exception
            uMsgE(ex.Message)
        End Try

    End Sub
    Private Sub initStatusStrip()
        ' CDate parses the command-line date text with the current culture's rules. Text it cannot
        ' parse throws, and init's Catch reports it.
        stripLoginDate.Text = CDate(gTranDate).Date
        stripApplicationVersion.Text = ""
        stripAboutUs.Text = "Sample Software [P] Ltd. Sampletown. Phone: 000 0000000 (30 lines), 0000000 (8 lines) "
        stripAcademicYr.Text = gAcademicYearDesc

        Dim v As Version = My.Application.Info.Version
        stripApplicationVersion.Text = "Version:" & " " & v.Major & "." & v.Minor & "." & v.Build & "." & v.Revision
        v = Nothing

    End Sub


    Private Sub mnuFeesUploadData_Click(sender As Object, e As EventArgs) Handles mnuFeesUploadData.Click
        frmFeesUploadData.MdiParent = Me
        frmFeesUploadData.BringToFront()
        frmFeesUploadData.Show()
    End Sub

    Private Sub mnuSchoolUploadAttendance_Click(sender As Object, e As EventArgs) Handles mnuSchoolUploadAttendance.Click
        frmUploadAttendance.MdiParent = Me
        frmUploadAttendance.BringToFront()
        frmUploadAttendance.Show()
    End Sub

    Private Sub mnuUASUploadData_Click(sender As Object, e As EventArgs) Handles mnuUASUploadData.Click
        frmUASUploadData.MdiParent = Me
        frmUASUploadData.Show()
        frmUASUploadData.BringToFront()
    End Sub

    Private Sub mnuUASUploadExams_Click(sender As Object, e As EventArgs) Handles mnuUASUploadExams.Click
        frmUASUploadExams.MdiParent = Me
        frmUASUploadExams.Show()
        frmUASUploadExams.BringToFront()
    End Sub

    Private Sub mnuSchoolDownloadAttendance_Click(sender As Object, e As EventArgs) Handles mnuSchoolDownloadAttendance.Click
        frmDownloadAttendance.MdiParent = Me
        frmDownloadAttendance.Show()
        frmDownloadAttendance.BringToFront()
    End Sub

    Private Sub mnuDownloadFees_Click(sender As Object, e As EventArgs) Handles mnuDownloadFees.Click
        frmDownloadFees.MdiParent = Me
        frmDownloadFees.Show()
        frmDownloadFees.BringToFront()
    End Sub

    Private Sub mnuUploadStateDtata_Click(sender As Object, e As EventArgs) Handles mnuUploadStateDtata.Click
        frmStateTabUpload.MdiParent = Me
        frmStateTabUpload.Show()
        frmStateTabUpload.BringToFront()
    End Sub

    Private Sub mnuUploadStateExams_Click(sender As Object, e As EventArgs) Handles mnuUploadStateExams.Click
        FrmStateUploadExams.MdiParent = Me
        FrmStateUploadExams.Show()
        FrmStateUploadExams.BringToFront()
    End Sub

    Private Sub DownloadExamToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DownloadExamToolStripMenuItem.Click
        frmStateDownloadMarks.MdiParent = Me
        frmStateDownloadMarks.Show()
        frmStateDownloadMarks.BringToFront()
    End Sub

    Private Sub mnuPatch_Click(sender As Object, e As EventArgs) Handles mnuPatch.Click
        frmPatch.MdiParent = Me
        frmPatch.Show()
        frmPatch.BringToFront()
    End Sub

    Private Sub mnuUASDownloadMarks_Click(sender As Object, e As EventArgs) Handles mnuUASDownloadMarks.Click
        frmUASDownloadMarks.MdiParent = Me
        frmUASDownloadMarks.Show()
        frmUASDownloadMarks.BringToFront()
    End Sub

    ''' <summary>
    ''' Clears the in-memory login state and writes TELVILIO_ONLINE_ISAUTHENTICATEDUSER back to
    ''' Register.mdb. This needs conReg to still be open when the form closes.
    ''' </summary>
    Private Sub Menu_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Clearing these shared globals keeps a later login flow from seeing the previous
        ' session's form name and action.
        isAuthenticatedUser = ""
        frmUserLogin.strFormName = ""
        strAction = ""
        setParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", Encrypt("Ž‰†…~"), conReg)
    End Sub

    Private Sub mnuUploadFeesSummary_Click(sender As Object, e As EventArgs) Handles mnuUploadFeesSummary.Click
        frmUploadFeesSummary.MdiParent = Me
        frmUploadFeesSummary.Show()
        frmUploadFeesSummary.BringToFront()
    End Sub


    Private Sub mnuDownloadStudentData_Click(sender As Object, e As EventArgs) Handles mnuDownloadStudentData.Click
        frmDownloadStudentDetails.MdiParent = Me
        frmDownloadStudentDetails.Show()
        frmDownloadStudentDetails.BringToFront()
    End Sub
End Class
