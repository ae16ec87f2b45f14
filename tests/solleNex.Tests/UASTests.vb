Imports System.Reflection
Imports Newtonsoft.Json.Linq
Imports solleNex.mdlConnection
Imports solleNex.mdlDatabase

''' <summary>
''' UAS > Upload Exams and Download Marks on the sample exams of Lakshmi Iyer (user 2, staff 1) in
''' stubs/sample/School-uas.sql: Term 1 Unit Test 1 of English (1 A, 1 B), Mathematics (1 A) and
''' Class 8 English (8 A) has no marks yet; Unit Test 2 of English has the marks of 1 A. The marks
''' entered online for Unit Test 1 wait in stubs/sample/portal-uas.
''' </summary>
Public Class UASTests
    Private ReadOnly school As String = Path.Combine(PortalState, "TLVSCH-2024-0000-0000-0000-0101")

    Public Sub New()
        StartProgram()
        ' Courses, divisions, staff and students are on the portal (Student > Upload Data), and so
        ' are the UAS masters (UAS > Upload Data).
        For Each table In {"Courses", "Divisions", "Staffs", "Students"}
            saveRecords(table, New Hashtable From {{"IsInsertedTELVILIOOnline", "'Y'"}}, "1=1", conSchool)
        Next
        For Each table In {"USAPartMaster", "USASubjectMaster", "USAToolMaster", "USACourseSubject"}
            saveRecords(table, New Hashtable From {{"IsInsertedeSSOnline", "'Y'"}}, "1=1", conSchool)
        Next
    End Sub

    ''' <summary>Picks a value in a filter as the user does, so that its change fills the filters below it.</summary>
    Private Shared Sub Pick(cbo As ComboBox, value As Long)
        cbo.FindForm().ActiveControl = cbo
        cbo.SelectedValue = value
    End Sub

    Private Shared Sub Press(frm As Form, keys As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {New KeyEventArgs(keys)})
    End Sub

    ''' <summary>Opens Upload Exams and picks Part I, FA, Term 1 and the trial, for all users and courses.</summary>
    Private Function OpenUpload(trial As Long) As Global.solleNex.frmUASUploadExams
        Forms.Menu.mnuUASUploadExams.PerformClick()
        Dim frm = Forms.frmUASUploadExams
        Assert.Equal({"All", "Custom", "Lakshmi Iyer"}, frm.cboUser.Items.Cast(Of DataRowView).Select(Function(r) r("Description")))
        Pick(frm.cboPart, 1)
        Pick(frm.cboAssessment, 1)
        Pick(frm.cboTerm, 1)
        Pick(frm.cboTrial, trial)
        Return frm
    End Function

    ''' <summary>Unit Test 2 of Class 1, picked as the course or in the Custom list, with its marks (Alt+E).</summary>
    Private Function UploadWithMarks(custom As Boolean) As Global.solleNex.frmUASUploadExams
        Forms.Menu.mnuUASUploadExams.PerformClick()
        Dim frm = Forms.frmUASUploadExams
        Pick(frm.cboCourse, If(custom, -9998, 1))
        If custom Then
            Assert.True(frm.pnlCustom.Visible)
            frm.lstCustom.Items.Cast(Of ListViewItem).Single(Function(i) i.SubItems(2).Text = "Class 1").Checked = True
            frm.btnCustomOK.PerformClick()
        End If
        Pick(frm.cboPart, 1)
        Pick(frm.cboAssessment, 1)
        Pick(frm.cboTerm, 1)
        Pick(frm.cboTrial, 2)
        Press(frm, Keys.Alt Or Keys.E)
        frm.chkUploadMark.Checked = True
        Assert.Equal({" MarkEntry upload started..."}, Answering(Sub() frm.btnUpload.PerformClick(), PortalPassword))
        Return frm
    End Function

    Private Function Uploads() As String()
        Return Query("SELECT UploadId, DivisionId, CourseSubjectId, TrialId, UploadStatus, OnlineBatchImportId, DownloadStatus FROM USAUploadMarkEntryeSSOnline ORDER BY UploadId").Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray()
    End Function

    Private Function Batch() As String
        Return Path.Combine(school, "batches", CStr(Query("SELECT OnlineBatchImportId FROM USAUploadMarkEntryeSSOnline").Rows(0)(0)))
    End Function

    ''' <summary>The entries of the last file the portal received under the key.</summary>
    Private Shared Function Uploaded(key As String) As JArray
        Return JArray.Parse(Received(key))
    End Function

    <Fact>
    Public Sub UploadExamsSendsTheExamsWithoutMarksOnce()
        Dim frm = OpenUpload(1)
        Assert.Equal({"Uploaded Successfully"}, Answering(Sub() frm.btnUpload.PerformClick(), PortalPassword))
        Dim sent = Uploaded("MARK_ENTRY_NEW")
        Assert.Equal({"71 71 71 Term 1_Unit Test 1 50", "72 72 71 Term 1_Unit Test 1 50", "73 71 72 Term 1_Unit Test 1 25", "74 74 71 Term 1_Unit Test 1 50"},
                     sent.Select(Function(e) String.Join(" ", e("OfflineUploadId"), e("OfflineDivisionId"), e("OfflineSubjectId"), e("ExamName"), e("TeMax"))))
        Assert.All(sent, Sub(e) Assert.Null(e("StudentMarkEntryDetails")))
        Dim batchId = Path.GetFileName(Batch())
        Assert.Equal({$"1 1 1 1 COMPLETED {batchId} N", $"2 2 1 1 COMPLETED {batchId} N", $"3 1 2 1 COMPLETED {batchId} N", $"4 4 4 1 COMPLETED {batchId} N"}, Uploads())
        Assert.Equal("71,72,73,74", File.ReadAllText(Batch() & ".ids"))
        Assert.Equal({"No data to upload"}, Answering(Sub() frm.btnUpload.PerformClick()))
        frm.btnRefresh.PerformClick()
        Assert.Equal(-99999L, frm.cboPart.SelectedValue)
    End Sub

    <Fact>
    Public Sub UploadWithMarksQueuesTheMarksUntilConfirmed()
        Dim frm = UploadWithMarks(True)
        Dim sent = Uploaded("MARK_ENTRY")
        Dim marks = sent(0)("StudentMarkEntryDetails").Single()
        Assert.Equal("71001 P 42", String.Join(" ", marks("OfflineStudentId"), marks("Attendance"), marks("TeMark")))
        Assert.Equal(72, CInt(sent(1)("OfflineUploadId")))
        Assert.Null(sent(1)("StudentMarkEntryDetails"))
        Dim batchId = Path.GetFileName(Batch())
        Assert.Equal({$"1 1 1 2 QUEUED {batchId} N", $"2 2 1 2 QUEUED {batchId} N"}, Uploads())
        Assert.True(frm.btnConfirm.Enabled)
        Assert.False(frm.btnUpload.Enabled)
        Assert.Equal({"Uploaded Successfully"}, Answering(Sub() frm.btnConfirm.PerformClick()))
        Assert.Equal({$"1 1 1 2 COMPLETED {batchId} N", $"2 2 1 2 COMPLETED {batchId} N"}, Uploads())
        Assert.Equal("CONFIRMED", File.ReadAllText(Batch() & ".state"))
        Assert.True(frm.btnUpload.Enabled)
    End Sub

    ''' <summary>The portal's answer to Confirm while the batch is still processing, expired or failed.</summary>
    <Theory>
    <InlineData("PROCESSING", "Upload Processing", "QUEUED")>
    <InlineData("EXPIRED", "Exam Upload Expired..Please Upload Exam Again..", "FAILED")>
    <InlineData("FAILED Invalid mark for 71001", "Failed: Invalid mark for 71001", "FAILED")>
    Public Sub ConfirmTakesThePortalsAnswer(state As String, message As String, status As String)
        Dim frm = UploadWithMarks(False)
        File.WriteAllText(Batch() & ".state", state)
        Assert.Equal({message}, Answering(Sub() frm.btnConfirm.PerformClick()))
        Assert.All(Uploads(), Sub(u) Assert.Contains($" {status} ", u))
        Assert.Equal(status = "QUEUED", frm.btnConfirm.Enabled)
        If status = "FAILED" Then ' uploaded again, the failed exams go up in a new batch
            Dim failedBatch = Batch()
            Press(frm, Keys.Alt Or Keys.E)
            frm.chkUploadMark.Checked = True
            Assert.Equal({" MarkEntry upload started..."}, Answering(Sub() frm.btnUpload.PerformClick()))
            Assert.NotEqual(failedBatch, Batch())
            Assert.All(Uploads(), Sub(u) Assert.Contains(" QUEUED ", u))
        End If
    End Sub

    ''' <summary>Ctrl+Shift+F2 and Remove, answering Yes to its question.</summary>
    Private Shared Function Remove(frm As Global.solleNex.frmUASUploadExams) As List(Of String)
        Press(frm, Keys.F2 Or Keys.Shift Or Keys.Control)
        Return Answering(Sub() frm.btnCancel.PerformClick())
    End Function

    <Fact>
    Public Sub RemoveDeletesTheUploadsOnlyWhenThePortalHoldsThem()
        Dim frm = OpenUpload(1)
        Answering(Sub() frm.btnUpload.PerformClick(), PortalPassword)
        Dim ids = Batch() & ".ids"
        ' The portal no longer holds them (earlier tests' batches hold the same ids too).
        For Each f In Directory.GetFiles(Path.Combine(school, "batches"), "*.ids")
            File.WriteAllText(f, "")
        Next
        Assert.Equal("Can't delete Uploaded files", Remove(frm).Last())
        Assert.Equal(4, Uploads().Length)
        File.WriteAllText(ids, "71,72,73,74")
        Assert.Equal("Successfully Deleted Uploaded files", Remove(frm).Last())
        Assert.Empty(Uploads())
        Assert.Equal("", File.ReadAllText(ids))
    End Sub

    <Fact>
    Public Sub DownloadSavesTheMarksEnteredOnlineOnce()
        Answering(Sub() OpenUpload(1).btnUpload.PerformClick(), PortalPassword)
        Directory.CreateDirectory(Path.Combine(school, "pending"))
        File.Copy(Path.Combine(RepoRoot, "stubs/sample/portal-uas", Path.GetFileName(school), "pending/marks.json"), Path.Combine(school, "pending/marks.json"), True)
        Forms.Menu.mnuUASDownloadMarks.PerformClick()
        Dim frm = Forms.frmUASDownloadMarks
        Pick(frm.cboPart, 1)
        Pick(frm.cboAssessment, 1)
        Pick(frm.cboTerm, 1)
        Pick(frm.cboTrial, 1)
        Assert.Equal({"Marks saved successfully"}, Answering(Sub() frm.btnDownload.PerformClick()))
        Assert.Equal({"1001 45 90 A P", "1003    A", "1004 31 62 B P", "1005 18 36 D P"},
                     Query("SELECT d.AdmissionNo, d.Mark, d.MarkInPer, g.GradeName, d.Attendance FROM (USATrialMarkEntry e INNER JOIN USATrialMarkEntryDet d ON e.TrialEntryId = d.TrialEntryId) LEFT JOIN USAGradeMaster g ON d.GradeId = g.GradeId WHERE e.CourseSubjectTrialId IN (1, 5) ORDER BY 1").Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray())
        Assert.Equal({"Y", "Y", "N", "Y"}, Uploads().Select(Function(u) u.Split(" "c).Last()))
        Assert.Equal("[]", File.ReadAllText(Path.Combine(school, "pending/marks.json")))
        Assert.Equal({"No data to download"}, Answering(Sub() frm.btnDownload.PerformClick()))
    End Sub
End Class
