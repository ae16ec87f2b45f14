''' <summary>
''' Student > Upload Data (frmSchoolUploadData): masters, students, staff and siblings, New and
''' Reupload, the filters, and what the portal answers.
''' </summary>
Public Class StudentUploadTests
    ''' <summary>
    ''' The Upload Data form is opened once in the constructor. Every helper and test acts on this
    ''' one instance.
    ''' </summary>
    Private ReadOnly frm As Global.solleNex.frmSchoolUploadData

    Public Sub New()
        StartProgram()
        Forms.Menu.mnuSchoolUploadData.PerformClick()
        frm = Forms.frmSchoolUploadData
    End Sub

    ''' <summary>Clicks as a user does: the form's handlers read ActiveControl.</summary>
    Private Function Click(c As Control, Optional password As String = Nothing) As List(Of String)
        ' The form's handlers decide what to do from ActiveControl, so it is set before the click.
        frm.ActiveControl = c
        Return Answering(Sub()
                             ' Only radio buttons and buttons are expected here; any other control
                             ' fails the cast.
                             If TypeOf c Is RadioButton Then DirectCast(c, RadioButton).PerformClick() Else DirectCast(c, Button).PerformClick()
                         End Sub, password)
    End Function

    Private Sub Pick(cbo As ComboBox, value As Long)
        frm.ActiveControl = cbo
        cbo.SelectedValue = value
    End Sub

    Private ReadOnly Property Grid As DataGridView
        Get
            Return frm.dgvToeSSOnlineData
        End Get
    End Property

    Private Shared Function Uploaded(key As String) As Newtonsoft.Json.Linq.JToken
        ' This parses the text of the newest file under the key. JToken accepts either an object
        ' or an array.
        Return Newtonsoft.Json.Linq.JToken.Parse(Received(key))
    End Function

    <Fact>
    Public Sub MastersUploadAfterLoginSetsFlagsAndMoveToReupload()
        Assert.True(frm.rbtMasters.Checked)
        Assert.Equal("7", frm.txtInstllationId.Text)
        Click(frm.btnView)
        ' In New mode, all 31 master rows not yet on the portal are listed.
        Assert.Equal(31, Grid.Rows.Count)
        Assert.Contains("Uploaded Successfully", Click(frm.btnUpload, PortalPassword))
        Dim sections = Uploaded("MASTER_INSERT")("Sections")
        Assert.Equal({71, 72}, sections.Select(Function(s) CInt(s("OfflineId"))).ToArray())
        ' After the upload, every division carries the sent flag.
        Assert.Equal(0, CInt(Query("SELECT Count(*) FROM Divisions WHERE IsInsertedTELVILIOOnline IS NULL").Rows(0)(0)))
        ' With everything sent, New mode has nothing left to list.
        Assert.Equal({"No Data"}, Click(frm.btnView))
        Click(frm.rbtReupload)
        Click(frm.btnView)
        Assert.Equal(31, Grid.Rows.Count)
        ' In Reupload mode, the same rows go up as an update, under MASTER_UPDATE.
        Click(frm.btnUpload)
        Assert.NotNull(Uploaded("MASTER_UPDATE")("Divisions"))
    End Sub

    <Fact>
    Public Sub StudentsFilteredTickedOneIsSentAndMovesToReupload()
        Click(frm.rbtStudents)
        Click(frm.btnView)
        Assert.Equal(5, Grid.Rows.Count)
        ' Nothing is ticked yet, so the upload is refused before any login.
        Assert.Equal({"Select any one of the data"}, Click(frm.btnUpload, PortalPassword))
        ' Filtering on section 2 narrows the list to two students.
        Pick(frm.cboSection, 2)
        Click(frm.btnView)
        Assert.Equal({"A1004", "A1005"}, Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(3).Value)).ToArray())
        ' Column 2 holds the tick box, so only the second student is ticked.
        Grid.Rows(1).Cells(2).Value = True
        Click(frm.btnUpload, PortalPassword)
        Dim sent = Uploaded("STUDENT_INSERT")
        Assert.Equal(1, sent.Count())
        Assert.Contains("A1005", sent.ToString())
        ' Only the student who was sent gets the flag.
        Assert.Equal("1005", CStr(Query("SELECT AdmissionNo FROM Students WHERE IsInsertedTELVILIOOnline = 'Y'").Rows.Cast(Of DataRow).Single()(0)))
        Click(frm.btnView)
        ' The section filter still applies, so only the unsent student of that section remains in
        ' New mode.
        Assert.Equal(1, Grid.Rows.Count)
        Click(frm.rbtReupload)
        Click(frm.btnView)
        Assert.Equal("A1005", CStr(Grid.Rows.Cast(Of DataGridViewRow).Single().Cells(3).Value))
    End Sub

    <Fact>
    Public Sub StudentWithoutBirthDateIsListed()
        ' With the register birth date cleared, the student must still appear among the five.
        Query("UPDATE StudentRegister SET DOB = NULL WHERE AdmissionNo = 1003", True)
        Click(frm.rbtStudents)
        Click(frm.btnView)
        Assert.Equal(5, Grid.Rows.Count)
    End Sub

    <Fact>
    Public Sub CustomCourseListFiltersTheStudents()
        Click(frm.rbtStudents)
        ' The -9998 row opens the panel for picking courses by hand.
        Pick(frm.cboCourse, -9998)
        Assert.True(frm.pnlCustom.Visible)
        ' The course is found by the name in sub-item 2 and ticked.
        frm.lstCustom.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(2).Text = "Class 8").Checked = True
        Click(frm.btnCustomOK)
        Assert.False(frm.pnlCustom.Visible)
        Click(frm.btnView)
        Assert.Equal(2, Grid.Rows.Count)
    End Sub

    <Fact>
    Public Sub StaffEmailThePortalHoldsIsRefused()
        Directory.CreateDirectory(Path.Combine(PortalState, SchoolId))
        File.WriteAllText(Path.Combine(PortalState, SchoolId, "staff.json"), "{""7999"":""rema.d@example.com""}")
        Click(frm.rbtStaffs)
        Click(frm.btnView)
        For Each row As DataGridViewRow In Grid.Rows
            row.Cells(2).Value = True
        Next
        Dim texts = Click(frm.btnUpload, PortalPassword)
        Assert.Contains("Email already exists.", String.Join(" ", texts), StringComparison.OrdinalIgnoreCase)
        ' After the refusal, no staff row is flagged, including the rows that were not refused.
        Assert.Equal(0, CInt(Query("SELECT Count(*) FROM Staffs WHERE IsInsertedTELVILIOOnline = 'Y'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub SiblingsOfSentStudentsAreSentTogether()
        ' Every student is marked as sent, because siblings are offered only for students already
        ' on the portal.
        Query("UPDATE Students SET IsInsertedTELVILIOOnline = 'Y'")
        Click(frm.rbtSiblings)
        ' In Siblings mode, New upload is disabled.
        Assert.False(frm.rbtNewUpload.Enabled)
        Click(frm.btnView)
        For Each row As DataGridViewRow In Grid.Rows
            ' Read-only tick cells are skipped, since they cannot be ticked.
            If Not row.Cells(2).ReadOnly Then row.Cells(2).Value = True
        Next
        Assert.Contains("Uploaded Successfully", Click(frm.btnUpload, PortalPassword))
        Assert.Contains("1002", Uploaded("SIBLINGS").ToString())
    End Sub
End Class
