Imports solleNex.mdlConnection
Imports solleNex.mdlDatabase

''' <summary>
''' Patch (frmPatch) over every academic year's database: the sync flag columns and the Register
''' params, on year databases that lack them (2023-2024 and 2024-2025). The sample school has no
''' module licence (no Settings rows), so the fees, UAS and state steps stay skipped.
''' </summary>
Public Class PatchTests
    Private Const Success As String = "Patch execution completed Successfully"

    ''' <summary>"Table.Column" of each column the patch adds to a table the school ERP made.</summary>
    Private Shared Function Added() As IEnumerable(Of String)
        Return Split("Sections Courses Divisions DisabilityMaster Languages HouseGroups Relations Designation Staffs").Select(Function(t) t & ".IsInsertedTELVILIOOnline") _
            .Concat(Split("Subjects Part").Select(Function(t) t & ".IsInsertedeSSOnline")) _
            .Concat({"Staffs.IsStaffPhotoInsertedTELVILIOOnline"}) _
            .Concat(Split("IsInserted IsAttendanceInserted IsStudentPhotoInserted IsFatherPhotoInserted IsMotherPhotoInserted IsGuardianPhotoInserted IsFeesSummaryInserted IsDetailedFeesSummaryInserted IsBusFeesSummaryInserted IsDetailedBusFeesSummaryInserted IsStudentProfileSynced IsStudentPhotoSynced") _
            .SelectMany(Function(f) {"Students." & f & "TELVILIOOnline", "del_Students." & f & "TELVILIOOnline"}))
    End Function

    ''' <summary>A second year, 2023-2024, whose School2023.mdb is a copy of School2024.mdb.</summary>
    Public Sub New()
        StartProgram()
        saveRecords("AcademicYear", New Hashtable From {{"AcademicYearID", 2}, {"Description", "'2023-2024'"}}, "", conReg)
        conSchool.Close()
        File.Copy(DataPath & "School2024.mdb", DataPath & "School2023.mdb")
    End Sub

    ''' <summary>Points conSchool (and so Query) at a year's database.</summary>
    Private Shared Sub OpenYear(year As String)
        conSchool.Close()
        conSchool.ConnectionString = "Data Source=" & DataPath & "School" & year & ".mdb"
        conSchool.Open()
    End Sub

    ''' <summary>Every table of the open year database with its columns.</summary>
    Private Shared Function Schema() As String
        Return Join(Query("SELECT name FROM sqlite_master WHERE type = 'table' ORDER BY name").Rows.Cast(Of DataRow).Select(
            Function(r) r(0) & ": " & Join(Query("SELECT * FROM " & r(0) & " WHERE 1=2").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).OrderBy(Function(c) c, StringComparer.OrdinalIgnoreCase).ToArray(), ",")).ToArray(), vbLf)
    End Function

    ''' <summary>Takes from the open year database what the patch adds, as it stood before the patch.</summary>
    Private Shared Sub Unpatch()
        For Each column In Added()
            Query("ALTER TABLE " & Replace(column, ".", " DROP COLUMN "))
        Next
    End Sub

    ''' <summary>Patch from the menu, then its button; returns the message boxes' texts.</summary>
    Private Shared Function RunPatch() As List(Of String)
        Forms.Menu.mnuPatch.PerformClick()
        Return Answering(Sub() Forms.frmPatch.btnPatch.PerformClick())
    End Function

    ''' <summary>Both years' databases hold every table and column of the patched one; conSchool is left on the current year.</summary>
    Private Shared Sub AssertPatched(patched As String)
        OpenYear("2023")
        Assert.Equal(patched, Schema())
        OpenYear("2024")
        Assert.Equal(patched, Schema())
    End Sub

    <Fact>
    Public Sub PatchAddsColumnsAndParamsToEveryYearAndSecondRunOnlySkips()
        OpenYear("2023")
        Dim patched As String = Schema()
        Unpatch()
        OpenYear("2024")
        Unpatch()
        Assert.NotEqual(patched, Schema())
        Query("DELETE FROM Params WHERE ParamKey LIKE 'TELVILIO_ONLINE_%FEES_UPLOAD'", True)

        Assert.Equal({Success}, RunPatch())
        Assert.Equal("", Forms.frmPatch.RtbMessage.Text)
        AssertPatched(patched)
        Dim param = Query("SELECT ParamValue, Description, ParamType, ModuleName FROM Params WHERE ParamKey = 'TELVILIO_ONLINE_BUSFEES_UPLOAD'", True).Rows(0)
        Assert.Equal({"FALSE", "Bus Fees Uploded to telviLioConnect ", "U", "FEES"}, param.ItemArray)
        Assert.Equal("FALSE", getParams("TELVILIO_ONLINE_FEES_UPLOAD", conReg))

        setParams("TELVILIO_ONLINE_FEES_UPLOAD", "TRUE", conReg)
        Dim params = Query("SELECT Count(*) FROM Params", True).Rows(0)(0)
        Assert.Equal({Success}, RunPatch())
        Assert.Equal("", Forms.frmPatch.RtbMessage.Text)
        AssertPatched(patched)
        Assert.Equal("TRUE", getParams("TELVILIO_ONLINE_FEES_UPLOAD", conReg))
        Assert.Equal(params, Query("SELECT Count(*) FROM Params", True).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub FailedStepIsReportedAndTheOtherYearIsStillPatched()
        OpenYear("2023")
        Unpatch()
        Query("DROP TABLE Part")
        OpenYear("2024")
        Dim patched As String = Schema()
        Unpatch()

        Assert.Equal({"Some Problems in Patch execution"}, RunPatch())
        Assert.Contains("no such table: Part", Forms.frmPatch.RtbMessage.Text)
        Assert.Equal(patched, Schema())
        OpenYear("2023")
        Assert.Contains("IsStaffPhotoInsertedTELVILIOOnline", Schema())
    End Sub
End Class
