Imports Newtonsoft.Json.Linq
Imports solleNex.mdlConnection
Imports solleNex.mdlDatabase

''' <summary>
''' Upload Fees, Download Fees and Upload Fees Summary on the sample fees (stubs/sample/School-fees.sql
''' and Register-fees.sql), with amounts worked out by hand from them. The schedules and summaries are
''' of students already on the portal.
''' </summary>
Public Class FeesTests
    Implements IDisposable
    ''' <summary>
    ''' Folder the stub portal keeps for the sample school; the pending payments, the uploads under
    ''' each key and the confirmed files are all read and written beneath it.
    ''' </summary>
    Private ReadOnly School As String = Path.Combine(PortalState, "TLVSCH-2024-0000-0000-0000-0101")

    ''' <summary>
    ''' Clean runs before StartProgram so that files left by an earlier test are gone before the
    ''' program starts. The students are then flagged as already uploaded, and the flag value is
    ''' passed as a quoted SQL literal.
    ''' </summary>
    Public Sub New()
        Clean()
        StartProgram()
        saveRecords("Students", New Hashtable From {{"IsInsertedTELVILIOOnline", "'Y'"}}, "AdmissionNo > 0", conSchool)
    End Sub

    ''' <summary>
    ''' Cleaning again on disposal means no pending payment, marker file or upload from this test
    ''' reaches the next one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
    End Sub

    Private Sub Clean()
        ' File.Delete does not fail when the file is absent, so this loop also works on a folder
        ' that a test never filled; "nofeesmodule" is the marker file that the last test writes.
        For Each f In {"pending/generalfees.json", "pending/busfees.json", "nofeesmodule"}
            File.Delete(Path.Combine(School, f))
        Next
        ' Each key's folder is removed whole because Received takes the newest file in it and one
        ' test asserts that FEES_SCHEDULE does not exist.
        For Each key In {"FEES_MASTER_INSERT", "FEES_MASTER_UPDATE", "FEES_SCHEDULE", "BUS_SCHEDULE", "UploadFeesSummaryAutosync"}
            If Directory.Exists(Path.Combine(School, "uploads", key)) Then Directory.Delete(Path.Combine(School, "uploads", key), True)
        Next
    End Sub

    ''' <summary>The file the portal received under a key (the newest).</summary>
    Private Function Received(key As String, Optional name As String = "*") As JArray
        ' With the default "*" every file counts; a file name is passed where one upload writes
        ' several files under the same key. Last throws if nothing matches, and GetFiles throws if
        ' the folder is missing, so an upload that never happened fails the test here.
        Dim files = New DirectoryInfo(Path.Combine(School, "uploads", key)).GetFiles(name)
        Return JArray.Parse(File.ReadAllText(files.OrderBy(Function(f) f.LastWriteTimeUtc).Last().FullName))
    End Function

    Private Function Rows(sql As String) As String()
        ' Each row's values are joined with single spaces and a DBNull prints as empty text, so
        ' Flags gives "1001 Y  Y " for admission 1001 with the summary and bus summary flags set
        ' and both detailed flags empty.
        Return Query(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray()
    End Function

    ''' <summary>Puts the sample online payments (stubs/sample/portal) on the portal: FC101, FC102 general, FC201 bus.</summary>
    Private Sub Waiting(kind As String)
        ' The pending folder is created first because Clean may have left it absent, and the copy
        ' overwrites so the same kind can be put back within a test.
        Directory.CreateDirectory(Path.Combine(School, "pending"))
        File.Copy(Path.Combine(RepoRoot, "stubs/sample/portal", Path.GetFileName(School), "pending", kind & ".json"), Path.Combine(School, "pending", kind & ".json"), True)
    End Sub

    ''' <summary>Upload Fees with a schedule option: every listed student ticked, fines on (the form keeps that box hidden).</summary>
    Private Function UploadSchedule(bus As Boolean) As List(Of String)
        ' The schedule option is clicked before View because the option decides which schedule the
        ' grid lists.
        Forms.Menu.mnuFeesUploadData.PerformClick()
        Dim f = Forms.frmFeesUploadData
        If bus Then f.rbtBusSchedule.PerformClick() Else f.rbtFeesSchedule.PerformClick()
        ' Answering runs the clicks, supplies PortalPassword when the password is asked for, and
        ' returns the texts shown, which the tests compare with the expected messages.
        Return Answering(Sub()
                             f.btnView.PerformClick()
                             For Each r As DataGridViewRow In f.dgvUploadData.Rows
                                 ' Column 2 is the tick column; a student left unticked is not
                                 ' sent.
                                 r.Cells(2).Value = True
                             Next
                             ' Checked can be set on a hidden box, which is how the fine is
                             ' switched on here.
                             f.chkFine.Checked = True
                             f.btnUpload.PerformClick()
                         End Sub, PortalPassword)
    End Function

    ''' <summary>Each student's installments as "id due+fine=net [vendor amount, ...]".</summary>
    Private Function Dues(sent As JArray) As String()
        ' Each installment becomes "id due+fine=net [vendors]". For example, student 71004's
        ' installment 71 is 8000 tuition plus 500 sports, so 8500 due, and with a 75 fine the net
        ' is 8575.
        Return sent.Select(Function(s) CStr(s("OfflineStudentId")) & ": " & String.Join("; ", s("Installments").Select(Function(i) CStr(i("OfflineInstallmentId")) & " " &
            CDbl(i("InstallmentDue")) & "+" & CDbl(i("Fine")) & "=" & CDbl(i("NetDue")) & " [" &
            String.Join(", ", i("Vendors").Select(Function(v) CStr(v("VendorCode")) & " " & CDbl(v("VendorAmount")))) & "]"))).ToArray()
    End Function

    ''' <summary>Upload Fees Summary: the option clicked (none: the one the form opens with), View, Upload.</summary>
    Private Function UploadSummary(Optional option_ As RadioButton = Nothing) As List(Of String)
        ' Focus comes before the click, as with a user's click; with no option passed, the form
        ' keeps the one it opened with.
        If option_ IsNot Nothing Then
            option_.Focus()
            option_.PerformClick()
        End If
        Return Answering(Sub()
                             Forms.frmUploadFeesSummary.btnView.PerformClick()
                             Forms.frmUploadFeesSummary.btnUpload.PerformClick()
                         End Sub, PortalPassword)
    End Function

    Private Function Flags() As String()
        ' The flag columns come in the order general, detailed general, bus, detailed bus, so an
        ' unset flag shows as an extra space in Rows' output.
        Return Rows("SELECT AdmissionNo, IsFeesSummaryInsertedTELVILIOOnline, IsDetailedFeesSummaryInsertedTELVILIOOnline, IsBusFeesSummaryInsertedTELVILIOOnline, IsDetailedBusFeesSummaryInsertedTELVILIOOnline FROM Students")
    End Function

    <Fact>
    Public Sub MastersGoUpNewThenAgainAndAreFlagged()
        Forms.Menu.mnuFeesUploadData.PerformClick()
        Dim f = Forms.frmFeesUploadData
        f.btnView.PerformClick()
        ' Eight rows are listed before the first upload, yet only six master rows are sent.
        Assert.Equal(8, f.dgvUploadData.Rows.Count)
        Assert.Equal({"Uploaded Successfully"}, Answering(Sub() f.btnUpload.PerformClick(), PortalPassword))
        ' Each group's first property holds an array of masters; the six sent are the three terms
        ' and then the three bus months, each with ids 71 to 73.
        Assert.Equal({"71 Term 1 1 2024-06-01 2024-06-15", "72 Term 2 2 2024-10-01 2024-10-15", "73 Term 3 3 2025-01-01 2025-01-15", "71 June 1 2024-06-01 2024-06-10",
                      "72 July 2 2024-07-01 2024-07-10", "73 August 3 2024-08-01 2024-08-10"}, Received("FEES_MASTER_INSERT").SelectMany(Function(g) g.First.First).Select(Function(i) String.Join(" ", i.Values)))
        ' After the upload all three installments and all three bus months carry the flag, so a
        ' second plain View lists nothing.
        Assert.Equal({"3 3"}, Rows("SELECT (SELECT Count(*) FROM unInstallmentMaster WHERE IsInsertedTELVILIOOnline = 'Y'), (SELECT Count(*) FROM unBusMonths WHERE IsInsertedTELVILIOOnline = 'Y')"))
        Assert.Equal(0, f.dgvUploadData.Rows.Count)

        ' Reupload lists the flagged masters again and sends them under FEES_MASTER_UPDATE instead
        ' of FEES_MASTER_INSERT.
        f.rbtReupload.PerformClick()
        f.btnView.PerformClick()
        Assert.Equal(8, f.dgvUploadData.Rows.Count)
        Assert.Equal({"Uploaded Successfully"}, Answering(Sub() f.btnUpload.PerformClick()))
        Assert.Equal(6, Received("FEES_MASTER_UPDATE").SelectMany(Function(g) g.First.First).Count)
    End Sub

    <Fact>
    Public Sub FeesScheduleSendsDuesFinesAndVendors()
        Assert.Equal({"Uploaded Successfully"}, UploadSchedule(False))
        ' Student 71001 paid Term 1 in full with GMS1 (5000 + 1000), so its installment 71 is 0
        ' with no vendors. Student 71003 paid 3000 of 5000 tuition, so it owes 3000 (2000 tuition
        ' left + 1000 computer) plus a 100 fine. The students come in the order 71001, 71003,
        ' 71002, 71004, not by id.
        Assert.Equal({"71001: 71 0+0=0 []; 72 6000+60=6060 [GMSFEES 6000, GMSFINE 60]; 73 4000+0=4000 [GMSFEES 4000]",
                      "71003: 71 3000+100=3100 [GMSFEES 3000, GMSFINE 100]; 72 6000+60=6060 [GMSFEES 6000, GMSFINE 60]; 73 4000+0=4000 [GMSFEES 4000]",
                      "71002: 71 6000+0=6000 [GMSFEES 6000]; 72 6000+0=6000 [GMSFEES 6000]",
                      "71004: 71 8500+75=8575 [GMSFEES 8000, GMSSPORTS 500, GMSFINE 75]; 72 8300+0=8300 [GMSFEES 8000, GMSSPORTS 300]"},
                     Dues(Received("FEES_SCHEDULE")))
        ' A successful schedule upload sets the register param to TRUE; Download Fees sets it back
        ' to FALSE.
        Assert.Equal("TRUE", getParams("TELVILIO_ONLINE_FEES_UPLOAD", conReg))
    End Sub

    <Fact>
    Public Sub BusScheduleSendsMonthDuesFinesAndVendors()
        Assert.Equal({"Uploaded Successfully"}, UploadSchedule(True))
        ' June is 0 for 71001 and 71003 because GMS4 and GMS5 paid it, yet unlike the fees
        ' schedule the bus vendor line stays with 0. Student 71002 has no bus months and is
        ' absent.
        Assert.Equal({"71001: 71 0+0=0 [GMSBUS 0]; 72 800+25=825 [GMSBUS 800, GMSFINE 25]; 73 800+0=800 [GMSBUS 800]",
                      "71003: 71 0+0=0 [GMSBUS 0]; 72 600+25=625 [GMSBUS 600, GMSFINE 25]; 73 600+0=600 [GMSBUS 600]",
                      "71004: 71 800+0=800 [GMSBUS 800]; 72 800+0=800 [GMSBUS 800]; 73 700+0=700 [GMSBUS 700]"},
                     Dues(Received("BUS_SCHEDULE")))
        ' The bus upload has its own register param, separate from the fees one.
        Assert.Equal("TRUE", getParams("TELVILIO_ONLINE_BUSFEES_UPLOAD", conReg))
    End Sub

    <Fact>
    Public Sub DownloadFeesSavesBillsAndConfirmsThem()
        Waiting("generalfees")
        Waiting("busfees")
        ' Both params are set as a schedule upload would leave them, so the download has something
        ' to reset to FALSE.
        setParams("TELVILIO_ONLINE_FEES_UPLOAD", "TRUE", conReg)
        setParams("TELVILIO_ONLINE_BUSFEES_UPLOAD", "TRUE", conReg)
        Forms.Menu.mnuDownloadFees.PerformClick()
        Dim f = Forms.frmDownloadFees
        Assert.Equal({"Fees saved successfully"}, Answering(Sub() f.btnDownload.PerformClick(), PortalPassword))
        ' 3050 = fine 50 (from 16 Jun) + the 2000 tuition left + 1000 computer; 4060 = fine 60 + 4000 of Term 2's tuition.
        Assert.Equal({"4 GMS6 1003 50 6 P FC101", "5 GMS7 1001 60 7 P FC102"}, Rows("SELECT BillNoId, BillNo, AdmissionNo, Fine, BillNoSeries, ByCheque, TELVILIOOnlineId FROM unFeesCollection WHERE BillNoId > 3"))
        ' Bill 4's 3000 is split as 2000 to fee 1 and 1000 to fee 2 of installment 1, and bill 5's
        ' 4000 goes to installment 2. The fines sit on the bill row, not in the details.
        Assert.Equal({"4 1 1 2000", "4 1 2 1000", "5 2 1 4000"}, Rows("SELECT BillNoId, InstallmentId, FeesId, Amount FROM unFeesCollectionDet WHERE BillNoId > 3"))
        Assert.Equal("FALSE", getParams("TELVILIO_ONLINE_FEES_UPLOAD", conReg))

        f.rbtBusSchedule.PerformClick()
        Assert.Equal({"Fees saved successfully"}, Answering(Sub() f.btnDownload.PerformClick()))
        ' Bill numbers continue across general and bus bills: GMS6, then GMS7, then GMS8 for the
        ' bus payment FC201 of 600 for month 2.
        Assert.Equal({"GMS8 1003 2 25 FC201 2 600"}, Rows("SELECT BillNo, AdmissionNo, BusStopId, Fine, TELVILIOOnlineId, MonthId, Amount FROM unBusFeesCollection INNER JOIN unBusFeesCollectionDet ON unBusFeesCollection.BillNoId = unBusFeesCollectionDet.BillNoId WHERE BillNo = 'GMS8'"))
        Assert.Equal("FALSE", getParams("TELVILIO_ONLINE_BUSFEES_UPLOAD", conReg))
        ' The pending bus file was used by the previous download, so a second download finds
        ' nothing.
        Assert.Equal({"No bus fees details to download"}, Answering(Sub() f.btnDownload.PerformClick()))
        f.rbtFeesSchedule.PerformClick()
        Assert.Equal({"No data to download"}, Answering(Sub() f.btnDownload.PerformClick()))
        ' Only the first two entries of the confirmed file are compared.
        Assert.Equal({"FC101", "FC102"}, JArray.Parse(File.ReadAllText(Path.Combine(School, "confirmed", "generalfees.json"))).Select(Function(p) CStr(p("FeeCollectionId"))).Take(2))
    End Sub

    <Fact>
    Public Sub DownloadFeesWithoutTheFineSettingStoresEachPaymentsOwnFine()
        Waiting("generalfees")
        ' Even with the fine setting deleted, each bill still stores its payment's own fine: 50
        ' for 1003 and 60 for 1001.
        Query("DELETE FROM Params WHERE ParamKey = 'CONSIDER_FIRST_INSTALLMENT_FINE_ALONE'", True)
        setParams("TELVILIO_ONLINE_FEES_UPLOAD", "TRUE", conReg)
        Forms.Menu.mnuDownloadFees.PerformClick()
        Assert.Equal({"Fees saved successfully"}, Answering(Sub() Forms.frmDownloadFees.btnDownload.PerformClick(), PortalPassword))
        Assert.Equal({"1003 50", "1001 60"}, Rows("SELECT AdmissionNo, Fine FROM unFeesCollection WHERE BillNoId > 3"))
    End Sub

    <Fact>
    Public Sub FeesSummaryAndBusFeesSummaryGoUpAndFlagStudents()
        ' The fees param is set to TRUE before the summary upload, as it would be after a schedule
        ' upload.
        setParams("TELVILIO_ONLINE_FEES_UPLOAD", "TRUE", conReg)
        Forms.Menu.mnuUploadFeesSummary.PerformClick()
        Dim f = Forms.frmUploadFeesSummary
        Assert.Equal({"Uploaded Successfully"}, UploadSummary(f.rbtGeneralFees))
        ' The summary file's name starts with "7", the same prefix that turns admission 1003 into
        ' OfflineStudentId 71003.
        Dim sent = Received("UploadFeesSummaryAutosync", "7_general_feesSummary.json")
        Dim fees = sent.ToDictionary(Function(s) CStr(s("OfflineStudentId")), Function(s) String.Join("; ", s("InstallmentDetails").Select(Function(i) CStr(i("InstallmentName")) & ": " &
            String.Join(", ", i("Fees").Select(Function(x) CStr(x("FeeName")) & " " & CDbl(x("TotalAmount")) & "/" & CDbl(x("AmountPaid")) & "/" & CDbl(x("Balance")))))))
        ' Student 1005 has no summary, and the order matches the fees schedule's.
        Assert.Equal({"71001", "71003", "71002", "71004"}, fees.Keys)
        ' Each fee reads total/paid/balance: 71003's Term 1 tuition is 5000 with 3000 paid,
        ' leaving 2000.
        Assert.Equal("Term 1: Tuition Fee 5000/3000/2000, Computer Fee 1000/0/1000; Term 2: Tuition Fee 5000/0/5000, Computer Fee 1000/0/1000; Term 3: Tuition Fee 4000/0/4000", fees("71003"))
        Assert.Equal("Term 1: Tuition Fee 5000/0/5000, Computer Fee 1000/0/1000; Term 2: Tuition Fee 6000/0/6000", fees("71002"))
        Assert.Equal("Term 1: Tuition Fee 8000/0/8000, Sports Fee 500/0/500; Term 2: Tuition Fee 8000/0/8000, Sports Fee 300/0/300", fees("71004"))
        ' Item 1 is 71003, whose first fee's fine starts on the day after the 15 Jun date sent
        ' with Term 1's master, in dd/MMM/yyyy form.
        Assert.Equal("16/Jun/2024", CStr(sent(1)("InstallmentDetails")(0)("Fees")(0)("FineStarts")))

        Assert.Equal({"Uploaded Successfully"}, UploadSummary(f.rbtBusFeesSummary))
        Assert.Equal({"71001 June 800/800/0", "71001 July 800/0/800", "71001 August 800/0/800", "71003 June 600/600/0", "71003 July 600/0/600",
                      "71003 August 600/0/600", "71004 June 800/0/800", "71004 July 800/0/800", "71004 August 700/0/700"},
                     Received("UploadFeesSummaryAutosync", "7_bus_feesSummary.json").Select(Function(s) CStr(s("OfflineStudentId")) & " " & CStr(s("InstallmentName")) & " " & CDbl(s("TotalAmount")) & "/" & CDbl(s("AmountPaid")) & "/" & CDbl(s("Balance"))))
        ' Student 1002 gets no bus flag because it has no bus months; 1005 gets neither flag.
        Assert.Equal({"1001 Y  Y ", "1002 Y   ", "1003 Y  Y ", "1004 Y  Y ", "1005    "}, Flags())
    End Sub

    <Fact>
    Public Sub DetailedSummariesSendReceiptsAndFlagStudents()
        Forms.Menu.mnuUploadFeesSummary.PerformClick()
        Dim f = Forms.frmUploadFeesSummary
        Dim receipts = Function(name As String) Received("UploadFeesSummaryAutosync", name).Select(Function(r) CStr(r("OfflineStudentId")) & " " & CStr(r("ReceiptNo")) & " " & CDbl(r("TotalAmount")) & " " & CStr(r("Cancelled")) & " [" &
            String.Join(", ", r("BillDetails").Select(Function(d) CStr(d("InstallmentName")) & " " & CStr(d("FeeName")) & " " & CDbl(d("AmountPaid")))) & "]").ToArray()
        Assert.Equal({"Uploaded Successfully"}, UploadSummary(f.rbtDetailedFees))
        ' GMS2 was 1002's before it was deleted and given to 1003: 1002 gets an empty receipt.
        Assert.Equal({"71001 GMS1 6000  [Term 1 Tuition Fee 5000, Term 1 Computer Fee 1000]", "71003 GMS2 3000  [Term 1 Tuition Fee 3000]",
                      "71004 GMS3 8000 true [Term 1 Tuition Fee 8000]", "71002  0  []"}, receipts("7_detailed_fees_summary.json"))
        Assert.Equal({"Uploaded Successfully"}, UploadSummary(f.rbtDetailedBusFees))
        ' Bus receipt lines have no fee name, hence the double space after the month.
        Assert.Equal({"71001 GMS4 800  [June  800]", "71003 GMS5 600  [June  600]"}, receipts("7_busfees_detailed.json"))
        ' Every student, 1005 included, gets both detailed flags where it has bus or general rows,
        ' while the summary flags stay empty.
        Assert.Equal({"1001  Y  Y", "1002  Y  ", "1003  Y  Y", "1004  Y  Y", "1005  Y  "}, Flags())
    End Sub

    <Fact>
    Public Sub NothingGoesUpWhileOnlinePaymentsWaitUnlessThePortalHasNoFeesModule()
        Waiting("generalfees")
        ' A pending general payment blocks the schedule upload: nothing reaches the portal and the
        ' param stays FALSE.
        Assert.Equal({"Cannot upload, Online Payment exist"}, UploadSchedule(False))
        Assert.False(Directory.Exists(Path.Combine(School, "uploads", "FEES_SCHEDULE")))
        Assert.Equal("FALSE", getParams("TELVILIO_ONLINE_FEES_UPLOAD", conReg))

        setParams("TELVILIO_ONLINE_FEES_UPLOAD", "TRUE", conReg)
        setParams("TELVILIO_ONLINE_BUSFEES_UPLOAD", "TRUE", conReg)
        Forms.Menu.mnuUploadFeesSummary.PerformClick()
        ' With both params TRUE, the summary upload is still refused while the payment waits, and
        ' no student is flagged.
        Assert.Equal({"Cannot upload, Online Payment exist"}, UploadSummary())
        Assert.False(Directory.Exists(Path.Combine(School, "uploads", "UploadFeesSummaryAutosync")))
        Assert.Equal({"1001    ", "1002    ", "1003    ", "1004    ", "1005    "}, Flags())

        ' An empty "nofeesmodule" file is enough for the upload to go through while the payment
        ' still waits.
        File.WriteAllText(Path.Combine(School, "nofeesmodule"), "")
        Assert.Equal({"Uploaded Successfully"}, UploadSummary())
        ' The newest file under the key holds four entries, one for each of students 1001 to 1004.
        Assert.Equal(4, Received("UploadFeesSummaryAutosync").Count)
        Assert.Equal({"FALSE", "FALSE"}, {getParams("TELVILIO_ONLINE_FEES_UPLOAD", conReg), getParams("TELVILIO_ONLINE_BUSFEES_UPLOAD", conReg)})
        ' Only the general summary flag is set, because the form's opening option was used.
        Assert.Equal({"1001 Y   ", "1002 Y   ", "1003 Y   ", "1004 Y   ", "1005    "}, Flags())
    End Sub
End Class
