' Prepares the fee-upload form when it loads. It reads the installation id, school id and online
' settings into the form, builds two small helper tables and the custom-selection list, and lays
' out the grid for the selected mode. Master mode shows installments; fee or bus schedule mode
' shows students, with a checkbox column and a header checkbox that sets every row. The Section,
' Course and Division combos cascade: fillCourse ends by calling fillDivision, so refilling
' courses also refreshes divisions. Clicking View rebuilds the grid, calls view, and reports when
' no rows come back.
Imports System.Math
Imports System.Runtime.InteropServices

Partial Public Class frmFeesUploadData
    Inherits System.Windows.Forms.Form

    Private Sub frmFeesUploadData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' The cursor is reset on both the normal and the error path, so a failure inside init
            ' does not leave the wait cursor showing.
            Cursor = Cursors.WaitCursor
            init()
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            ' Exceptions from any setup step are reported through errorTrap with their message and
            ' are not rethrown out of Load.
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Runs in sequence: settings and sections first, then the custom table and list layout, then
    ''' the reset of modes, grid and combos, and finally the placeholder table in ds.
    ''' </summary>
    Private Sub init()
        initForm()
        customok()
        listLoad()
        refreshForm()
        dsColAdd()
    End Sub
    Private Sub initForm()
        showTitleIcon(Me)
        'Fill Inst and School id
        txtInstllationId.Text = getParams("INSTALLATION-ID", conReg, Nothing)
        ' The school id comes from a shared value, while the installation id is read from the
        ' parameter store over conReg.
        txteSSSchoolId.Text = geSSSchoolId

        ' Both online settings go into fields rather than controls, so any method of the class can
        ' read them.
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg, Nothing)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg, Nothing)
        cboSection.DataSource = Nothing
        ucboFillBySort("SectionID", "Description", "Sections", cboSection, conSchool, True, True, False, False, False, "2", "Asc", "SlOrder", Nothing)

        'Selecting default mode
        rbtMasters.Select()
        rbtNewUpload.Select()
    End Sub
    Private Sub customok()
        'Data Set Declaration
        dsCustom.Clear()
        ' Columns added by name only are typed String, so Name, Condition and Id all hold text.
        dsCustom.Tables.Add()
        'Column add
        dsCustom.Tables(0).Columns.Add("Name")
        dsCustom.Tables(0).Columns.Add("Condition")
        dsCustom.Tables(0).Columns.Add("Id")
    End Sub
    Private Sub listLoad()
        'Listview layout setted
        lstCustom.Columns.Clear()
        lstCustom.CheckBoxes = True
        lstCustom.Columns.Add("Select", 18)
        ' A zero-width Id column keeps each item's id alongside it without showing it; the 18-wide
        ' Select column only has room for the checkbox.
        lstCustom.Columns.Add("Id", 0)
        lstCustom.Columns.Add("Name", 180)
        lstCustom.GridLines = False
        lstCustom.MultiSelect = False
        lstCustom.FullRowSelect = True
        lstCustom.HeaderStyle = ColumnHeaderStyle.None
    End Sub
    Private Sub dsColAdd()
        ' Removing every table first means Tables(0) below is always the freshly added table.
        ds.Tables.Clear()
        ds.Tables().Add()
        ds.Tables(0).Columns.Add("Code")
        ds.Tables(0).Columns.Add("Code1")
        content()
    End Sub
    Private Sub content()

        ' Adds four rows (indexes 0 to 3); only rows 0 to 2 get a brace-wrapped placeholder in
        ' Code.
        For i As Integer = 0 To 3
            ds.Tables(0).Rows.Add()
        Next
        ds.Tables(0).Rows(0).Item("Code") = "{Section}"
        ds.Tables(0).Rows(1).Item("Code") = "{Course}"
        ds.Tables(0).Rows(2).Item("Code") = "{Division}"

        For j As Integer = 0 To 3
            ' Gives Code1 an empty string in all four rows, so no cell in that column is left
            ' DBNull.
            ds.Tables(0).Rows(j).Item("Code1") = ""
        Next
    End Sub
    Private Sub refreshForm()
        strFileName = ""
        ' Checking rbtMasters before initGrid means the reset grid is always built in the
        ' installment layout.
        rbtMasters.Checked = True
        rbtNewUpload.Checked = True
        initGrid()
        setCombo()
        pnlCustom.Visible = False
        chkCustomSelectAll.Checked = False
        ' Clears the custom selection held for each of the three filter levels.
        contentDelete(clscustomarray.Section)
        contentDelete(clscustomarray.Course)
        contentDelete(clscustomarray.Division)
        headerchkBox.Checked = False
        chkFine.Visible = False
    End Sub

    Private Sub initGrid()
        dgvUploadData.Rows.Clear()
        dgvUploadData.Columns.Clear()

        dgvUploadData.ColumnHeadersDefaultCellStyle.Font = New Font("Microsoft Sans Serif", 9.75F, FontStyle.Bold)
        With dgvUploadData
            ' The headers, width weights and aligned columns differ by mode, so the whole layout
            ' is rebuilt on each call.
            If rbtMasters.Checked = True Then
                uDgdfillHeader(dgvUploadData, New String() {"Id", "Sl.No.", "Installment", "", "", "", ""})
                uDgdSetColumnWidthAuto(dgvUploadData, New Double() {0, 1, 10, 0, 0, 0, 0})
                udgdColumnAlign(dgvUploadData, DataGridViewContentAlignment.BottomLeft, New Integer() {2})
            ElseIf rbtFeesSchedule.Checked Or rbtBusSchedule.Checked = True Then
                uDgdfillHeader(dgvUploadData, New String() {"Id", "Sl.No", "Admission No.", "Class No.", "Name", "Division", ""})
                uDgdSetColumnWidthAuto(dgvUploadData, New Double() {0, 2, 4, 3, 8, 5, 0})
                udgdColumnAlign(dgvUploadData, DataGridViewContentAlignment.BottomLeft, New Integer() {1, 3, 4, 5, 6})
                'Column Without Header
                Dim newCheckboxColumn As New DataGridViewCheckBoxColumn()
                newCheckboxColumn.Name = "checkBoxColumn"

                ' Inserting at cxStdSelect shifts the later columns right; addCheckBoxToGrid uses
                ' the same index to find the header it overlays.
                dgvUploadData.Columns.Insert(cxStdSelect, newCheckboxColumn)

                newCheckboxColumn.HeaderText = ""
                ' Runs after the insert, so the display rectangle it reads belongs to the new
                ' checkbox column.
                addCheckBoxToGrid()
                headerchkBox.Visible = True
            End If
            .RowHeadersVisible = False
            .AllowUserToResizeColumns = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeRows = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            ' These indexes exist in both layouts, since each has at least seven columns.
            .Columns(1).Frozen = True
            .Columns(1).Frozen = True
            .Columns(2).Frozen = True
            .Columns(2).Frozen = True
            .Columns(4).Frozen = True
            .Columns(5).Frozen = True
            .Columns(6).Frozen = True
            .Columns(1).ReadOnly = True
            .Columns(1).ReadOnly = True
            .Columns(2).ReadOnly = True
            .Columns(4).ReadOnly = True
            .Columns(5).ReadOnly = True
            .Columns(6).ReadOnly = True
            .Columns(3).ReadOnly = True

            ' Comes after the read-only block, so this later assignment wins and column 2 stays
            ' editable.
            .Columns(2).ReadOnly = False


        End With

        udgdColumnAlign(dgvUploadData, DataGridViewContentAlignment.MiddleCenter, {1, 1})
        udgdColumnNotSortable(dgvUploadData, {1, 2, 1, 2, 3, 4, 5, 6})
    End Sub

    Private Sub addCheckBoxToGrid()
        ' Get the position of the header cell for the checkbox column
        Dim headerCell As Rectangle = dgvUploadData.GetCellDisplayRectangle(cxStdSelect, -1, True)

        ' Set the size of the checkbox
        headerchkBox.Size = New Size(18, 18)
        ' Row index -1 gives the header cell; shifting 42 right and 2 down places the 18x18 box,
        ' e.g. a header at (100, 0) puts the box at (142, 2).
        headerCell.Offset(42, 2)
        ' Set the location of the checkbox
        headerchkBox.Location = headerCell.Location

        ' Add the checkbox to the DataGridView's control collection
        dgvUploadData.Controls.Add(headerchkBox)
        ' Add event handler for header checkbox click
        RemoveHandler headerchkBox.Click, AddressOf HeaderCheckBox_Clicked
        ' Removing the handler first keeps repeated initGrid calls from attaching it again, which
        ' would run the loop several times per click.
        AddHandler headerchkBox.Click, AddressOf HeaderCheckBox_Clicked
    End Sub
    ''' <summary>
    ''' EndEdit commits any pending cell edit first, so that edit cannot overwrite the value set
    ''' here.
    ''' </summary>
    Private Sub HeaderCheckBox_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        ' End current edit to ensure the checkbox value is updated
        Me.dgvUploadData.EndEdit()

        ' Set the checkbox status from the header checkbox for all rows
        For Each row As DataGridViewRow In dgvUploadData.Rows
            ' Copies the header box's state into the checkBoxColumn cell of every row.
            TryCast(row.Cells.Item("checkBoxColumn"), DataGridViewCheckBoxCell).Value = headerchkBox.Checked
        Next
    End Sub
    Private Sub setCombo()
        'Section / Course / Division is Enabled only for Fee / Bus Schedule Sync
        If rbtBusSchedule.Checked Or rbtFeesSchedule.Checked Then
            ' The three filters and chkFine are usable only in the schedule modes.
            uEnableControls(True, cboSection, cboCourse, cboDivision, chkFine)
        Else
            uEnableControls(False, cboSection, cboCourse, cboDivision, chkFine)

        End If
        If rbtMasters.Checked Then
            headerchkBox.Visible = False
        End If
        cboSection.DataSource = Nothing
        ' Selecting All and clearing Tag means fillCourse below sees no custom list and loads
        ' every course.
        cboSection.SelectedItem = gCnstAll
        cboSection.Tag = ""
        ucboFillBySort("SectionID", "Description", "Sections", cboSection, conSchool, True, True, False, False, False, "2", "Asc", "SlOrder", Nothing)

        cboCourse.DataSource = Nothing
        ucboFillBySort("CourseID", "Description", "Courses", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)

        cboDivision.DataSource = Nothing
        ucboFillBySort("DivisionID", "Description", "Divisions", cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "SlOrder", Nothing)

        ' Refills courses from the current section choice, and through fillDivision refills
        ' divisions too.
        fillCourse()
        cboCourse.SelectedValue = gCnstAll
        cboCourse.Tag = ""

    End Sub
    Private Sub fillSection()
        cboSection.DataSource = Nothing
        cboSection.Items.Clear()

        ' The condition 1=2 is never true, so no Sections rows are selected.
        ucboFillBySort("SectionID", "Description", "Sections WHERE 1=2", cboSection, conSchool, True, True, False, False, False, "2", "Asc", "SlOrder", Nothing)

        fillCourse()

    End Sub
    Private Sub fillCourse()
        cboCourse.DataSource = Nothing
        cboCourse.Items.Clear()

        ' Three cases: All loads every course; Custom uses the comma-separated ids in Tag, e.g.
        ' Tag "3,5" gives "SectionID IN (3,5)"; otherwise the single selected id is used.
        If cboSection.SelectedValue <> gCnstAll Then
            If cboSection.SelectedValue = gCnstCustom Then
                ucboFillBySort("CourseID", "Description", "Courses where SectionID IN (" & cboSection.Tag & ")", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
            Else
                ucboFillBySort("CourseID", "Description", "Courses where SectionID =" & cboSection.SelectedValue, cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
            End If
        Else
            ucboFillBySort("CourseID", "Description", "Courses", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
        End If
        ' Clears Tag so a previous custom course list does not carry into the next fill.
        cboCourse.Tag = ""
        fillDivision()
    End Sub
    Private Sub fillDivision()
        cboDivision.DataSource = Nothing
        cboDivision.Items.Clear()
        ' A chosen course filters divisions directly; with All courses, the section choice is
        ' applied through a join instead.
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then
                ucboFillBySort("DivisionID", "Description", "Divisions WHERE CourseID IN (" & cboCourse.Tag & ")", cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "", Nothing)
            Else
                ucboFillBySort("DivisionID", "Description", "Divisions WHERE CourseID = " & cboCourse.SelectedValue, cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "", Nothing)
            End If
        Else
            If cboSection.SelectedValue <> gCnstAll Then
                If cboSection.SelectedValue = gCnstCustom Then
                    ' Divisions reach sections only through Courses.CourseID, and Description is
                    ' qualified because both joined tables have that column.
                    ucboFillBySort("DivisionID", "Divisions.Description", "Divisions INNER JOIN Courses ON Divisions.CourseID = Courses.CourseID WHERE SectionID IN (" & cboSection.Tag & ")", cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "", Nothing)
                Else
                    ucboFillBySort("DivisionID", "Divisions.Description", "Divisions INNER JOIN Courses ON Divisions.CourseID = Courses.CourseID WHERE SectionID = " & cboSection.SelectedValue, cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "", Nothing)
                End If
            Else

                ucboFillBySort("DivisionID", "Divisions.Description", "Divisions INNER JOIN Courses ON Divisions.CourseID = Courses.CourseID", cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "", Nothing)
            End If
        End If

        cboDivision.Tag = ""
    End Sub
    Private Sub btnView_Click(sender As Object, e As EventArgs) Handles btnView.Click
        Try
            If isViewable() Then
                Cursor = Cursors.WaitCursor
                ' Rebuilds the grid so its layout matches the current mode before view fills it.
                initGrid()
                headerchkBox.Checked = False
                view()

                Cursor = Cursors.Default
                ' Checked after the cursor is reset, so the message appears with the normal
                ' cursor.
                If dgvUploadData.Rows.Count <= 0 Then
                    uMsgE("No data to view")
                End If
            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")

        End Try
    End Sub

End Class
