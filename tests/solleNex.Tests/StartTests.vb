Imports solleNex.mdlConnection
Imports solleNex.mdlDatabase

''' <summary>
''' The start as the school ERP makes it, and the data-access rules that every job rests on.
''' </summary>
Public Class StartTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts on a fresh working folder,
    ''' newly made sample data and a newly shown Menu.
    ''' </summary>
    Public Sub New()
        StartProgram()
    End Sub

    <Fact>
    Public Sub MenuLoadsSchoolUserYearAndConnections()
        ' Menu is the default form instance that StartProgram has shown. Its title, status strip
        ' and the two connections reflect what it loaded at start.
        Dim menu = Forms.Menu
        Assert.Contains("Green Meadows Public School, Senior Secondary, Kochi", menu.Text)
        Assert.EndsWith("- Administrator", menu.Text)
        ' The expected login date goes through CDate and then CStr, so the comparison follows the
        ' current culture's short date format rather than a fixed text.
        Assert.Equal(CStr(CDate("01 Apr 2024").Date), menu.stripLoginDate.Text)
        Assert.Equal("2024-2025", menu.stripAcademicYr.Text)
        Assert.Equal(ConnectionState.Open, conReg.State)
        Assert.Equal(ConnectionState.Open, conSchool.State)
        Assert.Equal("7", Global.solleNex.mdlStart.gInstallationId)
        Assert.Equal("TLVSXXXXXX0101", Global.solleNex.mdlStart.geSSSchoolId)
    End Sub

    <Fact>
    Public Sub SaveRecordsInsertsUpdatesAndStoresNulls()
        ' With an empty condition, saveRecords inserts a row. Text values carry their own single
        ' quotes, and numbers go in bare. The assertions below show that an empty string and
        ' DBNull.Value are both stored as NULL.
        saveRecords("Sections", New Hashtable From {{"SectionID", 9}, {"Description", "'Nursery'"}, {"ShortName", ""}, {"SlOrder", DBNull.Value}}, "", conSchool)
        Dim row = Query("SELECT * FROM Sections WHERE SectionID = 9").Rows(0)
        Assert.Equal("Nursery", row("Description"))
        Assert.True(IsDBNull(row("ShortName")) AndAlso IsDBNull(row("SlOrder")))
        ' With a non-empty condition, the call becomes an update of only the listed columns.
        ' Description keeps its value.
        saveRecords("Sections", New Hashtable From {{"ShortName", "'NS'"}}, "SectionID = 9", conSchool)
        Assert.Equal("NS", Query("SELECT ShortName FROM Sections WHERE SectionID = 9").Rows(0)(0))
        ' The update touched only the matched row: section 1 still has its own short name.
        Assert.Equal(1, Query("SELECT Count(*) FROM Sections WHERE SectionID = 1 AND ShortName = 'LP'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub GetNewIdCountsRowsOfTheOpenTransaction()
        ' Inside the transaction, getNewId sees the row just inserted, so it gives first + 1.
        ' After the rollback, the call without a transaction gives first again. For example, if
        ' first is 3, the value is 4 inside the transaction and 3 after the rollback.
        Dim tran = conSchool.BeginTransaction()
        Dim first As Long = getNewId("SectionID", "Sections", conSchool, tran)
        saveRecords("Sections", New Hashtable From {{"SectionID", first}, {"Description", "'X'"}}, "", conSchool, tran)
        Assert.Equal(first + 1, getNewId("SectionID", "Sections", conSchool, tran))
        tran.Rollback()
        Assert.Equal(first, getNewId("SectionID", "Sections", conSchool))
    End Sub

    <Fact>
    Public Sub GetParamsGivesEmptyForMissingKeyAndSetParamsStores()
        ' A missing key gives an empty string, not Nothing and not an exception.
        Assert.Equal("", getParams("NO-SUCH-KEY", conReg))
        setParams("TELVILIO_ONLINE_S3PATH", "other-bucket", conReg)
        Assert.Equal("other-bucket", getParams("TELVILIO_ONLINE_S3PATH", conReg))
    End Sub

    <Fact>
    Public Sub ComboFillPutsPlaceholderRowsFirst()
        Dim cbo As New ComboBox
        ' The combo is added to a form so that it gets a binding context. Without one, a
        ' data-bound combo shows no items.
        Forms.Menu.Controls.Add(cbo)
        ' The expected result is three negative placeholder rows and then the two sections ordered
        ' by SlOrder ascending.
        Global.solleNex.mdlCombo.ucboFillBySort("SectionID", "Description", "Sections", cbo, conSchool, True, True, True, False, False, "2", "Asc", "SlOrder")
        Dim ids = cbo.Items.Cast(Of DataRowView).Select(Function(r) CLng(r("Id"))).ToArray()
        Assert.Equal(New Long() {-99999, -9999, -9998, 1, 2}, ids)
        ' Index 3 is the first real row after the three placeholders. The SlOrder sort puts this
        ' section ahead of the other one.
        Assert.Equal("Primary", cbo.Items(3)("Description"))
    End Sub

    <Fact>
    Public Sub DateLiteralsAndRegisterTablesReadAsTheFormsSendThem()
        ' The register table is reached from a school-database query by naming the external
        ' database file in brackets before the table name.
        Dim reg As String = "[" & getPath() & "Register.mdb;pwd=x].StudentRegister"
        ' sqlDate turns the date into a SQL literal. The join must match the one student whose
        ' register birth date is that day.
        Dim sql As String = "SELECT Students.AdmissionNo FROM Students INNER JOIN (SELECT * FROM " & reg & ") AS r ON Students.AdmissionNo = r.AdmissionNo WHERE r.DOB = " & Global.solleNex.mdlGeneral.sqlDate(CDate("12 Jun 2017"))
        ' The query runs inside a transaction, the same way the forms send it, and the transaction
        ' is then committed.
        Dim tran = conSchool.BeginTransaction()
        Assert.Equal(1001, CInt(getDataTable(sql, conSchool, tran).Rows(0)(0)))
        tran.Commit()
    End Sub
End Class
