' Lets the user pick students by section, course and division, works out each one's attendance up
' to a chosen date, and uploads the ticked students' figures as a JSON file through UploadData
' from the imported online library. The three cascading combo boxes keep comma-joined id lists in
' their Tag properties. view() splices these lists into SQL to list students and fill the grid
' with working, absent and present days. Upload needs a prior view (isValidUpload), writes the
' JSON from the ticked grid rows with per-month breakdowns, sends it, and on success flags those
' students in the Students table so the next new-upload view leaves them out. A Custom combo
' choice opens a checklist panel whose ticked ids are saved in dsCustom and re-ticked when the
' panel is reopened.
Imports telviLioOnline
Imports System.IO
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Data.OleDb

''' <summary>
''' All state lives in form fields, so the combo Tags, dsCustom and the upload flags must be kept in
''' step by the handlers below.
''' </summary>
Public Class frmUploadAttendance

    ''' <summary>
    ''' Local folder the JSON file is written to. upload() sets it per installation id before
    ''' calling generate_Json_Attendance, which reads it.
    ''' </summary>
    Dim uploadFolder As String

    ''' <summary>
    ''' Name of the JSON file last generated. generate_Json_Attendance builds it and
    ''' uploadtoeSSOnline passes it to UploadData as fileName.
    ''' </summary>
    Dim strFileName As String
    Dim strBaseAddress As String
    Dim strBucketName As String
    ''' <summary>
    ''' Response text from the last upload attempt, shown by showFailedMessage when UploadSchoolData
    ''' reports zero rows.
    ''' </summary>
    Dim strOnlineResponse As String

    Dim errMessage As String
    ''' <summary>
    ''' Grid column positions after initGrid inserts the checkbox column at position 2. The header
    ''' list has 11 columns, and the insert moves Admission No. from 2 to 3 and the blank last
    ''' column to 11.
    ''' </summary>
    Const cxAdmissionNo As Byte = 0
    Const cxSlNo As Byte = 1
    Const cxSelect As Byte = 2
    Const cxAdmissionNoActual As Byte = 3
    Const cxClassNo As Byte = 4
    Const cxName As Byte = 5
    Const cxDivision As Byte = 6
    Const cxTotal As Byte = 7
    Const cxAbsent As Byte = 8
    Const cxPresent As Byte = 9
    Const cxPerc As Byte = 10
    ''' <summary>
    ''' Comma-joined admission numbers written to the JSON file, e.g. "101,205"; updateStudents
    ''' splits it to flag those students after a successful upload.
    ''' </summary>
    Dim strStudentId As String

    Dim custControl As ComboBox
    ''' <summary>
    ''' Holds one row per combo level (Name, Condition, Id) with the ids last confirmed in the
    ''' custom checklist; listCheck reads it back to re-tick items.
    ''' </summary>
    Dim dsCustom As New DataSet
    Dim ds As New DataSet
    Dim clscustomarray As New clsCustomArray
    ''' <summary>
    ''' Checkbox placed over the select column's header; clicking it ticks or clears every grid row.
    ''' </summary>
    Dim headerchkBox As New CheckBox
    ''' <summary>
    ''' Ids ticked in the custom checklist. collectCheckedIds resizes it, and only the first Index
    ''' entries are meaningful.
    ''' </summary>
    Dim checkedIds(50) As Integer
    Dim Index As Integer
    ''' <summary>
    ''' Combo whose custom panel is open; btnCustomOK_Click and btnCustomCancel_Click act on it.
    ''' </summary>
    Dim ctrl As ComboBox
    ''' <summary>
    ''' Level of the open custom panel (the Section, Course or Division value of clscustomarray),
    ''' used to pick which saved list to replace.
    ''' </summary>
    Dim cmbString As String
    ''' <summary>
    ''' Ids from the saved list of the level being shown, used by listCheck to re-tick items.
    ''' </summary>
    Dim arrayId As Array
    Public dt As New DataTable
    ''' <summary>
    ''' Comma-joined ids confirmed for each level's Custom choice; getSectionId, getCourseId and
    ''' getDivisionId copy them into the combo's Tag.
    ''' </summary>
    Dim customSectionId As String
    Dim customCourseId As String
    Dim customDivisionId As String
    ''' <summary>
    ''' Set to 1 while lstCustom_ItemCheck changes the select-all box itself, so
    ''' chkCustomSelectAll_CheckedChanged does not then tick or clear the whole list.
    ''' </summary>
    Dim chkLod As Integer
    ''' <summary>
    ''' True only after view() has put a student with recorded working days in the grid;
    ''' btnView_Click and refreshForm reset it, and upload() checks it.
    ''' </summary>
    Dim isValidUpload As Boolean
    ''' <summary>
    ''' Set by generate_Json_Attendance once any month with working days is written; upload() sends
    ''' the file only when it is True.
    ''' </summary>
    Dim isJsonGenerated As Boolean = False
    ''' <summary>
    ''' Errors during setup go to errorTrap instead of stopping the form, and the wait cursor is
    ''' restored on both paths.
    ''' </summary>
    Private Sub frmUploadAttendance_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Cursor = Cursors.WaitCursor
            init()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Order matters: initForm loads settings and the section list, and customok must create
    ''' dsCustom's table before refreshForm calls contentDelete on it. refreshForm then builds the
    ''' grid and resets the combos.
    ''' </summary>
    Private Sub init()
        showTitleIcon(Me)
        initForm()
        customok()
        listLoad()
        refreshForm()
        dsColAdd()
        rbtNewUpload.Checked = True
    End Sub
    Private Sub initForm()
        ' Connection settings come from getParams against conReg; isViewable refuses to show data
        ' while any of them is empty.
        txtInstllationId.Text = getParams("INSTALLATION-ID", conReg, Nothing)
        txteSSSchoolId.Text = geSSSchoolId
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg, Nothing)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg, Nothing)
        cboSection.DataSource = Nothing
        ucboFillBySort("SectionID", "Description", "Sections", cboSection, conSchool, True, True, False, False, False, "2", "Asc", "SlOrder", Nothing)
        ' Attendance is taken as of the day before the transaction date by default.
        dtpAttendance.Value = DateAdd("d", -1, gTranDate)
    End Sub
    ''' <summary>
    ''' Creates the table that contentDelete, customAdd, listCheck and btnCustomCancel_Click all
    ''' reach as Tables(0).
    ''' </summary>
    Private Sub customok()
        dsCustom.Clear()
        dsCustom.Tables.Add()
        dsCustom.Tables(0).Columns.Add("Name")
        dsCustom.Tables(0).Columns.Add("Condition")
        dsCustom.Tables(0).Columns.Add("Id")
    End Sub
    ''' <summary>
    ''' Column 1 has width 0, so the id stays hidden but can still be read through SubItems(1);
    ''' column 0 holds only the checkbox.
    ''' </summary>
    Private Sub listLoad()
        lstCustom.Columns.Clear()
        lstCustom.CheckBoxes = True
        lstCustom.Columns.Add("Select", 18)
        lstCustom.Columns.Add("Id", 0)
        lstCustom.Columns.Add("Name", 180)
        lstCustom.GridLines = False
        lstCustom.MultiSelect = False
        lstCustom.FullRowSelect = True
        lstCustom.HeaderStyle = ColumnHeaderStyle.None
    End Sub
    Private Sub dsColAdd()
        ds.Tables.Clear()
        ds.Tables.Add()
        ds.Tables(0).Columns.Add("Code")
        ds.Tables(0).Columns.Add("Code1")
        content()
    End Sub
    ''' <summary>
    ''' Adds four rows but names only three codes; every Code1 is set to an empty string.
    ''' </summary>
    Private Sub content()
        For i = 0 To 3 Step 1
            ds.Tables(0).Rows.Add()
        Next
        ds.Tables(0).Rows(0).Item("Code") = "{Section}"
        ds.Tables(0).Rows(1).Item("Code") = "{Course}"
        ds.Tables(0).Rows(2).Item("Code") = "{Division}"

        For i = 0 To 3 Step 1
            ds.Tables(0).Rows(i).Item("Code1") = ""
        Next
    End Sub
    ''' <summary>
    ''' Returns the form to its starting state: empty grid, combos at All, saved custom lists for
    ''' all three levels dropped, and both upload flags cleared, so uploading needs a new View.
    ''' </summary>
    Private Sub refreshForm()
        strFileName = ""
        If dgvToUploadAttendance.Rows.Count > 0 Then
            dgvToUploadAttendance.Rows.Clear()
            dgvToUploadAttendance.Columns.Clear()
        End If
        initGrid()
        setCombo()
        pnlCustom.Visible = False
        chkCustomSelectAll.Checked = False
        contentDelete(clscustomarray.Section)
        contentDelete(clscustomarray.Course)
        contentDelete(clscustomarray.Division)
        isValidUpload = False

        dtpAttendance.Value = DateAdd("d", -1, gTranDate)
        isJsonGenerated = False
    End Sub
    ''' <summary>
    ''' Removes every saved custom row whose Name is the given level; AcceptChanges afterwards
    ''' commits the deletions.
    ''' </summary>
    Private Sub contentDelete(Name As String)
        Dim ro As Integer
        If dsCustom.Tables(0).Rows.Count > 0 Then
            For ro = 0 To dsCustom.Tables(0).Rows.Count - 1 Step 1
                If dsCustom.Tables(0).Rows(ro).Item("Name") = Name Then
                    dsCustom.Tables(0).Rows(ro).Delete()
                End If
            Next
            dsCustom.AcceptChanges()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the grid from nothing on every call. It runs after each filter change, so rows
    ''' listed under earlier filters can't be uploaded under new ones.
    ''' </summary>
    Private Sub initGrid()
        dgvToUploadAttendance.Rows.Clear()
        dgvToUploadAttendance.Columns.Clear()
        dgvToUploadAttendance.ColumnHeadersDefaultCellStyle.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
        ' This header list is given before the checkbox column exists, so the indexes in the next
        ' few calls are pre-insert positions; the cx constants refer to positions after the
        ' insert.
        uDgdfillHeader(dgvToUploadAttendance, {"Id", "Sl.No.", "Admission No.", "Class No.", "Name", "Division", "Total", "Absent", "Present", "%", ""})
        ' Relative widths; the zero entries hide the Id column and the trailing blank column.
        uDgdSetColumnWidthAuto(dgvToUploadAttendance, {0, 0.5, 0.8, 0.8, 1.8, 0.5, 0.5, 0.5, 0.5, 0.9, 0})
        udgdColumnAlign(dgvToUploadAttendance, DataGridViewContentAlignment.MiddleLeft, {4})
        udgdColumnAlign(dgvToUploadAttendance, DataGridViewContentAlignment.MiddleCenter, {1, 2, 3, 5, 6, 7, 8, 9})
        udgdColumnNotSortable(dgvToUploadAttendance, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10})
        With dgvToUploadAttendance
            .RowHeadersVisible = False
            .AllowUserToResizeColumns = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeRows = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            Dim checkBoxmark As New DataGridViewCheckBoxColumn
            checkBoxmark.Name = "checkBoxColumn"
            checkBoxmark.HeaderText = ""
            ' headerchkBox is one control reused across rebuilds; this only re-places it and
            ' re-wires its handler.
            addCheckBoxToGrid()
            headerchkBox.Visible = True
            ' Inserting at cxSelect shifts every later column right by one, which is what the cx
            ' constants assume.
            dgvToUploadAttendance.Columns.Insert(cxSelect, checkBoxmark)
            dgvToUploadAttendance.Columns(cxSelect).Width = 50
            .Columns(cxSlNo).ReadOnly = True
            .Columns(cxSelect).Frozen = True
            .Columns(cxAdmissionNoActual).ReadOnly = True
            .Columns(cxClassNo).ReadOnly = True
            .Columns(cxName).ReadOnly = True
            .Columns(cxDivision).ReadOnly = True
            .Columns(cxTotal).ReadOnly = True
            .Columns(cxAbsent).ReadOnly = True
            .Columns(cxPresent).ReadOnly = True
            .Columns(cxPerc).ReadOnly = True
        End With
    End Sub
    Private Sub addCheckBoxToGrid()
        Dim rect As Rectangle
        ' Row -1 is the header row, so this is the header cell of the select column; the offset of
        ' 18 right and 3 down positions the 18x18 box.
        rect = dgvToUploadAttendance.GetCellDisplayRectangle(cxSelect, -1, True)
        headerchkBox.Size = New Size(18, 18)
        rect.Offset(18, 3)
        headerchkBox.Location = rect.Location
        dgvToUploadAttendance.Controls.Add(headerchkBox)
        ' Removing first keeps exactly one Click handler attached, since initGrid, and so this
        ' method, runs many times.
        RemoveHandler headerchkBox.Click, AddressOf HeaderCheckBox_Clicked
        AddHandler headerchkBox.Click, AddressOf HeaderCheckBox_Clicked
    End Sub
    Private Sub HeaderCheckBox_Clicked(sender As Object, e As EventArgs)
        ' Commits any cell edit in progress first, so a half-edited checkbox cell takes the
        ' header's value too.
        dgvToUploadAttendance.EndEdit()
        For Each r As DataGridViewRow In dgvToUploadAttendance.Rows
            TryCast(r.Cells("checkBoxColumn"), DataGridViewCheckBoxCell).Value = headerchkBox.Checked
        Next
    End Sub
    ''' <summary>
    ''' Puts all three combos back to All and clears their Tag id lists; fillSection reloads
    ''' sections and cascades to courses and divisions.
    ''' </summary>
    Private Sub setCombo()
        cboSection.SelectedItem = gCnstAll
        cboSection.Tag = ""
        cboCourse.DataSource = Nothing
        fillSection()
        cboCourse.SelectedValue = gCnstAll
        cboCourse.Tag = ""
        cboDivision.SelectedValue = gCnstAll
        cboDivision.Tag = ""
    End Sub
    Private Sub fillSection()
        cboSection.DataSource = Nothing
        cboSection.Items.Clear()
        ucboFillBySort("SectionID", "Description", "Sections", cboSection, conSchool, True, True, False, False, False, "2", "Asc", "SlOrder", Nothing)
        fillCourse()
    End Sub
    ''' <summary>
    ''' Courses are limited by the section choice: the Tag id list for Custom, the single selected
    ''' id otherwise, or every course for All. It ends by refilling divisions so the chain stays
    ''' consistent.
    ''' </summary>
    Private Sub fillCourse()
        cboCourse.DataSource = Nothing
        cboCourse.Items.Clear()
        If cboSection.SelectedValue <> (gCnstAll) Then
            If cboSection.SelectedValue = (gCnstCustom) Then
                ucboFillBySort("CourseID", "Description", "Courses WHERE SectionID IN (" & cboSection.Tag & ")", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
            Else
                ucboFillBySort("CourseID", "Description", "Courses WHERE SectionID = " & cboSection.SelectedValue, cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
            End If
        Else
            ucboFillBySort("CourseID", "Description", "Courses", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
        End If
        cboCourse.Tag = ""
        fillDivision()
    End Sub
    ''' <summary>
    ''' Divisions follow the course choice when it isn't All. Otherwise they fall back to the
    ''' section choice through a join on Courses, and to every division when both are All.
    ''' </summary>
    Private Sub fillDivision()
        cboDivision.DataSource = Nothing
        cboDivision.Items.Clear()
        If cboCourse.SelectedValue <> (gCnstAll) Then
            If cboCourse.SelectedValue = (gCnstCustom) Then
                ucboFillBySort("DivisionID", "Description", "Divisions WHERE CourseID IN (" & cboCourse.Tag & ")", cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "", Nothing)
            Else
                ucboFillBySort("DivisionID", "Description", "Divisions WHERE CourseID = " & cboCourse.SelectedValue, cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "", Nothing)
            End If
        ElseIf cboSection.SelectedValue <> (gCnstAll) Then
            If cboSection.SelectedValue = (gCnstCustom) Then
                ucboFillBySort("DivisionID", "Divisions.Description", "Divisions INNER JOIN Courses ON Divisions.CourseID = Courses.CourseID WHERE SectionID IN (" & cboSection.Tag & ")", cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "", Nothing)
            Else
                ucboFillBySort("DivisionID", "Divisions.Description", "Divisions INNER JOIN Courses ON Divisions.CourseID = Courses.CourseID WHERE SectionID = " & cboSection.SelectedValue, cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "", Nothing)
            End If
        Else
            ucboFillBySort("DivisionID", "Divisions.Description", "Divisions INNER JOIN Courses ON Divisions.CourseID = Courses.CourseID", cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "", Nothing)
        End If
        cboDivision.Tag = ""
    End Sub
    ''' <summary>
    ''' Clearing isValidUpload first means an upload needs the view that follows; view() sets it
    ''' again only when it adds a row with working days.
    ''' </summary>
    Private Sub btnView_Click(sender As Object, e As EventArgs) Handles btnView.Click
        isValidUpload = False
        Try
            If isViewable() Then
                Me.Cursor = Cursors.WaitCursor
                view()
                Me.Cursor = Cursors.Default
                If dgvToUploadAttendance.Rows.Count > 0 Then
                Else
                    uMsgI("No Data")
                End If
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' The return value starts as True; the first missing setting, checked in this order, is
    ''' reported and makes it False.
    ''' </summary>
    Private Function isViewable() As Boolean
        isViewable = True
        If txtInstllationId.Text = "" Then
            uMsgE("Set Installation Id")
            isViewable = False
        ElseIf txteSSSchoolId.Text = "" Then
            uMsgE("Set telviLio School Id")
            isViewable = False
        ElseIf strBaseAddress = "" Then
            uMsgE("Set telviLio Base Address ")
            isViewable = False
        ElseIf strBucketName = "" Then
            uMsgE("Set telviLio Bucket Name")
            isViewable = False
        End If
    End Function
    ''' <summary>
    ''' Lists students already sent online, filtered by the combos. For each one it counts the
    ''' working days of the student's division and the student's absent days up to the as-on date,
    ''' then fills a grid row. Students whose division has no recorded days are left out.
    ''' </summary>
    Private Sub view()
        Dim stDate As String = "01/" + Format(dtpAttendance.Value, "MMM/yyyy")
        ' Only students with IsInsertedTELVILIOOnline set are listed.
        Dim strQuery As String = "SELECT Students.AdmissionNo, Students.Name, Students.AdmissionNoActual,  Divisions.Description, Divisions.DivisionId,Students.ClassNo  FROM (Students " &
                                            " INNER JOIN Courses ON Students.CourseId = Courses.CourseId) INNER JOIN Divisions ON Students.DivisionId = Divisions.DivisionId  WHERE Students.IsInsertedTELVILIOOnline Is NOT NULL"
        ' New Upload lists students whose attendance flag is still empty; Re-upload lists those
        ' that updateStudents has already flagged.
        If rbtNewUpload.Checked Then
            strQuery += " AND Students.IsAttendanceInsertedTELVILIOOnline Is Null"
        Else
            strQuery += " AND Students.IsAttendanceInsertedTELVILIOOnline Is Not Null"
        End If
        ' A Custom choice splices the Tag id list into an IN clause; any other value is a single
        ' id.
        If cboSection.SelectedValue <> gCnstAll Then
            If cboSection.SelectedValue = (gCnstCustom) Then
                strQuery += " AND Courses.SectionID IN (" & cboSection.Tag & ")"
            Else
                strQuery += " AND Courses.SectionID = " & cboSection.SelectedValue
            End If
        End If
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = (gCnstCustom) Then
                strQuery += " AND Students.CourseID IN (" & cboCourse.Tag & ")"
            Else
                strQuery += " AND Students.CourseID = " & cboCourse.SelectedValue
            End If
        End If
        If cboDivision.SelectedValue <> gCnstAll Then
            If cboDivision.SelectedValue = (gCnstCustom) Then
                strQuery += " AND Students.DivisionId IN (" & cboDivision.Tag & ")"
            ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstBlank) Then
                strQuery += " AND (Students.DivisionId is Null OR Students.DivisionId = 0)"
            ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstNonBlank) Then
                strQuery += " AND (Students.DivisionId is not Null AND Students.DivisionId <> 0)"
            Else
                strQuery += " AND Students.DivisionId = " & cboDivision.SelectedValue
            End If
        End If
        ' Sorting by course order, division order, class number and name sets the Sl.No. sequence.
        strQuery += " ORDER BY Courses.CourseOrder, Divisions.SlOrder, Students.ClassNo, Students.Name"
        Dim dttable As DataTable
        dttable = getDataTable(strQuery, Nothing, Nothing)
        Dim recno As Long
        Dim i As Long
        dgvToUploadAttendance.Rows.Clear()
        Dim othersDt As DataTable
        Dim strOthers As String
        Dim othersAbsentDt As DataTable
        Dim strAbsentOthers As String
        Dim AbsentPer As String
        ' recno counts grid rows written and i counts students read; they differ once a student is
        ' skipped.
        While i < dttable.Rows.Count
            ' Counts attendance-master dates per division, up to and including the as-on date;
            ' each master row counts as one working day of that division.
            strOthers = " SELECT StudentAttendanceMaster.DivisionId, Count(StudentAttendanceMaster.AttDate) AS CountOfAttDate " _
                      & " FROM Sections INNER JOIN (Courses INNER JOIN (Divisions INNER JOIN StudentAttendanceMaster ON " _
                      & " Divisions.DivisionId = StudentAttendanceMaster.DivisionId) ON (Courses.CourseId = Divisions.CourseId) AND (Courses.CourseID = Divisions.CourseID)) ON (Sections.SectionID = Courses.SectionID) AND (Sections.SectionId = Courses.SectionId)" _
                      & "WHERE  StudentAttendanceMaster.AttDate <= " & sqlDate(dtpAttendance.Value, True)

            If cboDivision.SelectedValue <> gCnstAll Then
                If cboDivision.SelectedValue = (gCnstCustom) Then
                    strOthers += " AND StudentAttendanceMaster.DivisionId IN (" & cboDivision.Tag & ")"
                ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstBlank) Then
                    strOthers += " AND (StudentAttendanceMaster.DivisionId is Null OR StudentAttendanceMaster.DivisionId = 0)"
                ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstNonBlank) Then
                    strOthers += " AND (StudentAttendanceMaster.DivisionId is not Null AND StudentAttendanceMaster.DivisionId <> 0)"
                Else
                    strOthers += " AND StudentAttendanceMaster.DivisionId = " & cboDivision.SelectedValue
                End If
            End If
            strOthers += " GROUP BY StudentAttendanceMaster.DivisionId "
            othersDt = getDataTable(strOthers, Nothing, Nothing)

            ' In this SQL each comparison ForNoon='A' or AfterNoon='A' yields -1 when true and 0
            ' otherwise; negated, summed over both sessions and halved, it gives absent days.
            ' Example: three days absent in the forenoon only plus one day absent in both sessions
            ' give (3+2)/2 = 2.5.
            strAbsentOthers = " SELECT Sum(-(StudentAttendanceDetails.ForNoon='A')+(-(StudentAttendanceDetails.AfterNoon='A')))/2 AS AbsentDays, StudentAttendanceDetails.AdmissionNo, StudentAttendanceMaster.DivisionId " _
                     & " FROM StudentAttendanceMaster INNER JOIN StudentAttendanceDetails ON StudentAttendanceMaster.AttendanceId = StudentAttendanceDetails.AttendanceId WHERE  StudentAttendanceMaster.AttDate <= " & sqlDate(dtpAttendance.Value, True)

            If cboDivision.SelectedValue <> gCnstAll Then
                If cboDivision.SelectedValue = (gCnstCustom) Then
                    strAbsentOthers += " AND StudentAttendanceMaster.DivisionId IN (" & cboDivision.Tag & ")"
                ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstBlank) Then
                    strAbsentOthers += " AND (StudentAttendanceMaster.DivisionId is Null OR StudentAttendanceMaster.DivisionId = 0)"
                ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstNonBlank) Then
                    strAbsentOthers += " AND (StudentAttendanceMaster.DivisionId is not Null AND StudentAttendanceMaster.DivisionId <> 0)"
                Else
                    strAbsentOthers += " AND StudentAttendanceMaster.DivisionId = " & cboDivision.SelectedValue
                End If
            End If
            strAbsentOthers += " GROUP BY StudentAttendanceDetails.AdmissionNo,  StudentAttendanceMaster.DivisionId"
            othersAbsentDt = getDataTable(strAbsentOthers, Nothing, Nothing)

            Dim dv As DataView
            ' Keeps only the count for this student's division. othersDt is replaced by the
            ' filtered copy and is queried afresh on the next pass.
            dv = othersDt.DefaultView
            dv.RowFilter = "DivisionId = " & dttable.Rows(i).Item("DivisionId")
            othersDt = dv.ToTable

            If othersDt.Rows.Count > 0 Then
                ' A student whose division has no working days up to the date gets no grid row.
                If othersDt.Rows(0).Item("CountOfAttDate") > 0 Then
                    ' The grid was cleared above, so a new row is appended for each student that
                    ' gets one.
                    If recno >= dgvToUploadAttendance.Rows.Count Then
                        dgvToUploadAttendance.Rows.Add()
                    End If
                    With dgvToUploadAttendance
                        .Rows(recno).Cells(cxSlNo).Value = recno + 1
                        ' The hidden Id column holds Students.AdmissionNo, which later queries and
                        ' the JSON use; the visible Admission No. column shows AdmissionNoActual.
                        .Rows(recno).Cells(cxAdmissionNo).Value = dttable.Rows(i).Item("AdmissionNo")
                        .Rows(recno).Cells(cxAdmissionNoActual).Value = dttable.Rows(i).Item("AdmissionNoActual")
                        .Rows(recno).Cells(cxClassNo).Value = uNullStr(dttable.Rows(i).Item("ClassNo"), "")
                        .Rows(recno).Cells(cxDivision).Value = uNullStr(dttable.Rows(i).Item("Description"))
                        .Rows(recno).Cells(cxName).Value = uNullStr(dttable.Rows(i).Item("Name"))
                        If othersDt.Rows.Count > 0 Then
                            .Rows(recno).Cells(cxTotal).Value = othersDt.Rows(0).Item("CountOfAttDate")
                            isValidUpload = True
                        Else
                            .Rows(recno).Cells(cxTotal).Value = "0"
                        End If
                        Dim dv1 As DataView
                        dv1 = othersAbsentDt.DefaultView
                        dv1.RowFilter = " DivisionId = " & dttable.Rows(i).Item("DivisionId")
                        dv1.RowFilter = "AdmissionNo = " & dttable.Rows(i).Item("AdmissionNo")
                        othersAbsentDt = dv1.ToTable
                        ' No detail rows for the student means zero absences.
                        If othersAbsentDt.Rows.Count > 0 Then
                            .Rows(recno).Cells(cxAbsent).Value = othersAbsentDt.Rows(0).Item("AbsentDays")
                        Else
                            .Rows(recno).Cells(cxAbsent).Value = "0"
                        End If
                        ' Present = Total - Absent, e.g. 20 working days with 2.5 absent give
                        ' 17.5.
                        .Rows(recno).Cells(cxPresent).Value = .Rows(recno).Cells(cxTotal).Value - .Rows(recno).Cells(cxAbsent).Value
                        ' Despite its name, AbsentPer holds the present percentage: 17.5 of 20
                        ' gives 87.5.
                        AbsentPer = (100 * Val(.Rows(recno).Cells(cxPresent).Value)) / (Val(.Rows(recno).Cells(cxTotal).Value))
                        ' A 0/0 double division gives NaN; its string form is replaced by 0 before
                        ' rounding to two decimals.
                        AbsentPer = IIf(AbsentPer = "NaN", 0, AbsentPer)
                        AbsentPer = Math.Round(CDbl(AbsentPer), 2)
                        .Rows(recno).Cells(cxPerc).Value = AbsentPer
                    End With
                    recno = recno + 1
                End If
            End If
            i = i + 1
        End While
        ' A fresh list starts with no row ticked, so the header box is cleared to match.
        headerchkBox.Checked = False
    End Sub
    Private Function removeQuo(ByVal strTag As String) As String

        Dim str As String

        str = Replace(strTag, "'", "")
        removeQuo = Strings.Left(str, Len(str) - 1)

    End Function
    ''' <summary>
    ''' When the stored authentication setting equals the fixed value that upload() saves on
    ''' success, the upload runs at once; otherwise the login dialog opens modally. Either way the
    ''' login form is given this form's name first.
    ''' </summary>
    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Try
            If isUploadable() Then
                If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
                    frmUserLogin.strFormName = Me.Name
                    upload()
                Else
                    frmUserLogin.strFormName = Me.Name
                    frmUserLogin.BringToFront()
                    frmUserLogin.ShowDialog()
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Public, so it can be started from outside this form. It repeats isUploadable, generates the
    ''' JSON, sends it, and on success flags the sent students, stores the authentication setting
    ''' and re-runs view(). For New Upload the flagged students then drop out of the grid.
    ''' </summary>
    Public Function upload()
        Try
            Dim strFileAction As String
            strFileName = ""
            strOnlineResponse = ""
            ' CreateDirectory does nothing when the folder already exists, so each installation id
            ' reuses one folder.
            My.Computer.FileSystem.CreateDirectory("C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\")
            uploadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\"
            If isUploadable() Then
                ' False here means there has been no View with working days since the last reset,
                ' which is reported as No Data.
                If isValidUpload Then
                    Me.Cursor = Cursors.WaitCursor
                    ' The action key tells the server whether these records are a first upload or
                    ' a replacement.
                    If rbtNewUpload.Checked Then
                        strFileAction = "ATTENDANCE_INSERT"
                    Else
                        strFileAction = "ATTENDANCE_UPDATE"
                    End If
                    generate_Json_Attendance()
                    If isJsonGenerated Then
                        ' Reset so that a later upload needs a newly generated file.
                        isJsonGenerated = False
                        If uploadtoeSSOnline(strFileAction) Then
                            updateStudents()
                            Me.Cursor = Cursors.Default
                            ' Stores the same fixed value that btnUpload_Click compares against,
                            ' so later uploads skip the login dialog.
                            UpdateParams("z†‰‰|z‹")
                            uMsgI("Uploaded Successfully")
                            btnUpload.Enabled = True
                            startTimer()
                            view()
                        Else
                            Me.Cursor = Cursors.Default
                            showFailedMessage(strOnlineResponse)
                        End If
                    Else
                        uMsgI("No Data")
                        Me.Cursor = Cursors.Default
                        frmUserLogin.Close()
                    End If
                Else
                    uMsgI("No Data")
                    Me.Cursor = Cursors.Default
                    frmUserLogin.Close()
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Me.Cursor = Cursors.Default
        End Try
    End Function
    ''' <summary>
    ''' Hands the file name and connection settings to UploadData and reports success when
    ''' UploadSchoolData returns a non-zero count; the response text is kept for the failure
    ''' message. CInt throws on a non-numeric installation id, and upload()'s handler catches it.
    ''' </summary>
    Private Function uploadtoeSSOnline(ByVal fileActionKey As String) As Boolean
        Dim upData As New telviLioOnline.UploadData
        Dim rowEff As Integer
        upData.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        upData.installationId = CInt(txtInstllationId.Text)
        upData.academicYear = gAcademicYearDesc
        upData.baseAddress = strBaseAddress
        upData.bucketName = strBucketName
        upData.fileActionKey = fileActionKey
        upData.fileName = strFileName
        upData.password = isAuthenticatedUser
        rowEff = upData.UploadSchoolData()
        strOnlineResponse = upData.onlineResponse
        upData = Nothing
        uploadtoeSSOnline = IIf(rowEff = 0, False, True)
    End Function
    ''' <summary>
    ''' Returns False, the default, unless the grid has rows, the first row has an admission number
    ''' and at least one row is ticked.
    ''' </summary>
    Private Function isUploadable() As Boolean
        With dgvToUploadAttendance
            If dgvToUploadAttendance.Rows.Count > 0 Then
                If dgvToUploadAttendance.Rows(0).Cells(cxAdmissionNo).Value.ToString = "" Then
                    uMsgI("No Data")
                ElseIf Not isSelected() Then
                    uMsgE("Select any one of the data")
                Else
                    isUploadable = True
                End If
            Else
                uMsgI("No Data")
                isUploadable = False
            End If
        End With
    End Function
    ''' <summary>
    ''' Scans rows until the first blank admission number and returns True at the first ticked one;
    ''' otherwise it returns the default False.
    ''' </summary>
    Private Function isSelected() As Boolean
        Dim recno As Long
        With dgvToUploadAttendance
            For recno = 0 To .Rows.Count - 1 Step 1
                If .Rows(recno).Cells(cxAdmissionNo).Value.ToString = "" Then Exit For
                If .Rows(recno).Cells(cxSelect).Value = True Then
                    isSelected = True
                    Exit Function
                End If
            Next
        End With
    End Function
    ''' <summary>
    ''' Writes one JSON object per ticked student with attendance in their division: totals from the
    ''' grid, then a MonthlyDetails array with one object per month that has working days. Print
    ''' adds no line breaks, so the pieces join into one text. Separators go before each element
    ''' except the first, tracked by isFirst and isFirstMonth.
    ''' </summary>
    Private Sub generate_Json_Attendance()
        ' The random part ranges from 1 to 100000000, e.g. installation 7 could give
        ' 7_attendance4821.json.
        strFileName = txtInstllationId.Text & "_attendance" & Int(100000000.0 * Rnd() + 1) & ".json"
        strStudentId = ""
        Dim recno As Long
        Dim filenum As Integer
        Dim i As Long
        Dim k As Long
        Dim othersDt As DataTable
        Dim strOthers As String
        Dim strNoon As String
        Dim strAfterNoon As String
        Dim monthlyAbsentCount As Single
        Dim monthlyTotalCount As Single
        Dim monthlyPresentCount As Single
        Dim monthlyAbsentPercentage As Single
        Dim monthFirstAttDate As String
        Dim MonthLastAttDate As String
        Dim isFirst As Boolean = True
        Dim MonthNumber As Integer
        Dim minFirstAttDate As String
        Dim currentMonthDate As Date
        filenum = FreeFile()
        ' OpenMode.Output creates or overwrites the file in the folder that upload() set
        ' beforehand.
        FileOpen(filenum, uploadFolder & strFileName, OpenMode.Output)
        Print(filenum, "[")
        With dgvToUploadAttendance
            For recno = 0 To .Rows.Count - 1 Step 1
                ' A blank admission number marks the end of the data rows.
                If .Rows(recno).Cells(cxAdmissionNo).Value.ToString = "" Then Exit For
                Dim admissionNo As Long = .Rows(recno).Cells(cxAdmissionNo).Value
                If dgvToUploadAttendance.Rows(recno).Cells(cxSelect).Value = True Then
                    If strStudentId <> "" Then
                        strStudentId += ","
                    End If
                    strStudentId &= .Rows(recno).Cells(cxAdmissionNo).Value
                    ' Finds the earliest attendance date of the student's division up to the as-on
                    ' date; the monthly breakdown starts from it.
                    strOthers = " SELECT StudentAttendanceMaster.DivisionId, Min(StudentAttendanceMaster.AttDate) AS MinOfAttDate, Students.AdmissionNo " _
                     & " FROM (Sections INNER JOIN ((Courses INNER JOIN Divisions ON (Courses.CourseId = Divisions.CourseId) AND (Courses.CourseID = Divisions.CourseID)) INNER JOIN " _
                     & " StudentAttendanceMaster ON Divisions.DivisionId = StudentAttendanceMaster.DivisionId) ON (Sections.SectionID = Courses.SectionID) AND (Sections.SectionId = Courses.SectionId)) INNER JOIN Students ON (Divisions.DivisionId = Students.DivisionId) AND (Divisions.DivisionID = Students.DivisionID) AND (Courses.CourseID = Students.CourseID)" _
                     & "WHERE  StudentAttendanceMaster.AttDate <= " & sqlDate(dtpAttendance.Value, True)

                    If cboDivision.SelectedValue <> gCnstAll Then
                        If cboDivision.SelectedValue = (gCnstCustom) Then
                            strOthers += " AND StudentAttendanceMaster.DivisionId IN (" & cboDivision.Tag & ")"
                        ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstBlank) Then
                            strOthers += " AND (StudentAttendanceMaster.DivisionId is Null OR StudentAttendanceMaster.DivisionId = 0)"
                        ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstNonBlank) Then
                            strOthers += " AND (StudentAttendanceMaster.DivisionId is not Null AND Students.DivisionId <> 0)"
                        Else
                            strOthers += " AND StudentAttendanceMaster.DivisionId = " & cboDivision.SelectedValue
                        End If
                    End If
                    ' Restricting to this admission number leaves at most one row per division.
                    strOthers += " AND Students.AdmissionNo = " & admissionNo & " GROUP BY StudentAttendanceMaster.DivisionId , Students.AdmissionNo"
                    othersDt = getDataTable(strOthers, Nothing, Nothing)
                    ' A student without any such attendance is not written and not added to the
                    ' flagged set's JSON.
                    If othersDt.Rows.Count > 0 Then
                        ' Closes the previous student's object before this one opens.
                        If Not isFirst Then
                            Print(filenum, "},")
                        End If
                        If othersDt.Rows.Count > 0 Then
                            Dim divId As Long = CLng(othersDt.Rows(k).Item("DivisionId").ToString)
                            Dim dv As DataView
                            dv = othersDt.DefaultView
                            dv.RowFilter = " DivisionId = " & divId
                            othersDt = dv.ToTable
                            If othersDt.Rows.Count > 0 Then
                                minFirstAttDate = othersDt.Rows(0).Item("MinOfAttDate")
                            End If
                        End If
                        isFirst = False
                        Print(filenum, "{")
                        ' OfflineStudentId joins the installation id text and the admission number
                        ' with no separator, e.g. installation 12 and admission 345 give 12345.
                        Print(filenum, """OfflineStudentId"":" & txtInstllationId.Text & .Rows(recno).Cells(cxAdmissionNo).Value.ToString & ",")
                        Print(filenum, """AsOnDate"":""" & Format(dtpAttendance.Value, "yyyy-MM-dd") & """,")
                        ' Totals are copied from the grid exactly as view() computed them.
                        Print(filenum, """WorkDays"":" & .Rows(recno).Cells(cxTotal).Value.ToString & ",")
                        Print(filenum, """PresentDays"":" & .Rows(recno).Cells(cxPresent).Value.ToString & ",")
                        Print(filenum, """AbsentDays""" & ":" & .Rows(recno).Cells(cxAbsent).Value & ",")
                        Print(filenum, """Percentage"":" & .Rows(recno).Cells(cxPerc).Value.ToString & ",")
                        Print(filenum, """MonthlyDetails"":")
                        Print(filenum, "[")
                        Dim isFirstMonth As Boolean = True
                        ' Months are walked from the earliest attendance date up to the as-on
                        ' date.
                        currentMonthDate = CDate(minFirstAttDate)
                        MonthNumber = 1
                        While currentMonthDate <= dtpAttendance.Value
                            ' The 1st of the month; uLastDateFromaDate builds its date the same way.
                            monthFirstAttDate = DateSerial(Year(currentMonthDate), Month(currentMonthDate), 1)
                            ' Each month runs from its 1st to its last day, cut short at the as-on
                            ' date in the final month.
                            MonthLastAttDate = CDate(uLastDateFromaDate(currentMonthDate))
                            If CDate(MonthLastAttDate) > dtpAttendance.Value Then
                                MonthLastAttDate = dtpAttendance.Value
                            End If
                            ' Working days and absences for this month alone; the percentage below
                            ' is 0 when there are no working days, which avoids dividing by zero.
                            monthlyTotalCount = totalEntered(monthFirstAttDate, MonthLastAttDate, .Rows(recno).Cells(cxAdmissionNo).Value.ToString)
                            monthlyAbsentCount = totalAbsent(monthFirstAttDate, MonthLastAttDate, .Rows(recno).Cells(cxAdmissionNo).Value.ToString)
                            monthlyPresentCount = monthlyTotalCount - monthlyAbsentCount
                            monthlyAbsentPercentage = If(monthlyTotalCount <> 0, (100 * monthlyPresentCount) / (monthlyTotalCount), 0)
                            ' A month without working days is skipped entirely, separator
                            ' included.
                            If monthlyTotalCount <> 0 Then
                                If isFirstMonth = False Then
                                    Print(filenum, ",")
                                End If
                                Print(filenum, "{")
                                Print(filenum, """Month"":""" & Format(currentMonthDate, "MMMM") & """,")
                                Print(filenum, """WorkDays"": " & monthlyTotalCount & ", ")
                                Print(filenum, """PresentDays"":" & monthlyPresentCount & ",")
                                Print(filenum, """AbsentDays"":" & monthlyAbsentCount & ",")
                                ' A comma follows Percentage only when an AbsentDetails array
                                ' follows. With working days present, a value strictly between 0
                                ' and 100 implies some absence and 100 implies none; 0 with
                                ' absences is handled just below.
                                If monthlyAbsentPercentage <> 0 And monthlyAbsentPercentage <> 100 Then
                                    Print(filenum, """Percentage"":" & monthlyAbsentPercentage & ",")
                                Else
                                    Print(filenum, """Percentage"":" & monthlyAbsentPercentage & "")
                                End If
                                If monthlyAbsentPercentage = 0 And monthlyAbsentPercentage <> 100 And monthlyAbsentCount <> 0 Then
                                    Print(filenum, ",")
                                End If
                                ' Any written month marks the file as worth uploading.
                                isJsonGenerated = True
                                ' AbsentDetails is opened only when the month has absences,
                                ' matching the closing bracket written after the loop.
                                If monthlyAbsentCount <> 0 Then
                                    Print(filenum, """AbsentDetails"":")
                                    Print(filenum, "[")
                                End If
                                Dim fromDate As Date = CDate(monthFirstAttDate)
                                Dim ToDate As Date = CDate(MonthLastAttDate)
                                ' Lists every attendance record of the student in the month, in
                                ' date order, with both session marks, not only the absent days.
                                strOthers = "SELECT StudentAttendanceMaster.AttDate, StudentAttendanceDetails.AfterNoon, StudentAttendanceDetails.ForNoon,StudentAttendanceDetails.AdmissionNo, StudentAttendanceMaster.DivisionId " _
                     & " FROM StudentAttendanceMaster INNER JOIN StudentAttendanceDetails ON " _
                     & " StudentAttendanceMaster.AttendanceId = StudentAttendanceDetails.AttendanceId " _
                     & " WHERE  StudentAttendanceMaster.AttDate BETWEEN " & sqlDate(fromDate, True) & " AND " & sqlDate(ToDate, True) & " AND StudentAttendanceDetails.AdmissionNo = " & admissionNo & " ORDER BY StudentAttendanceMaster.AttDate"
                                othersDt = getDataTable(strOthers, Nothing, Nothing)
                                i = 0
                                While i < othersDt.Rows.Count
                                    ' Formatting and then parsing again drops any time part of
                                    ' AttDate.
                                    Dim date1 As Date = CDate(Format(othersDt.Rows(i).Item("AttDate"), "yyyy-MM-dd"))
                                    strAfterNoon = uNullStr(othersDt.Rows(i).Item("AfterNoon"))
                                    strNoon = uNullStr(othersDt.Rows(i).Item("ForNoon"))
                                    Print(filenum, "{")
                                    Print(filenum, """Day"":""" & Format(date1, "yyyy-MM-dd") & """,")
                                    Print(filenum, """Forenoon"":""" & strNoon & """,")
                                    Print(filenum, """Afternoon"":""" & strAfterNoon & """")
                                    i = i + 1
                                    ' A comma goes between day objects and none after the last.
                                    If othersDt.Rows.Count > i Then
                                        Print(filenum, "},")
                                    Else
                                        Print(filenum, "}")
                                    End If
                                End While
                            End If
                            ' The day after the month's last date is the 1st of the next month, so
                            ' each pass covers one calendar month.
                            currentMonthDate = DateAdd("d", 1, MonthLastAttDate)
                            MonthNumber = MonthNumber + 1
                            ' Closes AbsentDetails when it was opened for this month.
                            If monthlyAbsentCount <> 0 Then
                                Print(filenum, "]")
                            End If
                            If monthlyTotalCount <> 0 Then
                                isFirstMonth = False
                                If currentMonthDate <= dtpAttendance.Value Then
                                    Print(filenum, "}")
                                Else
                                    Print(filenum, "}")
                                End If

                            End If
                        End While
                        isFirstMonth = True
                        ' Closes MonthlyDetails; the student object itself is closed by the next
                        ' student's "}," or by the final "}".
                        Print(filenum, "]")
                    End If
                End If
            Next
        End With
        ' Closes the last student's object and the outer array.
        Print(filenum, "}")
        Print(filenum, "]")
        FileClose(filenum)
    End Sub
    ''' <summary>
    ''' Counts StudentAttendanceMaster rows between the two dates, inclusive, for the division the
    ''' student is in now, found through the join on Students.
    ''' </summary>
    Private Function totalEntered(ByVal fromDate As Date, ByVal ToDate As Date, ByVal Admno As Long) As Integer
        Dim dtTable As DataTable
        Dim sql As String
        sql = "SELECT AttendanceId FROM StudentAttendanceMaster INNER JOIN Students " _
            & " ON  StudentAttendanceMaster.DivisionId=Students.DivisionId WHERE AdmissionNo = " & Admno & " AND StudentAttendanceMaster.AttDate Between " & sqlDate(fromDate, True) & " AND " & sqlDate(ToDate, True)
        dtTable = getDataTable(sql, Nothing, Nothing)
        If dtTable.Rows.Count < 0 Then
            totalEntered = 0
        Else
            totalEntered = dtTable.Rows.Count
        End If
    End Function
    ''' <summary>
    ''' Same half-day absence sum as in view(), limited to one student and a date range. It returns
    ''' the sum as text, or 0 when the student has no records in the range.
    ''' </summary>
    Private Function totalAbsent(ByVal fromDate As Date, ByVal ToDate As Date, ByVal Admno As Long) As String
        Dim dtTable As DataTable
        Dim sql As String
        sql = " SELECT Sum(-(StudentAttendanceDetails.ForNoon='A')+(-(StudentAttendanceDetails.AfterNoon='A')))/2 AS AbsentDays, StudentAttendanceDetails.AdmissionNo " _
                     & " FROM StudentAttendanceMaster INNER JOIN StudentAttendanceDetails ON StudentAttendanceMaster.AttendanceId = StudentAttendanceDetails.AttendanceId " _
                     & " WHERE  StudentAttendanceMaster.AttDate BETWEEN " & sqlDate(fromDate, True) & " AND " & sqlDate(ToDate, True) & " AND StudentAttendanceDetails.AdmissionNo = " & Admno & " GROUP BY StudentAttendanceDetails.AdmissionNo"
        dtTable = getDataTable(sql, Nothing, Nothing)
        If dtTable.Rows.Count > 0 Then
            totalAbsent = dtTable.Rows(0).Item("AbsentDays").ToString
        Else
            totalAbsent = 0
        End If
    End Function
    ''' <summary>
    ''' Finds the month's last day by taking its 1st, adding one month and stepping back a day: any
    ''' day in a 30-day month gives the 30th, and February gives the 28th or 29th as the year
    ''' requires.
    ''' </summary>
    Private Function uLastDateFromaDate(ByVal dt As String) As String
        Dim dte As String
        Dim month As Integer
        Dim year As Integer
        month = DatePart("m", dt)
        year = DatePart("yyyy", dt)
        dte = DateAdd("m", 1, DateSerial(year, month, 1))
        dte = DateAdd("d", -1, dte)
        uLastDateFromaDate = dte
    End Function
    ''' <summary>
    ''' Flags every uploaded student with one parameterized UPDATE. Each id in strStudentId gets a
    ''' "?" placeholder and a parameter in the same order, since OleDb binds parameters by position;
    ''' "101,205" gives IN (?,?).
    ''' </summary>
    Private Sub updateStudents()
        Dim sql As String
        Dim cmd As New OleDbCommand("", conSchool)
        Dim placeHolders As String = ""
        For Each studentId As String In Split(strStudentId, ",")
            If placeHolders <> "" Then placeHolders += ","
            placeHolders += "?"
            cmd.Parameters.AddWithValue("?", CLng(studentId))
        Next
        sql = "UPDATE Students SET IsAttendanceInsertedTELVILIOOnline = 'Y' WHERE AdmissionNo IN (" + placeHolders + ")"
        cmd.CommandText = sql
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub
    ''' <summary>
    ''' Resets the grid and combos, then reloads the settings and the section list.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            refreshForm()
            initForm()
            rbtNewUpload.Select()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Dispose()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Acts only on changes the user makes while this combo has focus, so index changes raised
    ''' while combos are refilled in code are ignored. Custom opens the checklist and drops the
    ''' saved lists for this level and those below. Any other choice rebuilds the Tag id lists and
    ''' refills the lower combos in order, and the grid is rebuilt either way.
    ''' </summary>
    Private Sub cboSection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSection.SelectedIndexChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = cboSection.Name Then
                    ' gCnstSelect and empty values are ignored.
                    If cboSection.SelectedValue <> gCnstSelect And cboSection.SelectedValue <> Nothing Then
                        ctrl = CType(cboSection, System.Windows.Forms.ComboBox)
                        If cboSection.SelectedValue = gCnstCustom Then
                            chkCustomSelectAll.Checked = False
                            listCheck(clscustomarray.Section, cboSection)
                            showSelectCustom(cboSection)
                            cmbString = clscustomarray.Section
                            contentDelete(clscustomarray.Section)
                            contentDelete(clscustomarray.Course)
                            contentDelete(clscustomarray.Division)
                            cboSection.Focus()
                        Else
                            If Not IsNothing(arrayId) Then
                                Array.Clear(arrayId, 0, arrayId.Length)
                            End If
                            pnlCustom.Visible = False
                            uEnableControls(True, dgvToUploadAttendance, cboCourse, cboDivision, cboSection, btnView, btnUpload, rbtNewUpload, rbtReupload, btnRefresh, dtpAttendance)
                            contentDelete(clscustomarray.Section)
                            contentDelete(clscustomarray.Course)
                            contentDelete(clscustomarray.Division)
                            ' Each Tag is computed right after its combo is filled, because the
                            ' next fill reads it.
                            getSectionId()
                            fillCourse()
                            getCourseId()
                            fillDivision()
                            getDivisionId()
                        End If
                        initGrid()
                        dt.Clear()
                    End If
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    Private Sub controlChange(ByVal ctl As Control, ByVal ctlName As String, Optional ByVal showMore As Boolean = False, Optional ByVal isShowCustom As Boolean = False, Optional ByVal strBoundColumn As String = "", Optional ByVal strlistField As String = "", Optional ByVal strTable As String = "")

        Try
            If ctl.Visible Then
                If Me.ActiveControl.Name = ctlName Then
                    Me.Cursor = Cursors.WaitCursor
                    initGrid()
                    ctrl = CType(Me.ActiveControl, System.Windows.Forms.ComboBox)
                    If isShowCustom Then
                        showSelectCustom(ctl)
                    End If
                    Me.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try

    End Sub
    ''' <summary>
    ''' Shows the checklist panel just below the given combo and disables the other controls until
    ''' OK or Cancel. The combo's coordinates are relative to gbTop, so the group box position is
    ''' added.
    ''' </summary>
    Private Sub showSelectCustom(ByVal cbo As ComboBox)
        pnlCustom.Visible = True
        ' Syncs the select-all box with the ticks listCheck has just restored.
        checkCustomSelection()
        If ctrl.Name = cboSection.Name Then
            uEnableControls(False, dgvToUploadAttendance, cboCourse, cboDivision, cboSection, btnView, btnUpload, rbtNewUpload, rbtReupload, btnRefresh, dtpAttendance)
        ElseIf ctrl.Name = cboCourse.Name Then
            uEnableControls(False, dgvToUploadAttendance, cboCourse, cboDivision, cboSection, btnView, btnUpload, rbtNewUpload, rbtReupload, btnRefresh, dtpAttendance)
        ElseIf ctrl.Name = cboDivision.Name Then
            uEnableControls(False, dgvToUploadAttendance, cboCourse, cboDivision, cboSection, btnView, btnUpload, rbtNewUpload, rbtReupload, btnRefresh, dtpAttendance)
        End If

        pnlCustom.Focus()

        pnlCustom.Location = New Point(cbo.Left + gbTop.Left, cbo.Top + cbo.Height + gbTop.Top)
        pnlCustom.BringToFront()
    End Sub
    ''' <summary>
    ''' Copies the ids of ticked entries into checkedIds and counts them in Index. checkedIds is first
    ''' sized to the list.
    ''' </summary>
    Private Sub collectCheckedIds()
        ReDim checkedIds(lstCustom.Items.Count - 1)
        Array.Clear(checkedIds, 0, checkedIds.Length)
        Index = 0
        For i = 0 To lstCustom.Items.Count - 1 Step 1
            If lstCustom.Items(i).Checked Then
                ' SubItems(1) holds the id that listCheck stored; the text is converted to Integer
                ' on assignment.
                checkedIds(Index) = lstCustom.Items(i).SubItems(1).Text
                Index = Index + 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' With at least one tick, the new list replaces the saved one for the panel's level and the
    ''' lower combos are refilled from the new ids. With none, the combo falls back to All and its
    ''' saved list is dropped. If select-all is ticked the combo is set to Custom. The panel then
    ''' closes and the controls are enabled again.
    ''' </summary>
    Private Sub btnCustomOK_Click(sender As Object, e As EventArgs) Handles btnCustomOK.Click
        Try
            collectCheckedIds()
            If Index > 0 Then
                If cmbString = clscustomarray.Section Then
                    contentDelete(clscustomarray.Section)
                    customAdd(clscustomarray.Section, checkedIds)
                    getSectionId()
                    fillCourse()
                ElseIf cmbString = clscustomarray.Course Then
                    contentDelete(clscustomarray.Course)
                    customAdd(clscustomarray.Course, checkedIds)
                    getCourseId()
                    fillDivision()
                ElseIf cmbString = clscustomarray.Division Then
                    contentDelete(clscustomarray.Division)
                    customAdd(clscustomarray.Division, checkedIds)
                    getDivisionId()
                End If

            Else
                ctrl.SelectedValue = gCnstAll
                If cmbString = clscustomarray.Section Then
                    contentDelete(clscustomarray.Section)
                    getSectionId()
                    fillCourse()
                ElseIf cmbString = clscustomarray.Course Then
                    contentDelete(clscustomarray.Course)
                    getCourseId()
                    fillDivision()
                ElseIf cmbString = clscustomarray.Division Then
                    contentDelete(clscustomarray.Division)
                    getDivisionId()
                End If
            End If
            If chkCustomSelectAll.Checked Then
                ctrl.SelectedValue = gCnstCustom
                If cmbString = clscustomarray.Section Then
                    getCourseId()
                    fillCourse()
                ElseIf cmbString = clscustomarray.Course Then
                    getCourseId()
                    fillDivision()
                ElseIf cmbString = clscustomarray.Division Then
                    getDivisionId()
                End If
            End If
            ctrl.Focus()
            pnlCustom.Visible = False
            If ctrl.Name = cboSection.Name Then
                uEnableControls(True, dgvToUploadAttendance, cboCourse, cboDivision, cboSection, btnView, btnUpload, rbtNewUpload, rbtReupload, btnRefresh, dtpAttendance)
            ElseIf ctrl.Name = cboCourse.Name Then
                uEnableControls(True, dgvToUploadAttendance, cboCourse, cboDivision, cboSection, btnView, btnUpload, rbtNewUpload, rbtReupload, btnRefresh, dtpAttendance)
            ElseIf ctrl.Name = cboDivision.Name Then
                uEnableControls(True, dgvToUploadAttendance, cboCourse, cboDivision, cboSection, btnView, btnUpload, rbtNewUpload, rbtReupload, btnRefresh, dtpAttendance)
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as the section handler one level down: Custom drops the saved course and
    ''' division lists, and other choices recompute all three Tags and refill divisions.
    ''' </summary>
    Private Sub cboCourse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCourse.SelectedIndexChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = cboCourse.Name Then
                    If cboCourse.SelectedValue <> gCnstSelect And cboCourse.SelectedValue <> Nothing Then
                        ctrl = cboCourse
                        If cboCourse.SelectedValue = gCnstCustom Then
                            chkCustomSelectAll.Checked = False
                            listCheck(clscustomarray.Course, cboCourse)
                            showSelectCustom(cboCourse)
                            cmbString = clscustomarray.Course
                            contentDelete(clscustomarray.Course)
                            contentDelete(clscustomarray.Division)
                            cboCourse.Focus()

                        Else
                            If Not IsNothing(arrayId) Then
                                Array.Clear(arrayId, 0, arrayId.Length)
                            End If
                            pnlCustom.Visible = False
                            uEnableControls(True, dgvToUploadAttendance, cboCourse, cboDivision, cboSection, btnView, btnUpload, rbtNewUpload, rbtReupload, btnRefresh, dtpAttendance)
                            contentDelete(clscustomarray.Course)
                            contentDelete(clscustomarray.Division)
                            getSectionId()
                            getCourseId()
                            fillDivision()
                            getDivisionId()
                        End If
                        initGrid()
                        dt.Clear()
                    End If
                    headerchkBox.Checked = False
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Lowest level, so nothing below is refilled; Custom keeps the saved division list, which
    ''' listCheck uses to re-tick items.
    ''' </summary>
    Private Sub cboDivision_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDivision.SelectedIndexChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = cboDivision.Name Then
                    If cboDivision.SelectedValue <> gCnstSelect And cboDivision.SelectedValue <> Nothing Then
                        ctrl = cboDivision
                        If cboDivision.SelectedValue = gCnstCustom Then
                            chkCustomSelectAll.Checked = False
                            listCheck(clscustomarray.Division, cboDivision)
                            showSelectCustom(cboDivision)
                            cmbString = clscustomarray.Division
                            cboDivision.Focus()

                        Else
                            If Not IsNothing(arrayId) Then
                                Array.Clear(arrayId, 0, arrayId.Length)
                            End If
                            pnlCustom.Visible = False
                            uEnableControls(True, dgvToUploadAttendance, cboCourse, cboDivision, cboSection, btnView, btnUpload, rbtNewUpload, rbtReupload, btnRefresh, dtpAttendance)
                            contentDelete(clscustomarray.Division)
                            getSectionId()
                            getCourseId()
                            getDivisionId()
                        End If
                        initGrid()
                        dt.Clear()
                    End If
                End If
                headerchkBox.Checked = False
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the checklist from the combo's entries, using item column 0 as id and column 1 as
    ''' text, then re-ticks the ids saved for the given level.
    ''' </summary>
    Private Sub listCheck(ByVal Name As String, ByVal cbo As ComboBox)
        Dim k As Integer
        If Not IsNothing(arrayId) Then
            Array.Clear(arrayId, 0, arrayId.Length)
        End If
        lstCustom.Items.Clear()
        If cbo.Name = cboSection.Name Then
            ' Starting at index 2, the first two combo entries are not offered as choices.
            For i = 2 To cbo.Items.Count - 1 Step 1
                Dim itm1 As New ListViewItem
                itm1.SubItems.Add(cbo.Items(i)(0))
                itm1.SubItems.Add(cbo.Items(i)(1))
                lstCustom.Items.Add(itm1)
            Next
        ElseIf cbo.Name = cboCourse.Name Then
            For i = 2 To cbo.Items.Count - 1 Step 1
                Dim itm1 As New ListViewItem
                itm1.SubItems.Add(cbo.Items(i)(0))
                itm1.SubItems.Add(cbo.Items(i)(1))
                lstCustom.Items.Add(itm1)
            Next
        ElseIf cbo.Name = cboDivision.Name Then
            For i = 2 To cbo.Items.Count - 1 Step 1
                Dim itm1 As New ListViewItem
                itm1.SubItems.Add(cbo.Items(i)(0))
                itm1.SubItems.Add(cbo.Items(i)(1))
                lstCustom.Items.Add(itm1)
            Next
        End If

        ' If more than one row matches the level, the last one wins.
        For k = 0 To dsCustom.Tables(0).Rows.Count - 1 Step 1
            If dsCustom.Tables(0).Rows(k)("Name") = Name Then
                arrayId = Split(dsCustom.Tables(0).Rows(k)("Id"), ",")
            End If
        Next
        If Not IsNothing(arrayId) Then
            For k = 0 To arrayId.Length - 1 Step 1
                For k1 = 0 To lstCustom.Items.Count - 1 Step 1
                    If arrayId(k) = lstCustom.Items(k1).SubItems(1).Text Then
                        lstCustom.Items(k1).Checked = True
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sets the Tag used in IN clauses. For All it joins every entry from index 1 with ", ", e.g.
    ''' ids 3, 5 and 8 give "3, 5, 8". For Custom it uses the confirmed list, and otherwise the
    ''' single selected id.
    ''' </summary>
    Private Sub getCourseId()
        cboCourse.Tag = ""
        If cboCourse.SelectedValue = gCnstAll Then
            ' Starting at 1 leaves entry 0 out of the list.
            For i = 1 To cboCourse.Items.Count - 1 Step 1
                If i = 1 Then
                    Dim rowv As DataRowView = cboCourse.Items(i)
                    cboCourse.Tag = rowv("Id").ToString
                Else
                    Dim rowv As DataRowView = cboCourse.Items(i)
                    cboCourse.Tag += ", " + rowv("Id").ToString

                End If
            Next
        ElseIf cboCourse.SelectedValue = gCnstCustom Then
            cboCourse.Tag = customCourseId
        Else

            cboCourse.Tag = cboCourse.SelectedValue
        End If
    End Sub
    ''' <summary>
    ''' Same rules as getCourseId, applied to the section combo.
    ''' </summary>
    Private Sub getSectionId()
        cboSection.Tag = ""
        If cboSection.SelectedValue = gCnstAll Then
            For i = 1 To cboSection.Items.Count - 1 Step 1
                If i = 1 Then
                    Dim rowv As DataRowView = cboSection.Items(i)
                    cboSection.Tag = rowv("Id").ToString
                Else
                    Dim rowv As DataRowView = cboSection.Items(i)
                    cboSection.Tag += ", " + rowv("Id").ToString

                End If
            Next
        ElseIf cboSection.SelectedValue = gCnstCustom Then
            cboSection.Tag = customSectionId
        Else

            cboSection.Tag = cboSection.SelectedValue
        End If
    End Sub
    ''' <summary>
    ''' Closes the panel without saving. If no saved list exists for the panel's level, the combo
    ''' returns to All; a list saved by an earlier OK stays in place.
    ''' </summary>
    Private Sub btnCustomCancel_Click(sender As Object, e As EventArgs) Handles btnCustomCancel.Click
        Dim i As Integer
        Dim ro As Integer
        pnlCustom.Visible = False
        uEnableControls(True, dgvToUploadAttendance, cboCourse, cboDivision, cboSection, btnView, btnUpload, rbtNewUpload, rbtReupload, btnRefresh, dtpAttendance)
        If dsCustom.Tables(0).Rows.Count > 0 Then
            For ro = 0 To dsCustom.Tables(0).Rows.Count - 1 Step 1
                ' Column 0 is Name, the level a saved row belongs to.
                If dsCustom.Tables(0).Rows(ro).Item(0) = cmbString Then
                    i = 1
                End If
            Next
        End If
        If i = 0 Then
            ctrl.Focus()

            If cmbString = clscustomarray.Section Then
                If ctrl.SelectedIndex = -1 Then
                    contentDelete(clscustomarray.Section)
                End If
            ElseIf cmbString = clscustomarray.Course Then
                If ctrl.SelectedIndex = -1 Then
                    contentDelete(clscustomarray.Course)
                End If
            ElseIf cmbString = clscustomarray.Division Then
                If ctrl.SelectedIndex = -1 Then
                    contentDelete(clscustomarray.Division)
                End If
            End If
            ctrl.SelectedValue = gCnstAll
        End If
        chkCustomSelectAll.Checked = False
    End Sub
    ''' <summary>
    ''' Same rules as getCourseId, applied to the division combo.
    ''' </summary>
    Private Sub getDivisionId()
        cboDivision.Tag = ""
        If cboDivision.SelectedValue = gCnstAll Then
            For i = 1 To cboDivision.Items.Count - 1 Step 1
                If i = 1 Then
                    Dim rowv As DataRowView = cboDivision.Items(i)
                    cboDivision.Tag = rowv("Id").ToString
                Else
                    Dim rowv As DataRowView = cboDivision.Items(i)
                    cboDivision.Tag += ", " + rowv("Id").ToString

                End If
            Next
        ElseIf cboDivision.SelectedValue = gCnstCustom Then

            cboDivision.Tag = customDivisionId
        Else
            cboDivision.Tag = cboDivision.SelectedValue
        End If
    End Sub
    ''' <summary>
    ''' Joins the first Index ids into the level's custom id field (ticks 4 and 7 give "4,7") and
    ''' builds a condition such as Name IN(4,7). It then appends a row to dsCustom; callers first
    ''' remove the level's old row with contentDelete.
    ''' </summary>
    Private Sub customAdd(Name As String, value() As Integer)
        Dim lastInc As Integer
        Dim i As Integer
        Dim strValue As String
        dsCustom.AcceptChanges()
        If cmbString = clscustomarray.Division Then
            For i = 0 To Index - 1 Step 1
                If i = 0 Then
                    customDivisionId = value(i)
                Else
                    customDivisionId = customDivisionId & "," & value(i)
                End If
            Next
            strValue = Name & " IN(" & customDivisionId & ") "
        ElseIf cmbString = clscustomarray.Course Then
            For i = 0 To Index - 1 Step 1
                If i = 0 Then
                    customCourseId = value(i)
                Else
                    customCourseId = customCourseId & "," & value(i)
                End If
            Next
            strValue = Name & " IN(" & customCourseId & ") "
        ElseIf cmbString = clscustomarray.Section Then
            For i = 0 To Index - 1 Step 1
                If i = 0 Then
                    customSectionId = value(i)
                Else
                    customSectionId = customSectionId & "," & value(i)
                End If
            Next
            strValue = Name & " IN(" & customSectionId & ") "
        End If

        lastInc = dsCustom.Tables(0).Rows.Count
        dsCustom.Tables(0).Rows.Add()
        dsCustom.Tables(0).Rows(lastInc).Item("Name") = Name
        dsCustom.Tables(0).Rows(lastInc).Item("Condition") = strValue
        If cmbString = clscustomarray.Course Then
            dsCustom.Tables(0).Rows(lastInc).Item("Id") = customCourseId
        ElseIf cmbString = clscustomarray.Division Then
            dsCustom.Tables(0).Rows(lastInc).Item("Id") = customDivisionId
        ElseIf cmbString = clscustomarray.Section Then
            dsCustom.Tables(0).Rows(lastInc).Item("Id") = customSectionId
        End If

    End Sub
    ''' <summary>
    ''' Ticks or clears every list item only when the user clicks the box itself and chkLod is 0.
    ''' </summary>
    Private Sub chkCustomSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkCustomSelectAll.CheckedChanged
        Dim i As Integer
        Try

            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = chkCustomSelectAll.Name Then
                    If chkLod = 0 Then
                        If chkCustomSelectAll.Checked Then
                            For i = 0 To lstCustom.Items.Count - 1 Step 1
                                lstCustom.Items(i).Checked = True
                            Next
                        Else
                            For i = 0 To lstCustom.Items.Count - 1 Step 1
                                lstCustom.Items(i).Checked = False
                            Next
                        End If
                    End If
                End If
            End If
            chkLod = 0

        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Empties the grid and hides the header box; initGrid shows the box again.
    ''' </summary>
    Private Sub refreshGrid()
        dgvToUploadAttendance.Rows.Clear()
        dgvToUploadAttendance.Columns.Clear()
        headerchkBox.Visible = False
    End Sub
    ''' <summary>
    ''' Switching mode discards the listed rows, so a list viewed in one mode can't be sent with the
    ''' other mode's action key.
    ''' </summary>
    Private Sub rbtNewUpload_CheckedChanged(sender As Object, e As EventArgs) Handles rbtNewUpload.CheckedChanged
        Me.Cursor = Cursors.WaitCursor
        refreshGrid()
        initGrid()
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub rbtReupload_CheckedChanged(sender As Object, e As EventArgs) Handles rbtReupload.CheckedChanged
        Me.Cursor = Cursors.WaitCursor
        refreshGrid()
        initGrid()
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Select-all shows whether every item is ticked; with an empty list it is hidden and unticked.
    ''' </summary>
    Private Sub checkCustomSelection()
        Dim isChecked As Boolean = True
        For i = 0 To lstCustom.Items.Count - 1 Step 1
            If lstCustom.Items(i).Checked = False Then
                isChecked = False
                Exit For
            End If
        Next
        chkCustomSelectAll.Visible = True
        If lstCustom.Items.Count = 0 Then
            isChecked = False
            chkCustomSelectAll.Visible = False
        End If
        chkCustomSelectAll.Checked = isChecked
    End Sub
    ''' <summary>
    ''' Keeps the header box in step with row ticks: it counts ticked rows other than the clicked
    ''' one, then adds the clicked cell's new value. With 5 rows and 4 others ticked, ticking the
    ''' fifth makes 5, equal to the row count, so the header is ticked; unticking any row clears it.
    ''' </summary>
    Private Sub dgvToUploadAttendance_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvToUploadAttendance.CellContentClick
        If TypeOf dgvToUploadAttendance.CurrentCell.OwningColumn Is DataGridViewCheckBoxColumn Then
            Dim chk As DataGridViewCheckBoxCell
            Dim chkCount As Long
            chk = CType(dgvToUploadAttendance.CurrentCell, DataGridViewCheckBoxCell)
            chkCount = 0
            For Each r As DataGridViewRow In dgvToUploadAttendance.Rows
                If r.Index <> chk.RowIndex AndAlso True.Equals(r.Cells(chk.ColumnIndex).Value) Then chkCount += 1
            Next

            ' EditingCellFormattedValue is the value the click is changing to, not yet committed
            ' to the cell.
            If chk.EditingCellValueChanged Then
                If chk.EditingCellFormattedValue = False Then
                    headerchkBox.Checked = False
                    chkCount -= 1

                    Exit Sub
                Else
                    chkCount += 1

                End If

                If chkCount = dgvToUploadAttendance.Rows.Count Then
                    headerchkBox.Checked = True
                Else
                    headerchkBox.Checked = False
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' ItemCheck runs before the item's Checked changes, so the clicked item is judged by
    ''' e.NewValue and the others by their current state. Any unticked item clears select-all and
    ''' all ticked sets it, while chkLod keeps the select-all handler from acting on these changes.
    ''' </summary>
    Private Sub lstCustom_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lstCustom.ItemCheck
        Try
            For i = 0 To lstCustom.Items.Count - 1 Step 1
                If i = e.Index Then
                    If e.NewValue = CheckState.Unchecked Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                Else
                    If lstCustom.Items(i).Checked = False Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                End If
            Next
            chkCustomSelectAll.Checked = True
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
End Class
