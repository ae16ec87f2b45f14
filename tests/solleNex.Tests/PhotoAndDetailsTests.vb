Imports solleNex.mdlConnection

''' <summary>
''' Student > Upload Photo and Download Student Details, started from the menu. The students and
''' staff are on the portal already (Student > Upload Data sets IsInsertedTELVILIOOnline).
''' </summary>
Public Class PhotoAndDetailsTests
    ''' <summary>
    ''' Portal folder for the sample school; the constructor deletes it so that photos and pending
    ''' files from an earlier test are not counted.
    ''' </summary>
    Private ReadOnly school As String = Path.Combine(PortalState, "TLVSCH-2024-0000-0000-0000-0101")

    Public Sub New()
        StartProgram()
        If Directory.Exists(school) Then Directory.Delete(school, True)
        For Each table In {"Students", "Staffs"}
            ' The "1 = 1" condition flags every student and every staff row as already on the
            ' portal.
            mdlDatabase.saveRecords(table, New Hashtable From {{"IsInsertedTELVILIOOnline", "'Y'"}}, "1 = 1", conSchool)
        Next
    End Sub

    Private Function Portal(ParamArray parts() As String) As String
        Return Path.Combine({school}.Concat(parts).ToArray())
    End Function

    Private Function Ids(sql As String) As String
        ' Takes the first column of each row, joined with commas, and returns "" when there are no
        ' rows.
        Return Join(Query(sql).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray(), ",") & ""
    End Function

    ''' <summary>Clicks the radio buttons as the user does, views, and gives the listed ids.</summary>
    Private Function View(frm As frmSchoolUploadPhoto, ParamArray clicks() As RadioButton) As String
        For Each rbt In clicks
            ' The radio button is made the active control before the click, as a user's click
            ' would do.
            frm.ActiveControl = rbt
            rbt.PerformClick()
        Next
        ' Any message from View is ignored; only the grid's first column, the ids, is returned.
        Answering(Sub() frm.btnView.PerformClick())
        Return Join(frm.dgvToeSSOnlineData.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray(), ",")
    End Function

    Private Function Upload(frm As frmSchoolUploadPhoto, id As String, ParamArray clicks() As RadioButton) As List(Of String)
        View(frm, clicks)
        For Each row As DataGridViewRow In frm.dgvToeSSOnlineData.Rows
            ' Only the row whose id matches is ticked and every other row is unticked, so exactly
            ' one photo is sent.
            row.Cells(2).Value = CStr(row.Cells(0).Value) = id
        Next
        Return Answering(Sub() frm.btnUpload.PerformClick(), PortalPassword)
    End Function

    Private Function Received(kind As String) As String
        ' File names are sorted so the comparison does not depend on the order the files were
        ' written.
        Return Join(Directory.GetFiles(Portal("photos", kind)).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray(), ",")
    End Function

    <Fact>
    Public Sub UploadSendsOnlyTheTickedPhotosOfEachKind()
        Forms.Menu.mnuSchoolUploadPhoto.PerformClick()
        Dim frm = Forms.frmSchoolUploadPhoto
        ' Guardian photos come from the father's or mother's folder; 1003's guardian is an uncle.
        Assert.Equal("1001,1002,1004,1005", View(frm, frm.rbtGuardian))
        ' Each tuple is the option, the portal folder, the start of the flag query, and the one id
        ' to upload.
        For Each k In {(frm.rbtStudents, "STUDENT", "AdmissionNo FROM Students WHERE IsStudent", "1003"),
                       (frm.rbtFather, "FATHER", "AdmissionNo FROM Students WHERE IsFather", "1002"),
                       (frm.rbtMother, "MOTHER", "AdmissionNo FROM Students WHERE IsMother", "1004"),
                       (frm.rbtGuardian, "GUARDIAN", "AdmissionNo FROM Students WHERE IsGuardian", "1005"),
                       (frm.rbtStaffs, "STAFF", "StaffID FROM Staffs WHERE IsStaff", "3")}
            Assert.Contains("Uploaded Successfully", Upload(frm, k.Item4, k.Item1))
            ' The uploaded photo is named "7" plus the id, for example 71003.jpeg.
            Assert.Equal("7" & k.Item4 & ".jpeg", Received(k.Item2))
            ' The query is completed with "PhotoInsertedTELVILIOOnline", as in
            ' IsStudentPhotoInsertedTELVILIOOnline or Staffs' IsStaffPhotoInsertedTELVILIOOnline;
            ' only the uploaded id may be flagged.
            Assert.Equal(k.Item4, Ids("SELECT " & k.Item3 & "PhotoInsertedTELVILIOOnline = 'Y'"))
        Next
        ' The next upload sends its own photos only; Reupload lists and sends those already sent.
        Directory.Delete(Portal("photos", "STUDENT"), True)
        Assert.Contains("Uploaded Successfully", Upload(frm, "1001", frm.rbtStudents))
        Assert.Equal("71001.jpeg", Received("STUDENT"))
        Assert.Equal("1001,1003", View(frm, frm.rbtReupload))
        ' With no click passed, Reupload stays selected, so 1003 is sent again next to 71001.jpeg.
        Assert.Contains("Uploaded Successfully", Upload(frm, "1003"))
        Assert.Equal("71001.jpeg,71003.jpeg", Received("STUDENT"))
    End Sub

    ''' <summary>Chooses a filter as the user does; a Custom choice ticks the named items and presses OK.</summary>
    Private Sub Pick(frm As frmSchoolUploadPhoto, cbo As ComboBox, value As Long, ParamArray custom() As String)
        ' The combo is made active first, as a user's choice would do, before its value is set.
        frm.ActiveControl = cbo
        cbo.SelectedValue = value
        If custom.Length = 0 Then Return
        For Each item As ListViewItem In frm.lstCustom.Items
            ' Items are matched on the text of sub-item 2, and every item not named is unticked.
            item.Checked = custom.Contains(item.SubItems(2).Text)
        Next
        frm.btnCustomOK.PerformClick()
    End Sub

    <Fact>
    Public Sub ViewFollowsTheSectionCourseDivisionAndCustomFilters()
        Forms.Menu.mnuSchoolUploadPhoto.PerformClick()
        Dim frm = Forms.frmSchoolUploadPhoto
        ' Section 2 lists students 1004 and 1005, and on the staff option it lists 3 and 4.
        Pick(frm, frm.cboSection, 2)
        Assert.Equal("1004,1005", View(frm))
        View(frm, frm.rbtStaffs)
        Pick(frm, frm.cboSection, 2)
        Assert.Equal("3,4", View(frm))
        ' Each further filter narrows the list: the custom section gives 1001,1003,1002, course 1
        ' gives 1001,1003, and division 2 gives 1003.
        Pick(frm, frm.cboSection, -9998, "Primary")
        Assert.Equal("1001,1003,1002", View(frm, frm.rbtStudents))
        Pick(frm, frm.cboCourse, 1)
        Assert.Equal("1001,1003", View(frm))
        Pick(frm, frm.cboDivision, 2)
        Assert.Equal("1003", View(frm))
        Pick(frm, frm.cboSection, -9999)
        ' The custom divisions "1 A" and "8 A" give 1001,1004,1005.
        Pick(frm, frm.cboDivision, -9998, "1 A", "8 A")
        Assert.Equal("1001,1004,1005", View(frm))
    End Sub

    Private Function Download(Optional photo As Boolean = False) As List(Of String)
        Forms.Menu.mnuDownloadStudentData.PerformClick()
        Dim frm = Forms.frmDownloadStudentDetails
        ' The photo option is clicked before Download; without it the form downloads student
        ' details.
        If photo Then frm.rbnStudentPhoto.PerformClick()
        Return Answering(Sub() frm.btnDownload.PerformClick(), PortalPassword)
    End Function

    <Fact>
    Public Sub DownloadSavesTheDetailsChangedOnlineAndConfirmsThem()
        Directory.CreateDirectory(Portal("pending"))
        ' The pending change for 71003 has only a guardian name and a mobile number.
        File.WriteAllText(Portal("pending", "students.json"), "[{""OfflineStudentId"":""71003"",""GuardianName"":""Mohan Menon"",""MobileNo"":""9847000099""}]")
        Assert.Contains("Student details saved successfully", Download())
        ' Only the guardian name and the mobile change; the email and address keep their sample
        ' values, and the profile sync flag is set.
        Assert.Equal("Mohan Menon|9847000099|anil.m@example.com|Lake View, Edappally|Y", Join(Query("SELECT GName, GMobileNo, GEmail, Address, IsStudentProfileSyncedTELVILIOOnline FROM Students WHERE AdmissionNo = 1003").Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray(), "|"))
        Assert.Equal("1003", Ids("SELECT AdmissionNo FROM Students WHERE IsStudentProfileSyncedTELVILIOOnline = 'Y'"))
        ' The pending file is emptied to "[]" and the change is moved to the confirmed file.
        Assert.Equal("[]", File.ReadAllText(Portal("pending", "students.json")))
        Assert.Contains("71003", File.ReadAllText(Portal("confirmed", "students.json")))
    End Sub

    <Fact>
    Public Sub DownloadCopiesThePhotosTakenOnlineIntoLinkedFiles()
        Directory.CreateDirectory(Portal("pending", "photos"))
        ' The pending photo is named by the admission number, with no extension.
        File.WriteAllText(Portal("pending", "photos", "1002"), "photo taken online")
        Assert.Contains("Student Photos Saved successfully", Download(True))
        ' The photo is copied with the same name into LinkedFiles under DataPath.
        Assert.Equal("photo taken online", File.ReadAllText(DataPath & "LinkedFiles/1002"))
        Assert.Equal("1002", Ids("SELECT AdmissionNo FROM Students WHERE IsStudentPhotoSyncedTELVILIOOnline = 'Y'"))
        Assert.Empty(Directory.GetFiles(Portal("pending", "photos")))
        Assert.False(Directory.Exists("C:/LORRATRA/TOWEB/ESSONLINE/DOWNLOADS/7/STUDENTS/Photo"))
    End Sub

    <Fact>
    Public Sub DownloadWithNothingPendingSaysSoAndChangesNothing()
        Assert.Contains("No data to download", Download())
        Assert.Contains("No photo to download", Download(True))
        ' With nothing pending, no student gets either sync flag, and LinkedFiles/1002 still
        ' matches the sample copy byte for byte.
        Assert.Equal("", Ids("SELECT AdmissionNo FROM Students WHERE IsStudentProfileSyncedTELVILIOOnline Is Not Null OR IsStudentPhotoSyncedTELVILIOOnline Is Not Null"))
        Assert.Equal(File.ReadAllBytes(RepoRoot & "/stubs/sample/LinkedFiles/1002"), File.ReadAllBytes(DataPath & "LinkedFiles/1002"))
    End Sub
End Class
