Imports Newtonsoft.Json.Linq
Imports solleNex.mdlConnection
Imports solleNex.mdlDatabase

''' <summary>
''' State Tabulation: Upload Exams, Download Marks and the STATE start, on the sample State rows
''' (stubs/sample/School-state.sql; marks waiting online in stubs/sample/portal-state). Expected grades
''' are worked by hand from the sample GradeMaster. The STATE start runs the built program as its
''' own process and answers its windows with xdotool.
''' </summary>
Public Class StateTests
    Private ReadOnly school As String = Path.Combine(PortalState, "TLVSCH-2024-0000-0000-0000-0101")
    Private ReadOnly folder As String

    Public Sub New()
        ' The working folder is kept so that StateStart and PutReportCard can place the second
        ' process and the report card file inside it.
        folder = StartProgram()
        ' Courses, divisions, students, staff and the State masters are on the portal, as Student >
        ' Upload Data and State Tabulation > Upload Data leave them.
        For Each t In {"Courses", "Divisions", "Students", "Staffs"}
            ' The condition 1 = 1 matches every row. Every course, division, student and staff row
            ' is flagged as already on the portal, so the upload checks in the forms pass.
            saveRecords(t, New Hashtable From {{"IsInsertedTELVILIOOnline", "'Y'"}}, "1 = 1", conSchool)
        Next
        For Each t In {"Part", "Subjects", "TabCourseSubject"}
            ' The State masters are flagged through a different column than the school masters.
            saveRecords(t, New Hashtable From {{"IsInsertedeSSOnline", "'Y'"}}, "1 = 1", conSchool)
        Next
        ' The portal state directory outlives each working folder. Leftover uploads from an
        ' earlier test are removed so that Received finds exactly one file.
        For Each folderName As String In {"uploads", "pending", "confirmed", "batches"}
            If Directory.Exists(Path.Combine(school, folderName)) Then Directory.Delete(Path.Combine(school, folderName), True)
        Next
    End Sub

    ''' <summary>Opens Upload Exams and picks a part and an evaluation as the user does.</summary>
    Private Function OpenUploadExams(part As Long, term As Long) As Global.solleNex.FrmStateUploadExams
        Forms.Menu.mnuUploadStateExams.PerformClick()
        Dim f = Forms.FrmStateUploadExams
        ' The form's handlers act only on the control that is active. Making the combo active
        ' first lets the selection run as if the user had made it.
        f.ActiveControl = f.cboPart
        f.cboPart.SelectedValue = part
        f.cboTerm.SelectedValue = term
        Return f
    End Function

    ''' <summary>The one file the portal received under a key, as JSON.</summary>
    Private Function Received(key As String) As JArray
        ' Within this class, this Received takes precedence over the module's Received. Single
        ' throws unless the portal holds exactly one file under the key.
        Return JArray.Parse(File.ReadAllText(Directory.GetFiles(Path.Combine(school, "uploads", key)).Single()))
    End Function

    ''' <summary>The upload rows: id, course subject, entry method, JSON made, upload and download status.</summary>
    Private Function Uploads() As String
        ' Each row becomes one text with its values joined by spaces, and the rows are joined by
        ' ";" in UploadId order, for example "1 2 S Y COMPLETED N". With no rows the result is an
        ' empty string.
        Return String.Join(";", Query("SELECT UploadId, TabCourseSubjectId, EntryMethod, IsJsonGenerated, UploadStatus, DownloadStatus FROM TabUploadMarkEntryeSSOnline ORDER BY 1").Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
    End Function

    ''' <summary>A key press reaching the form (KeyPreview), as the user gives it.</summary>
    Private Sub PressKeys(f As Form, keys As Keys)
        ' OnKeyDown is protected, so it is called through reflection. This makes the form's
        ' KeyPreview handling run as if the keys had been typed.
        f.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {New KeyEventArgs(keys)})
    End Sub

    <Fact>
    Public Sub UploadExamsSendsTheCustomUsersExamsWithoutMarks()
        Forms.Menu.mnuUploadStateExams.PerformClick()
        Dim f = Forms.FrmStateUploadExams
        f.ActiveControl = f.cboUser
        ' Choosing the -9998 row opens the panel for picking users by hand.
        f.cboUser.SelectedValue = -9998L
        Assert.True(f.pnlCustom.Visible)
        ' Sub-items 1 and 2 of each list item hold the staff id and the name. Only one staff
        ' member is offered.
        Assert.Equal({"2 Lakshmi Iyer"}, f.lstCustom.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text & " " & i.SubItems(2).Text))
        f.lstCustom.Items(0).Checked = True
        f.btnCustomOK.PerformClick()
        ' After OK, the ticked staff ids are kept in the combo's Tag. Here one staff member gives
        ' "2".
        Assert.Equal("2", CStr(f.cboUser.Tag))
        f.ActiveControl = f.cboPart
        f.cboPart.SelectedValue = 1L
        f.cboTerm.SelectedValue = 1L
        ' The custom choice narrows both the user and the course combos to All, Custom and what
        ' was picked. The part and term combos keep their Select row.
        Assert.Equal("All,Custom,Lakshmi Iyer|All,Custom,Class 8|Select,Part I,Part II|Select,First Term,Second Term", String.Join("|", {f.cboUser, f.cboCourse, f.cboPart, f.cboTerm}.Select(
                     Function(c) String.Join(",", c.Items.Cast(Of DataRowView).Select(Function(r) r("Description"))))))
        ' The password answers the portal login. The leading space in the expected message is part
        ' of the text the form shows.
        Assert.Equal({" Uploaded Successfully"}, Answering(Sub() f.btnUpload.PerformClick(), PortalPassword))
        ' English (subject 1) is already entered here, so only Mathematics goes up, as an exam.
        Dim sent = Received("MARK_ENTRY_NEW").Single()
        ' The fields are read from the JSON in the order of the key list and joined with spaces.
        Assert.Equal("71 STATE 74 71 72 71 First Term Mark 80 TE", String.Join(" ", {"OfflineUploadId", "TabulationTypeCode", "OfflineDivisionId", "OfflinePartId", "OfflineSubjectId", "OfflineStaffId", "ExamName", "EntryMethod", "TeMax", "TeCaption"}.Select(Function(k) sent(k))))
        ' The mark upload option is not ticked, so the exam goes up with no student details.
        Assert.Null(sent("StudentMarkEntryDetails"))
        ' One upload row results: its JSON has been made, the upload is COMPLETED and nothing has
        ' been downloaded yet.
        Assert.Equal("1 2 S Y COMPLETED N", Uploads())
    End Sub

    <Fact>
    Public Sub UploadWithMarksQueuesThemAndConfirmCompletes()
        Dim f = OpenUploadExams(1, 1)
        ' The form listens for this key combination, and the mark upload check box is ticked after
        ' it.
        PressKeys(f, Keys.Alt Or Keys.E)
        f.chkUploadMark.Checked = True
        ' When marks are included, the upload is only started and queued; it does not complete
        ' yet.
        Assert.Equal({" MarkEntry upload started..."}, Answering(Sub() f.btnUpload.PerformClick(), PortalPassword))
        ' Each entry becomes "subject:details". The If supplies an empty array when an entry has
        ' no details, so such an entry reads as "72:".
        Dim sent = Received("MARK_ENTRY").Select(Function(e) CStr(e("OfflineSubjectId")) & ":" & String.Join(" ", If(e("StudentMarkEntryDetails"), New JArray()).SelectMany(
                     Function(d) {"OfflineStudentId", "Attendance", "TeMark", "CeMark", "TeGrade", "CeGrade"}.Select(Function(k) CStr(d(k))))))
        ' Sorting makes the assertion independent of the order in which the files were received.
        Assert.Equal({"71:71004 P 62 15 B+ B+ 71005 P 71 18 A A+", "72:"}, sent.OrderBy(Function(x) x))
        Assert.Equal("1 1 S Y QUEUED N;2 2 S Y QUEUED N", Uploads())
        ' While the uploads are queued, Confirm is the only way forward: Upload and Refresh stay
        ' disabled.
        Assert.True(f.btnConfirm.Enabled AndAlso Not f.btnUpload.Enabled AndAlso Not f.btnRefresh.Enabled)
        ' Confirm moves both queued rows to COMPLETED.
        Assert.Equal({"Uploaded Successfully"}, Answering(Sub() f.btnConfirm.PerformClick()))
        Assert.Equal("1 1 S Y COMPLETED N;2 2 S Y COMPLETED N", Uploads())
        ' Refresh returns the buttons to their normal state for a new upload.
        f.btnRefresh.PerformClick()
        Assert.True(f.btnUpload.Enabled AndAlso Not f.btnConfirm.Enabled)
    End Sub

    <Fact>
    Public Sub RemoveDeletesTheUploadedExamsOnlineAndHere()
        Dim f = OpenUploadExams(1, 1)
        ' An upload is made first, so there is something for the remove step to delete.
        Answering(Sub() f.btnUpload.PerformClick(), PortalPassword)
        ' This key combination is what enables the remove (Cancel) button.
        PressKeys(f, Keys.Control Or Keys.Shift Or Keys.F2)
        Assert.True(f.btnCancel.Enabled)
        ' The default answer, Yes, accepts the warning, and then the success message follows.
        Assert.Equal({"Uploaded details of specified Criteria will be deleted!" & vbCrLf & "Do you want to continue ?", "Successfully Deleted Uploaded files"},
                     Answering(Sub() f.btnCancel.PerformClick()))
        Assert.Equal("", Uploads())
        ' The removal empties the portal's batch id list, as well as the local upload rows.
        Assert.Equal("", File.ReadAllText(Path.Combine(school, "batches", "1.ids")))
    End Sub

    <Fact>
    Public Sub UploadStopsWhileAStudentOfTheDivisionIsNotSent()
        ' Storing an empty string writes NULL, so this one student of the division counts as not
        ' sent.
        saveRecords("Students", New Hashtable From {{"IsInsertedTELVILIOOnline", ""}}, "AdmissionNo = 1005", conSchool)
        Dim f = OpenUploadExams(1, 1)
        Assert.Equal({"Some Students Of Selected Course are Not Uploaded.. " & vbCrLf & " Upload Students"}, Answering(Sub() f.btnUpload.PerformClick(), PortalPassword))
        ' The check fails before anything reaches the portal, so no uploads folder is created.
        Assert.False(Directory.Exists(Path.Combine(school, "uploads")))
        Assert.Equal("", Uploads())
    End Sub

    <Fact>
    Public Sub DownloadMarksWritesTheMarksWithGradesAndConfirms()
        ' The download needs a matching upload row, so an upload is made first.
        Answering(Sub() OpenUploadExams(1, 1).btnUpload.PerformClick(), PortalPassword)
        Directory.CreateDirectory(Path.Combine(school, "pending"))
        File.Copy(Path.Combine(RepoRoot, "stubs/sample/portal-state", Path.GetFileName(school), "pending/marks.json"), Path.Combine(school, "pending/marks.json"))
        Forms.Menu.DownloadExamToolStripMenuItem.PerformClick()
        Dim f = Forms.frmStateDownloadMarks
        f.ActiveControl = f.cboPart
        f.cboPart.SelectedValue = 1L
        f.cboTerm.SelectedValue = 1L
        Assert.Equal({"Marks saved successfully"}, Answering(Sub() f.btnDownload.PerformClick()))
        ' Mathematics: CE 17/20 = 85 % A, TE 56/80 = 70 % B+, 73/100 B+; CE 19 A+, TE 75 (94 %) A+, 94 A+.
        Assert.Equal({"2 1004 P 17 A 56 B+ B+", "2 1005 P 19 A+ 75 A+ A+"}, Query("SELECT m.SubjectId, d.AdmissionNo, d.Attendance, d.CEScore, d.CEGrade, d.TEScore, d.TEGrade, d.Grade FROM TabMaster m INNER JOIN TabDetails d ON m.TabMasterId = d.TabMasterId WHERE m.SubjectId = 2 AND m.EvaluationId = 1 AND m.DivisionId = 4 ORDER BY 2").Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
        ' The download also marks the upload row as downloaded.
        Assert.Equal("1 2 S Y COMPLETED Y", Uploads())
        ' After confirming, the portal's pending list is emptied.
        Assert.Equal("[]", File.ReadAllText(Path.Combine(school, "pending/marks.json")))
    End Sub

    <Fact>
    Public Sub DownloadMarksThatFailsMidwayLeavesNothingAndCanRunAgain()
        Answering(Sub() OpenUploadExams(1, 1).btnUpload.PerformClick(), PortalPassword)
        Dim pending = Path.Combine(school, "pending/marks.json")
        Dim marks = File.ReadAllText(Path.Combine(RepoRoot, "stubs/sample/portal-state", Path.GetFileName(school), "pending/marks.json"))
        Directory.CreateDirectory(Path.Combine(school, "pending"))
        ' One mark is altered so that the save fails partway through the download.
        File.WriteAllText(pending, marks.Replace("""TeMark"":""56""", """TeMark"":""AB"""))
        Forms.Menu.DownloadExamToolStripMenuItem.PerformClick()
        Dim f = Forms.frmStateDownloadMarks
        f.ActiveControl = f.cboPart
        f.cboPart.SelectedValue = 1L
        f.cboTerm.SelectedValue = 1L
        Assert.DoesNotContain("Marks saved successfully", Answering(Sub() f.btnDownload.PerformClick()))
        ' The unaltered score of the other student is absent as well, so nothing from the failed
        ' run was kept.
        Assert.Equal(0, Query("SELECT * FROM TabDetails WHERE TEScore = 75").Rows.Count)
        ' The original file is restored and the download is run again on the same form. Success
        ' shows that the failed run left no state in the way.
        File.WriteAllText(pending, marks)
        Assert.Equal({"Marks saved successfully"}, Answering(Sub() f.btnDownload.PerformClick()))
    End Sub

    ''' <summary>
    ''' Starts the built program from the working folder as the school ERP does in STATE mode, its
    ''' internet probe pointed at the portal stand-in; types the password into its login when one is
    ''' given, answers its closing message, and sees it exit.
    ''' </summary>
    Private Sub StateStart(password As String)
        Dim bin = Path.Combine(folder, "bin")
        Directory.CreateDirectory(bin)
        ' The built assemblies and every solleNex.exe file, including its config, are copied into
        ' a bin folder of its own. This gives the second process a config that can be edited
        ' without touching the test's copy.
        For Each f In New DirectoryInfo(Path.GetDirectoryName(GetType(Global.solleNex.Menu).Assembly.Location)).GetFiles().Where(Function(x) x.Name.EndsWith(".dll") OrElse x.Name.StartsWith("solleNex.exe"))
            f.CopyTo(Path.Combine(bin, f.Name))
        Next
        Dim config = Path.Combine(bin, "solleNex.exe.config")
        File.WriteAllText(config, Text.RegularExpressions.Regex.Replace(File.ReadAllText(config), "(""InternetCheckAddress""[^>]*>\s*<value>)[^<]*", "${1}" & PortalUrl))
        ' The working directory is this test's folder, so the child uses this test's data. The
        ' final argument selects STATE mode.
        Dim program = Process.Start(New ProcessStartInfo("mono", bin & "/solleNex.exe 1,01 Apr 2024,1,STATE") With {.UseShellExecute = False, .WorkingDirectory = folder})
        Try
            If password IsNot Nothing Then
                ' --sync waits until the login window appears. The half-second pause lets it take
                ' focus before the password is typed key by key and Return is pressed.
                Xdo("search --sync --onlyvisible --name ^telviLio.Online.Login$ windowfocus", "sleep 0.5 type --delay 50 " & password, "key Return")
            End If
            ' The closing message window is found by its title and answered with Return.
            Xdo("search --sync --onlyvisible --name ^solleNex$ windowfocus", "sleep 0.5 key Return")
            Assert.True(program.WaitForExit(30000), "the STATE start did not exit")
        Finally
            ' Killing a child that has not exited keeps a stuck start from outliving the test.
            If Not program.HasExited Then program.Kill()
            Forms.Menu.Activate() ' the keyboard focus back to this process's program
        End Try
    End Sub

    ''' <summary>xdotool commands, one after another: keys go to the window focused (XTEST).</summary>
    Private Sub Xdo(ParamArray commands() As String)
        For Each args In commands
            Dim xdotool = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False})
            ' --sync can wait forever for a window, so each command is limited to 30 seconds.
            If Not xdotool.WaitForExit(30000) Then xdotool.Kill()
        Next
    End Sub

    ''' <summary>Puts the pending report card file in UPLOADS\7\UAS\JSON_REPORTCARDS of the working folder.</summary>
    Private Function PutReportCard() As String
        ' On Unix a path starting with "C:/" is not rooted, so Path.Combine puts it inside the
        ' working folder.
        Dim cards = Path.Combine(folder, "C:/LORRATRA/TOWEB/ESSONLINE/UPLOADS/7/UAS/JSON_REPORTCARDS")
        Directory.CreateDirectory(cards)
        ' The text is returned so the test can compare it exactly with what the portal received.
        Dim text = "[{""OfflineStudentId"":71004,""ExamName"":""First Term"",""Grade"":""B+""}]"
        File.WriteAllText(Path.Combine(cards, "7_reportcard_2.json"), text)
        Return text
    End Function

    Private Sub AssertReportCardSent(text As String)
        Assert.Equal(text, File.ReadAllText(Path.Combine(school, "uploads/UAS_REPORT_CARDS/7_reportcard_2.json")))
        ' Both report card rows are marked as uploaded.
        Assert.Equal({"1 Y", "2 Y"}, Query("SELECT UploadId, UploadStatus FROM TabUploadReportCardeSSOnline ORDER BY 1").Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1)))
    End Sub

    <Fact>
    Public Sub StateStartAsksThePasswordUploadsTheReportCardAndExits()
        Dim text = PutReportCard()
        StateStart(PortalPassword)
        AssertReportCardSent(text)
        ' After the login, the start stores its authenticated flag. The flag is checked against
        ' the same fixed value that the next test presets.
        Assert.Equal("z†‰‰|z‹", getParams("STATE_TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg))
    End Sub

    <Fact>
    Public Sub StateStartWithTheStoredFlagUploadsWithoutLogin()
        ' The flag and the encrypted password are preset, so the start skips the login.
        ' StateStart(Nothing) therefore types nothing.
        setParams("STATE_TELVILIO_ONLINE_ISAUTHENTICATEDUSER", "z†‰‰|z‹", conReg)
        setParams("STATE_TELVILIO_ONLINE_AUTH_PWD", Global.solleNex.mdlPassword.Encrypt(PortalPassword), conReg)
        Dim text = PutReportCard()
        StateStart(Nothing)
        AssertReportCardSent(text)
    End Sub
End Class
