Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports solleNex.mdlConnection
Imports solleNex.mdlDatabase

''' <summary>
''' Student > Upload Attendance Summary and Download Attendance on the sample attendance
''' (stubs/sample/School-attendance.sql, absences waiting online in stubs/sample/portal). The
''' expected figures are worked by hand from that sample; half days count half, as Jet's
''' Sum(-(ForNoon='A')+...)/2 gives them.
''' </summary>
Public Class AttendanceTests
    ''' <summary>
    ''' Drives the attendance upload and download screens against the sample school database and a
    ''' file-based portal folder, then checks the grid, the JSON the portal received and the
    ''' database rows by hand-worked figures. The constructor starts the program, marks students
    ''' 1001-1005 as already on the portal and copies the pending absences into place. View and
    ''' Listed read the upload grid as text, and Upload ticks rows, sends them and reads back the
    ''' single file written under uploads. The download tests compare the master and detail rows and
    ''' the pending and confirmed files.
    ''' </summary>
    Private ReadOnly school As String = Path.Combine(PortalState, "TLVSCH-2024-0000-0000-0000-0101")

    Public Sub New()
        StartProgram()
        ' Students 1001-1005 are on the portal, as Student > Upload Data leaves them.
        saveRecords("Students", New Hashtable From {{"IsInsertedTELVILIOOnline", "'Y'"}}, "AdmissionNo > 0", conSchool)
        ' Absences waiting online, afresh for each test.
        Directory.CreateDirectory(Path.Combine(school, "pending"))
        ' Overwriting is needed because a download empties this file, and each test must start
        ' with the full set of absences.
        File.Copy(Path.Combine(RepoRoot, "stubs/sample/portal", Path.GetFileName(school), "pending/attendance.json"), Path.Combine(school, "pending/attendance.json"), True)
    End Sub

    ''' <summary>
    ''' The date is set before View is clicked, so the grid is worked out up to that date.
    ''' </summary>
    Private Function View(asOn As Date) As Global.solleNex.frmUploadAttendance
        Forms.Menu.mnuSchoolUploadAttendance.PerformClick()
        Dim frm = Forms.frmUploadAttendance
        frm.dtpAttendance.Value = asOn
        Answering(Sub() frm.btnView.PerformClick())
        Return frm
    End Function

    ''' <summary>Admission no., working days, absent, present and % of each listed student.</summary>
    Private Function Listed(frm As Global.solleNex.frmUploadAttendance) As String()
        ' Reads columns 0 and 7 to 10 of each row, joined by spaces, so a whole row compares as
        ' one string such as "1001 28 2 26 92.86".
        Return frm.dgvToUploadAttendance.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(" ", {0, 7, 8, 9, 10}.Select(Function(c) r.Cells(c).Value))).ToArray()
    End Function

    ''' <summary>Ticks the listed students and uploads with the portal password; gives what the portal received.</summary>
    Private Function Upload(frm As Global.solleNex.frmUploadAttendance, key As String, ParamArray rows() As Integer) As String()
        For Each r In rows
            ' Column 2 is the tick box; only ticked rows are sent.
            frm.dgvToUploadAttendance.Rows(r).Cells(2).Value = True
        Next
        Assert.Contains("Uploaded Successfully", Answering(Sub() frm.btnUpload.PerformClick(), PortalPassword))
        ' DateParseHandling.None keeps dates such as 2024-07-12 as text. Single fails unless
        ' exactly one file was written under that key.
        Dim sent = JsonConvert.DeserializeObject(Of JArray)(File.ReadAllText(Directory.GetFiles(Path.Combine(school, "uploads", key)).Single()), New JsonSerializerSettings With {.DateParseHandling = DateParseHandling.None})
        Return sent.Select(Function(s) String.Join(" ", CType(s, JContainer).Descendants().OfType(Of JValue))).ToArray()
    End Function

    <Fact>
    Public Sub UploadSendsEachTickedStudentsDaysByMonthAndMarksThemSent()
        Dim frm = View(#7/12/2024#)
        ' For 1001 the percentage is 26 present of 28 days, 92.857, shown as 92.86. Absent is 2
        ' because 10 Jun AA counts 1, and 20 Jun AP and 3 Jul PA count half each.
        Assert.Equal({"1001 28 2 26 92.86", "1004 30 2.5 27.5 91.67", "1005 30 0 30 100"}, Listed(frm))
        ' The month figure is not rounded: June for 1001 is 16.5 of 18, sent as 91.66666, while
        ' the total is rounded to 92.86.
        Assert.Equal({"71001 2024-07-12 28 26 2 92.86 June 18 16.5 1.5 91.66666 2024-06-10 A A 2024-06-20 A P July 10 9.5 0.5 95 2024-07-03 P A",
                      "71004 2024-07-12 30 27.5 2.5 91.67 June 20 17.5 2.5 87.5 2024-06-04 A A 2024-06-05 A A 2024-06-12 A P July 10 10 0 100"},
                     Upload(frm, "ATTENDANCE_INSERT", 0, 1))
        ' Only the ticked students, 1001 and 1004, are flagged Y; 1005 stays blank.
        Assert.Equal("1001 Y,1002 ,1003 ,1004 Y,1005 ", String.Join(",", Query("SELECT AdmissionNo, IsAttendanceInsertedTELVILIOOnline FROM Students ORDER BY 1").Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & uNullStr(r(1)))))
        ' After the upload the grid lists only the student that was not sent.
        Assert.Equal({"1005 30 0 30 100"}, Listed(frm))
    End Sub

    <Fact>
    Public Sub ReuploadOfACustomDivisionPickStopsAtTheAsOnDate()
        ' Flags 1001 and 1004 as already sent, so the re-upload mode lists them.
        saveRecords("Students", New Hashtable From {{"IsAttendanceInsertedTELVILIOOnline", "'Y'"}}, "AdmissionNo IN (1001, 1004)", conSchool)
        Forms.Menu.mnuSchoolUploadAttendance.PerformClick()
        Dim frm = Forms.frmUploadAttendance
        frm.rbtReupload.Checked = True
        frm.cboDivision.Focus()
        frm.cboDivision.SelectedValue = -9998L
        frm.lstCustom.Items.Cast(Of ListViewItem).Single(Function(i) i.SubItems(2).Text = "8 A").Checked = True
        frm.btnCustomOK.PerformClick()
        frm.dtpAttendance.Value = #6/30/2024#
        Answering(Sub() frm.btnView.PerformClick())
        ' Stopping at 30 Jun leaves only June: 1004 has 20 days, 2.5 absent and 17.5 present, so
        ' 87.5%.
        Assert.Equal({"1004 20 2.5 17.5 87.5"}, Listed(frm))
        Assert.Equal({"71004 2024-06-30 20 17.5 2.5 87.5 June 20 17.5 2.5 87.5 2024-06-04 A A 2024-06-05 A A 2024-06-12 A P"}, Upload(frm, "ATTENDANCE_UPDATE", 0))
    End Sub

    <Fact>
    Public Sub DownloadReplacesTheWorkingDaysOfEachDivisionAndConfirms()
        Forms.Menu.mnuSchoolDownloadAttendance.PerformClick()
        Dim frm = Forms.frmDownloadAttendance
        frm.dtpFromAttendance.Value = #6/29/2024#
        frm.dtpToAttendance.Value = #7/17/2024#
        Assert.Contains("Attendance saved successfully", Answering(Sub() frm.btnDownload.PerformClick(), PortalPassword))
        ' Sat 13 Jul (no calendar row) and the Muharram holiday (17 Jul) are not working days.
        Assert.Equal({"1 2024-06-29", "1 2024-07-03 1001 A A", "1 2024-07-15 1001 A A", "1 2024-07-16", "4 2024-06-29 1005 A P", "4 2024-07-03", "4 2024-07-15 1004 P A", "4 2024-07-15 1005 A A"},
                     Query("SELECT m.DivisionId, m.AttDate, d.AdmissionNo, d.ForNoon, d.AfterNoon FROM StudentAttendanceMaster m LEFT JOIN StudentAttendanceDetails d ON m.AttendanceId = d.AttendanceId WHERE m.AttDate IN (#29/Jun/2024#, #03/Jul/2024#, #13/Jul/2024#, #15/Jul/2024#, #16/Jul/2024#, #17/Jul/2024#) ORDER BY 1, 2, 3").Rows.Cast(Of DataRow).Select(Function(r) Trim(r(0) & " " & Format(r(1), "yyyy-MM-dd") & " " & uNullStr(r(2)) & " " & uNullStr(r(3)) & " " & uNullStr(r(4)))).ToArray())
        ' After a download the pending list is empty and all six absences are moved to the
        ' confirmed file.
        Assert.Equal("[]", File.ReadAllText(Path.Combine(school, "pending/attendance.json")))
        Assert.Equal(6, JArray.Parse(File.ReadAllText(Path.Combine(school, "confirmed/attendance.json"))).Count)
    End Sub

    <Fact>
    Public Sub DownloadWithNothingOnlineInTheRangeSaysSo()
        Forms.Menu.mnuSchoolDownloadAttendance.PerformClick()
        Assert.Contains("No attendance details to download ", Answering(Sub() Forms.frmDownloadAttendance.btnDownload.PerformClick(), PortalPassword))
        ' With the default dates no absence falls in range, so the master rows stay at 58 and all
        ' six absences stay pending.
        Assert.Equal(58, CInt(Query("SELECT Count(*) FROM StudentAttendanceMaster").Rows(0)(0)))
        Assert.Equal(6, JArray.Parse(File.ReadAllText(Path.Combine(school, "pending/attendance.json"))).Count)
    End Sub
End Class
