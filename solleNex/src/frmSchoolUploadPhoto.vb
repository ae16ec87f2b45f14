' Lists students, parents, guardians or staff whose photo files exist in the local linked-files
' folders, sends the ticked ones to an online service, and then flags them as uploaded in the
' school database. The section, course and division combos filter the grid. Choosing Custom opens
' a checked-list panel whose picks are saved in dsCustom and turned into comma-separated Id lists
' in each combo's Tag, which the fill and view queries read. Upload first logs in online, then
' opens a transaction and copies the ticked photos into a staging folder while collecting their
' Ids. It calls the matching UploadData method and, only on success, sets the flags and commits;
' otherwise it rolls back. initGrid rebuilds the grid layout on every mode change, and the column
' constants assume the checkbox column sits at index 2.
Imports System.IO
Imports System.Data.OleDb
Public Class frmSchoolUploadPhoto

    ''' <summary>
    ''' Both values are read once from settings in initForm, checked by isValidView before a view,
    ''' and passed to every UploadData instance.
    ''' </summary>
    Private strBaseAddress As String
    Private strBucketName As String
    ''' <summary>
    ''' Holds the last text returned by the online component from authUser or uploadtoeSSOnline;
    ''' upload clears it first and shows it in its failure messages.
    ''' </summary>
    Private strOnlineResponse As String

    'path
    Private studentPhotoPath As String
    ''' <summary>
    ''' Student and staff photos share the LinkedFiles root and are told apart by file name: staff
    ''' files carry an SF prefix before the Id, while student files are named by admission number
    ''' alone. Father and mother photos sit in their own subfolders.
    ''' </summary>
    Private fatherPhotoPath As String
    Private motherPhotoPath As String
    Private staffPhotoPath As String

    'staffs related
    Private Const cxStaffId As Byte = 0
    ''' <summary>
    ''' Staff grid column indices, valid only after initGrid inserts the checkbox column at
    ''' cxSelect. The seven header columns then shift, so Name lands at 3 and Photo Path at 7.
    ''' </summary>
    Private Const cxStaffSlNo As Byte = 1
    Private Const cxStaffSelect As Byte = 2
    Private Const cxStaffName As Byte = 3
    Private Const cxStaffShortName As Byte = 4
    Private Const cxStaffMobile As Byte = 5
    Private Const cxStaffEmail As Byte = 6
    Private Const cxStaffPhoto As Byte = 7

    'students related
    Private Const cxAdmissionNo As Byte = 0
    ''' <summary>
    ''' The student indices share positions 0 and 2 with the staff ones, so code that tests
    ''' cxStaffId and cxStaffSelect, such as isSelected, reads the right cells in either layout.
    ''' </summary>
    Private Const cxSlNo As Byte = 1
    Private Const cxSelect As Byte = 2
    Private Const cxAdmissionNoActual As Byte = 3
    Private Const cxClassNo As Byte = 4
    Private Const cxName As Byte = 5
    Private Const cxDivision As Byte = 6
    Private Const cxPhoto As Byte = 7

    ''' <summary>
    ''' Holds one row per filter level that has a saved Custom choice, with the level name, an IN
    ''' condition and the comma Id list. customok builds it, customAdd fills it, and listCheck and
    ''' btnCustomCancel_Click read it.
    ''' </summary>
    Dim dsCustom As New DataSet
    Dim ds As New DataSet
    ''' <summary>
    ''' ctrl is the combo whose Custom panel is open and cmbString is its level name;
    ''' btnCustomOK_Click and btnCustomCancel_Click act on both.
    ''' </summary>
    Dim ctrl As ComboBox
    Dim cmbString As String
    Dim clscustomarray As New clsCustomArray
    ''' <summary>
    ''' arrayId holds the saved Ids split out by listCheck. Each custom*Id field keeps the last
    ''' comma list customAdd built for its level, which getSectionId and its siblings copy into the
    ''' combo Tag while Custom is selected.
    ''' </summary>
    Dim arrayId As Array
    Dim customSectionId As String
    Dim customCourseId As String
    Dim customDivisionId As String
    ''' <summary>
    ''' Cleared whenever a filter changes; viewStaffs and viewStudents fill local tables of the same
    ''' name instead.
    ''' </summary>
    Public dt As New DataTable
    Dim headerchkBox As New CheckBox
    ''' <summary>
    ''' collectCheckedIds resizes this to the list length, and Index ends as the count of ticked Ids
    ''' stored at its front.
    ''' </summary>
    Dim checkedIds(50) As Integer
    Dim Index As Integer
    ''' <summary>
    ''' Set to 1 while lstCustom_ItemCheck changes the select-all box, so that
    ''' chkCustomSelectAll_CheckedChanged leaves the list items alone.
    ''' </summary>
    Dim chkLod As Integer
    ''' <summary>
    ''' Comma lists of the Ids copied by the last transfer; the update routines use them to flag
    ''' exactly those rows.
    ''' </summary>
    Dim strAdmissionNo As String
    Dim strStaffId As String

    ''' <summary>
    ''' Any error during setup is reported through errorTrap, and the wait cursor is reset on both
    ''' paths.
    ''' </summary>
    Private Sub frmSchoolUploadPhoto_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Cursor = Cursors.WaitCursor
            init()
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub init()
        showTitleIcon(Me)
        initForm()
        ' customok must run before refreshForm, because the contentDelete calls in refreshForm
        ' read dsCustom.Tables(0), which customok creates.
        customok()
        listLoad()
        refreshForm()
        dsColAdd()
    End Sub

    Private Sub initForm()
        txteSSSchoolId.Text = geSSSchoolId
        ' A blank setting here is caught later by isValidView before anything is listed.
        txtInstllationId.Text = getParams("INSTALLATION-ID", conReg, Nothing)
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg, Nothing)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg, Nothing)
        cboSection.DataSource = Nothing
        ' This first fill lists every section; setCombo later replaces it, through fillSection,
        ' with only the sections that have students.
        ucboFillBySort("SectionID", "Description", "Sections", cboSection, conSchool, True, True, False, False, False, "2", "Asc", "SlOrder", Nothing)
        studentPhotoPath = gDataPath & "LinkedFiles\"
        fatherPhotoPath = gDataPath & "LinkedFiles\Father\"
        motherPhotoPath = gDataPath & "LinkedFiles\Mother\"
        staffPhotoPath = gDataPath & "LinkedFiles\"
    End Sub

    Private Sub refreshForm()
        ' Setting these radios in code does not pass the active-control test in their Click
        ' handlers, so initGrid is called explicitly below.
        rbtStudents.Checked = True
        rbtNewUpload.Checked = True
        initGrid()
        setCombo()
        pnlCustom.Visible = False
        chkCustomSelectAll.Checked = False
        ' Saved Custom choices for all three levels are dropped, so the next Custom panel opens
        ' with no earlier picks.
        contentDelete(clscustomarray.Section)
        contentDelete(clscustomarray.Course)
        contentDelete(clscustomarray.Division)
        strAdmissionNo = ""
        strStaffId = ""
    End Sub

    ''' <summary>
    ''' Rebuilds the grid empty in the layout of the current mode; view, the filter handlers and the
    ''' radio handlers all start here.
    ''' </summary>
    Private Sub initGrid()
        With dgvToeSSOnlineData
            ' Columns are cleared as well as rows because the staff and student layouts differ.
            .Rows.Clear()
            .Columns.Clear()
        End With

        dgvToeSSOnlineData.ColumnHeadersDefaultCellStyle.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)

        If rbtStaffs.Checked Then
            uDgdfillHeader(dgvToeSSOnlineData, {"Id", "Sl.No", "Name", "Short Name", "Mobile", "Email", "Photo Path"})
            uDgdSetColumnWidthAuto(dgvToeSSOnlineData, {0, 1.5, 8, 3, 3, 8, 0})
            udgdColumnAlign(dgvToeSSOnlineData, DataGridViewContentAlignment.BottomLeft, {3, 4, 5, 6})
            udgdColumnAlign(dgvToeSSOnlineData, DataGridViewContentAlignment.BottomCenter, {1})

            ' All seven columns are made read-only before the checkbox column is added, which
            ' leaves that column as the only one the user can edit.
            dgvToeSSOnlineData.Columns(0).ReadOnly = True
            dgvToeSSOnlineData.Columns(1).ReadOnly = True
            dgvToeSSOnlineData.Columns(2).ReadOnly = True
            dgvToeSSOnlineData.Columns(3).ReadOnly = True
            dgvToeSSOnlineData.Columns(4).ReadOnly = True
            dgvToeSSOnlineData.Columns(5).ReadOnly = True
            dgvToeSSOnlineData.Columns(6).ReadOnly = True
        Else
            uDgdfillHeader(dgvToeSSOnlineData, {"Id", "Sl.No.", "Admission No.", "Class No.", "Name", "Division", "Photo Path"})
            uDgdSetColumnWidthAuto(dgvToeSSOnlineData, {0, 2, 3, 3, 10, 5, 0})
            udgdColumnAlign(dgvToeSSOnlineData, DataGridViewContentAlignment.BottomLeft, {1, 3, 4, 5, 6})
            udgdColumnAlign(dgvToeSSOnlineData, DataGridViewContentAlignment.BottomCenter, {1})

            dgvToeSSOnlineData.Columns(0).ReadOnly = True
            dgvToeSSOnlineData.Columns(1).ReadOnly = True
            dgvToeSSOnlineData.Columns(2).ReadOnly = True
            dgvToeSSOnlineData.Columns(3).ReadOnly = True
            dgvToeSSOnlineData.Columns(4).ReadOnly = True
            dgvToeSSOnlineData.Columns(5).ReadOnly = True
            dgvToeSSOnlineData.Columns(6).ReadOnly = True
        End If

        Dim checkcolumn As New DataGridViewCheckBoxColumn()
        checkcolumn.Name = "checkBoxColumn"
        ' Inserting at cxSelect (2) pushes the later headers right. For staff, Name moves from 2
        ' to 3 and Photo Path from 6 to 7, matching the cx constants.
        dgvToeSSOnlineData.Columns.Insert(cxSelect, checkcolumn)
        checkcolumn.HeaderText = ""
        addCheckBoxToGrid()
        headerchkBox.Visible = True
    End Sub

    Private Sub setCombo()
        cboSection.SelectedItem = gCnstAll
        cboSection.Tag = ""
        cboCourse.DataSource = Nothing
        ' fillSection cascades into fillCourse and fillDivision, and each of those clears its own
        ' Tag.
        fillSection()
        cboCourse.SelectedValue = gCnstAll
        cboCourse.Tag = ""
        cboDivision.SelectedValue = gCnstAll
        cboDivision.Tag = ""

        ' Course and division are disabled in staff mode because viewStaffs filters on section
        ' alone.
        uEnableControls(Not rbtStaffs.Checked, {cboCourse, cboDivision})
    End Sub

    Private Sub fillSection()
        cboSection.DataSource = Nothing
        cboSection.Items.Clear()
        ' The inner join keeps only sections whose courses have at least one student, and DISTINCT
        ' drops the repeats caused by many students.
        ucboFillBySort("DISTINCT Sections.SectionID", "Sections.Description", "Sections INNER Join (Courses INNER Join Students On Courses.CourseID = Students.CourseID) ON (Sections.SectionID = Courses.SectionID) And (Sections.SectionId = Courses.SectionId)", cboSection, conSchool, True, True, False, False, False, "2", "Asc", "Sections.SlOrder", Nothing)
        fillCourse()
    End Sub

    Private Sub fillCourse()
        cboCourse.DataSource = Nothing
        cboCourse.Items.Clear()

        ' The course list follows the section choice. Custom reads the list in cboSection.Tag, so
        ' a Tag of "3, 7" gives SectionID IN (3, 7). A single section is compared by value, and
        ' All lists every course.
        If cboSection.SelectedValue <> gCnstAll Then
            If cboSection.SelectedValue = gCnstCustom Then
                ucboFillBySort("CourseID", "Description", "Courses WHERE SectionID IN (" & cboSection.Tag & ")", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
            Else
                ucboFillBySort("CourseID", "Description", "Courses WHERE SectionID = " & cboSection.SelectedValue, cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
            End If
        Else
            ucboFillBySort("CourseID", "Description", "Courses", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
        End If
        ' The refill changes the course selection, so the old Tag no longer applies; it is cleared
        ' before the divisions are refilled.
        cboCourse.Tag = ""
        fillDivision()
    End Sub

    Private Sub fillDivision()
        cboDivision.DataSource = Nothing
        cboDivision.Items.Clear()
        ' Divisions are narrowed by course when one is chosen. Only when course is All does the
        ' section choice apply, through a join to Courses.
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then
                ucboFillBySort("DivisionID", "Description", "Divisions WHERE CourseID IN (" & cboCourse.Tag & ")", cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "", Nothing)
            Else
                ucboFillBySort("DivisionID", "Description", "Divisions WHERE CourseID = " & cboCourse.SelectedValue, cboDivision, conSchool, True, True, False, False, False, "2", "Asc", "", Nothing)
            End If
        Else
            If cboSection.SelectedValue <> gCnstAll Then
                If cboSection.SelectedValue = gCnstCustom Then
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

    Private Sub customok()
        ' Called once, from init. The three columns mirror what customAdd writes: the level name,
        ' an IN condition and the Id list.
        dsCustom.Clear()
        dsCustom.Tables.Add()
        dsCustom.Tables(0).Columns.Add("Name")
        dsCustom.Tables(0).Columns.Add("Condition")
        dsCustom.Tables(0).Columns.Add("Id")
    End Sub

    Private Sub listLoad()
        ' Item Text stays empty under the narrow Select column, so only the checkbox shows there.
        ' The zero-width Id column carries the value that listCheck and collectCheckedIds read
        ' back.
        lstCustom.Columns.Clear()
        lstCustom.CheckBoxes = True
        lstCustom.Columns.Add("Select", 18)
        lstCustom.Columns.Add("Id", 0)
        lstCustom.Columns.Add("Name", 180)
        lstCustom.GridLines = False
        lstCustom.MultiSelect = False
        lstCustom.FullRowSelect = True
        lstCustom.HeaderStyle = Windows.Forms.ColumnHeaderStyle.None
    End Sub

    Private Sub dsColAdd()
        ds.Tables.Clear()
        ds.Tables.Add()
        ds.Tables(0).Columns.Add("Code")
        ds.Tables(0).Columns.Add("Code1")
        content()
    End Sub

    Private Sub content()
        ' Four rows are created, but only the first three get a placeholder code; all four get an
        ' empty Code1.
        For n As Integer = 0 To 3
            ds.Tables(0).Rows.Add()
        Next
        ds.Tables(0).Rows(0)("Code") = "{Section}"
        ds.Tables(0).Rows(1)("Code") = "{Course}"
        ds.Tables(0).Rows(2)("Code") = "{Division}"
        For n As Integer = 0 To 3
            ds.Tables(0).Rows(n)("Code1") = ""
        Next
    End Sub

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Try
            ' The stored authentication setting is compared with a fixed value, the same value
            ' upload writes back through UpdateParams after an attempt. On a match upload runs at
            ' once; otherwise the login dialog opens with strFormName naming this form.
            If isNetwork() Then
                If (isUploadable() = True) Then
                    If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
                        frmUserLogin.strFormName = Me.Name
                        upload()
                    Else
                        frmUserLogin.strFormName = Me.Name
                        frmUserLogin.BringToFront()
                        frmUserLogin.ShowDialog()
                    End If
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Cursor = Cursors.Default
        End Try
    End Sub

    Sub upload()

        ' tranSet records whether tranObj holds an open transaction, so the Catch rolls back only
        ' one that was begun and not yet committed or rolled back.
        Dim tranObj As OleDbTransaction
        Dim tranSet As Boolean = False

        Try
            strOnlineResponse = ""
            ' upload has no access modifier, so it is Public, and it repeats the network and grid
            ' checks itself.
            If (isNetwork() = True) Then
                If (isUploadable() = True) Then
                    Cursor = Cursors.WaitCursor

                    ' The online login must pass before anything is copied or changed. On failure,
                    ' only strOnlineResponse is shown and no transaction is opened.
                    If authUser("PHOTO_UPLOAD") Then

                        ' The transfer step copies the ticked photos into the staging folder and
                        ' builds strStaffId or strAdmissionNo. The database is written only after
                        ' the online call.
                        tranObj = conSchool.BeginTransaction
                        tranSet = True

                        If rbtStaffs.Checked Then
                            transferStaffPhoto(tranObj)
                        Else
                            transferStudentRelatedPhoto(tranObj)
                        End If

                        ' Flags are set only when the online call returns a nonzero code, inside
                        ' the same transaction, and the commit follows. view then reloads, so
                        ' newly flagged rows drop out of a New upload list. Copied files stay in
                        ' the staging folder either way; the next transfer empties it.
                        If uploadtoeSSOnline() Then
                            If rbtStaffs.Checked Then
                                updateStaffs(tranObj)
                            Else
                                updateStudents(tranObj)
                            End If
                            Cursor = Cursors.Default
                            uMsgI("Uploaded Successfully")
                            tranObj.Commit()
                            tranSet = False
                            view()
                        Else
                            Cursor = Cursors.Default
                            uMsgE("Upload failed" & vbNewLine & strOnlineResponse)
                            ' No update has run on this path, so the rollback only ends the open
                            ' transaction.
                            tranObj.Rollback()
                            tranSet = False
                        End If

                        ' Runs after both success and failure of the online call, but not when
                        ' authUser fails.
                        Call UpdateParams("z†‰‰|z‹")
                        Call startTimer()
                    Else
                        Cursor = Cursors.Default
                        showFailedMessage(strOnlineResponse)
                    End If
                End If
            End If
        Catch ex As Exception
            If tranSet = True Then
                ' Covers an exception in the copy, the online call or the update; rows already
                ' flagged in this transaction are undone.
                tranObj.Rollback()
            End If
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try

    End Sub

    Private Sub cboSection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSection.SelectedIndexChanged
        Try
            ' Reacting only when cboSection is the active control skips the changes made in code
            ' by fillSection and setCombo. The Select placeholder and an empty value are ignored
            ' as well.
            If IsNothing(Me.ActiveControl) = False Then
                If Me.ActiveControl.Name = "cboSection" AndAlso (cboSection.SelectedValue <> gCnstSelect And cboSection.SelectedValue <> Nothing) Then
                    ctrl = cboSection
                    If (cboSection.SelectedValue = gCnstCustom) Then
                        ' This is reset first. If the box were still ticked, checkCustomSelection
                        ' turning it off later would raise CheckedChanged and untick the Ids that
                        ' listCheck has just restored.
                        chkCustomSelectAll.Checked = False
                        ' listCheck reads the saved section choice before contentDelete below
                        ' removes it, so the panel opens with the previous picks ticked. Course
                        ' and division choices depend on the section, so they are dropped too.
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
                        uEnableControls(True, {dgvToeSSOnlineData, cboSection, btnView, rbtFather, rbtStudents, rbtGuardian, rbtMother, rbtStaffs, btnUpload, btnRefresh, rbtNewUpload, rbtReupload})
                        contentDelete(clscustomarray.Section)
                        contentDelete(clscustomarray.Course)
                        contentDelete(clscustomarray.Division)
                        ' Order matters here. Each fill reads its parent's value and Tag and
                        ' clears its own Tag, so each Tag is rebuilt right after its combo is
                        ' refilled.
                        getSectionId()
                        fillCourse()
                        getCourseId()
                        fillDivision()
                        getDivisionId()
                    End If
                    uEnableControls(Not rbtStaffs.Checked, {cboCourse, cboDivision})
                    ' The grid no longer matches the filter, so it is rebuilt empty until View is
                    ' pressed again.
                    initGrid()
                    dt.Clear()
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub listCheck(ByVal Name As String, ByVal cbo As ComboBox)
        ' Starting from a cleared arrayId, this fills lstCustom from the combo and then ticks the
        ' Ids saved for Name.
        If Not IsNothing(arrayId) Then
            Array.Clear(arrayId, 0, arrayId.Length)
        End If
        lstCustom.Items.Clear()

        If cbo.Name = cboSection.Name Then
            ' The first two combo entries are skipped. Each list item gets an empty Text, the Id
            ' as SubItems(1) and the description as SubItems(2).
            For i As Integer = 2 To cbo.Items.Count - 1
                Dim loi As New ListViewItem

                loi.SubItems.Add(cbo.Items(i)(0))
                loi.SubItems.Add(cbo.Items(i)(1))

                lstCustom.Items.Add(loi)

            Next
        ElseIf cbo.Name = cboCourse.Name Then
            For i As Integer = 2 To cbo.Items.Count - 1

                Dim loi As New ListViewItem

                loi.SubItems.Add(cbo.Items(i)(0))
                loi.SubItems.Add(cbo.Items(i)(1))

                lstCustom.Items.Add(loi)

            Next
        ElseIf cbo.Name = cboDivision.Name Then
            For i As Integer = 2 To cbo.Items.Count - 1

                Dim loi As New ListViewItem

                loi.SubItems.Add(cbo.Items(i)(0))
                loi.SubItems.Add(cbo.Items(i)(1))

                lstCustom.Items.Add(loi)

            Next

        End If

        ' With a saved Id of "3,5", Split gives "3" and "5", and the items whose SubItems(1) is 3
        ' or 5 are ticked.
        For i As Integer = 0 To dsCustom.Tables(0).Rows.Count - 1
            If dsCustom.Tables(0).Rows(i)("Name") = Name Then
                arrayId = Split(dsCustom.Tables(0).Rows(i)("Id"), ",", , CompareMethod.Binary)
            End If
        Next
        If Not IsNothing(arrayId) Then
            For j As Integer = 0 To arrayId.Length - 1

                For i As Integer = 0 To lstCustom.Items.Count - 1

                    If arrayId(j) = lstCustom.Items(i).SubItems(1).Text Then
                        lstCustom.Items(i).Checked = True

                    End If

                Next

            Next
        End If


    End Sub

    Private Sub contentDelete(ByVal Name As String)
        ' Removes every saved row for Name. AcceptChanges at the end commits the deletions, so
        ' later Rows.Count values and index loops see only the remaining rows. With no saved rows
        ' it does nothing.
        If dsCustom.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To dsCustom.Tables(0).Rows.Count - 1
                If dsCustom.Tables(0).Rows(i)("Name") = Name Then

                    dsCustom.Tables(0).Rows(i).Delete()
                End If

            Next
            dsCustom.AcceptChanges()
        End If
    End Sub

    Private Sub showSelectCustom(ByVal cbo As ComboBox)
        ' checkCustomSelection syncs the select-all box with the ticks listCheck restored. The
        ' rest of the form is disabled while the panel is open, so the filters cannot change
        ' underneath it.
        pnlCustom.Visible = True
        checkCustomSelection()
        If (ctrl.Name = "cboSection") Then
            uEnableControls(False, {dgvToeSSOnlineData, cboSection, btnView, rbtFather, rbtStudents, rbtGuardian, rbtMother, rbtStaffs, btnUpload, btnRefresh, rbtNewUpload, rbtReupload})
        ElseIf (ctrl.Name = "cboCourse") Then
            uEnableControls(False, {dgvToeSSOnlineData, cboSection, btnView, rbtFather, rbtStudents, rbtGuardian, rbtMother, rbtStaffs, btnUpload, btnRefresh, rbtNewUpload, rbtReupload})
        ElseIf (ctrl.Name = "cboDivision") Then
            uEnableControls(False, {dgvToeSSOnlineData, cboSection, btnView, rbtFather, rbtStudents, rbtGuardian, rbtMother, rbtStaffs, btnUpload, btnRefresh, rbtNewUpload, rbtReupload})
        End If
        pnlCustom.Focus()
        ' The panel's top is the combo's Top plus its Height, placing it just below the combo.
        pnlCustom.Location = New Point(cbo.Left + Me.gpTop.RightToLeft, cbo.Top + cbo.Height)
        pnlCustom.BringToFront()
    End Sub

    Private Sub getSectionId()
        ' For All, the Ids of every entry from index 1 on are joined with ", ", so entries with
        ' Ids 2 and 6 give "2, 6". Custom uses the list saved by customAdd, and a single choice
        ' uses its own value. fillCourse, fillDivision and the view routines read this Tag only
        ' while Custom is selected.
        cboSection.Tag = ""
        If (cboSection.SelectedValue = gCnstAll) Then
            For h As Integer = 1 To cboSection.Items.Count - 1
                If (h = 1) Then
                    Dim CbRow As System.Data.DataRowView = cboSection.Items(h)
                    cboSection.Tag = CbRow("Id").ToString
                Else
                    Dim CbRow As System.Data.DataRowView = cboSection.Items(h)
                    cboSection.Tag += ", " & CbRow("Id").ToString
                End If
            Next
        ElseIf (cboSection.SelectedValue = gCnstCustom) Then
            cboSection.Tag = customSectionId
        Else
            cboSection.Tag = cboSection.SelectedValue
        End If
    End Sub

    Private Sub getCourseId()
        ' Follows the same rules as getSectionId, using the course combo and customCourseId.
        cboCourse.Tag = ""
        If (cboCourse.SelectedValue = gCnstAll) Then
            For h As Integer = 1 To cboCourse.Items.Count - 1
                If (h = 1) Then
                    Dim CbRow As System.Data.DataRowView = cboCourse.Items(h)
                    cboCourse.Tag = CbRow("Id").ToString
                Else
                    Dim CbRow As System.Data.DataRowView = cboCourse.Items(h)
                    cboCourse.Tag += ", " & CbRow("Id").ToString
                End If
            Next
        ElseIf (cboCourse.SelectedValue = gCnstCustom) Then
            cboCourse.Tag = customCourseId
        Else
            cboCourse.Tag = cboCourse.SelectedValue
        End If

    End Sub

    Private Sub getDivisionId()
        ' Follows the same rules as getSectionId, using the division combo and customDivisionId.
        cboDivision.Tag = ""
        If (cboDivision.SelectedValue = gCnstAll) Then
            For h As Integer = 1 To cboDivision.Items.Count - 1
                If (h = 1) Then
                    Dim CbRow As System.Data.DataRowView = cboDivision.Items(h)
                    cboDivision.Tag = CbRow("Id").ToString
                Else
                    Dim CbRow As System.Data.DataRowView = cboDivision.Items(h)
                    cboDivision.Tag += ", " & CbRow("Id").ToString
                End If
            Next
        ElseIf (cboDivision.SelectedValue = gCnstCustom) Then
            cboDivision.Tag = customDivisionId
        Else
            cboDivision.Tag = cboDivision.SelectedValue
        End If

    End Sub

    Private Sub rbtStudents_Click(sender As Object, e As EventArgs) Handles rbtStudents.Click
        Try
            If IsNothing(Me.ActiveControl) = False Then
                ' Acts only on a user click, when this radio is active. It rebuilds the grid for
                ' the student layout, returns to New upload and drops saved Custom choices.
                If Me.ActiveControl.Name = "rbtStudents" Then
                    Cursor = Cursors.WaitCursor
                    initGrid()
                    uEnableControls(Not rbtStaffs.Checked, {cboCourse, cboDivision})
                    rbtNewUpload.Checked = True
                    contentDelete(clscustomarray.Section)
                    contentDelete(clscustomarray.Course)
                    contentDelete(clscustomarray.Division)
                    Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub rbtFather_Click(sender As Object, e As EventArgs) Handles rbtFather.Click
        Try
            If IsNothing(Me.ActiveControl) = False Then
                ' Same steps as rbtStudents_Click; viewStudents picks the father folder and flag
                ' from this radio.
                If Me.ActiveControl.Name = "rbtFather" Then
                    Cursor = Cursors.WaitCursor
                    initGrid()
                    uEnableControls(Not rbtStaffs.Checked, {cboCourse, cboDivision})
                    rbtNewUpload.Checked = True
                    contentDelete(clscustomarray.Section)
                    contentDelete(clscustomarray.Course)
                    contentDelete(clscustomarray.Division)
                    Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub rbtMother_Click(sender As Object, e As EventArgs) Handles rbtMother.Click
        Try
            If IsNothing(Me.ActiveControl) = False Then
                ' Same steps as rbtStudents_Click; viewStudents picks the mother folder and flag
                ' from this radio.
                If Me.ActiveControl.Name = "rbtMother" Then
                    Cursor = Cursors.WaitCursor
                    initGrid()
                    uEnableControls(Not rbtStaffs.Checked, {cboCourse, cboDivision})
                    rbtNewUpload.Checked = True
                    contentDelete(clscustomarray.Section)
                    contentDelete(clscustomarray.Course)
                    contentDelete(clscustomarray.Division)
                    Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub rbtGuardian_Click(sender As Object, e As EventArgs) Handles rbtGuardian.Click
        Try
            If IsNothing(Me.ActiveControl) = False Then
                ' Same steps as rbtStudents_Click; in this mode viewStudents picks the folder per
                ' row from the guardian relation.
                If Me.ActiveControl.Name = "rbtGuardian" Then
                    Cursor = Cursors.WaitCursor
                    initGrid()
                    uEnableControls(Not rbtStaffs.Checked, {cboCourse, cboDivision})
                    rbtNewUpload.Checked = True
                    contentDelete(clscustomarray.Section)
                    contentDelete(clscustomarray.Course)
                    contentDelete(clscustomarray.Division)
                    Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub rbtStaffs_Click(sender As Object, e As EventArgs) Handles rbtStaffs.Click
        Try
            If IsNothing(Me.ActiveControl) = False Then
                If Me.ActiveControl.Name = "rbtStaffs" Then
                    Cursor = Cursors.WaitCursor
                    ' Staff mode also refills the combos and resets them to All, because staff are
                    ' filtered by section alone.
                    initGrid()
                    fillSection()
                    setCombo()
                    uEnableControls(Not rbtStaffs.Checked, {cboCourse, cboDivision})
                    rbtNewUpload.Checked = True
                    contentDelete(clscustomarray.Section)
                    contentDelete(clscustomarray.Course)
                    contentDelete(clscustomarray.Division)
                    Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub rbtNewUpload_Click(sender As Object, e As EventArgs) Handles rbtNewUpload.Click
        Try
            If IsNothing(Me.ActiveControl) = False Then
                ' Switching between New upload and Reupload only empties the grid; View must be
                ' pressed to list rows for the new choice.
                If Me.ActiveControl.Name = "rbtNewUpload" Then
                    Cursor = Cursors.WaitCursor
                    initGrid()
                    Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub rbtReupload_Click(sender As Object, e As EventArgs) Handles rbtReupload.Click
        Try
            If IsNothing(Me.ActiveControl) = False Then
                If Me.ActiveControl.Name = "rbtReupload" Then
                    Cursor = Cursors.WaitCursor
                    initGrid()
                    Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub addCheckBoxToGrid()
        ' The box is positioned from the header cell of column 1, shifted right by 105 pixels in
        ' staff mode or 129 in student mode, so it sits in the select column's header.
        Dim rect As Rectangle = dgvToeSSOnlineData.GetCellDisplayRectangle(1, -1, True)
        headerchkBox.Size = New Size(18, 18)
        If rbtStaffs.Checked Then
            rect.Offset(105, 1)
        Else
            rect.Offset(129, 1)
        End If
        headerchkBox.Location = rect.Location
        dgvToeSSOnlineData.Controls.Add(headerchkBox)
        ' headerchkBox is a single instance reused by every initGrid call, so the handler is
        ' removed before it is added, which keeps exactly one attached.
        RemoveHandler headerchkBox.Click, AddressOf HeaderCheckBox_Clicked
        AddHandler headerchkBox.Click, AddressOf HeaderCheckBox_Clicked
    End Sub

    Private Sub HeaderCheckBox_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        ' EndEdit commits any pending edit of a row checkbox first, so that edit does not override
        ' the value set below.
        dgvToeSSOnlineData.EndEdit()
        For Each row As DataGridViewRow In dgvToeSSOnlineData.Rows

            Dim cb As DataGridViewCheckBoxCell = TryCast(row.Cells("checkBoxColumn"), DataGridViewCheckBoxCell)
            cb.Value = headerchkBox.Checked

        Next
    End Sub

    Private Sub cboCourse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCourse.SelectedIndexChanged
        Try
            If IsNothing(Me.ActiveControl) = False Then
                If Me.ActiveControl.Name = "cboCourse" Then
                    If cboCourse.SelectedValue <> gCnstSelect And cboCourse.SelectedValue <> Nothing Then
                        ctrl = cboCourse
                        If (cboCourse.SelectedValue = gCnstCustom) Then
                            chkCustomSelectAll.Checked = False
                            ' Follows the same pattern as the section handler one level down: the
                            ' section choice is kept, while the course and division choices are
                            ' dropped.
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
                            uEnableControls(True, {dgvToeSSOnlineData, cboSection, btnView, rbtFather, rbtStudents, rbtGuardian, rbtMother, rbtStaffs, btnUpload, btnRefresh, rbtNewUpload, rbtReupload})
                            contentDelete(clscustomarray.Course)
                            contentDelete(clscustomarray.Division)
                            ' The section Tag is rebuilt but the course list is not refilled; only
                            ' the divisions are refilled from the new course choice.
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

    Private Sub cboDivision_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDivision.SelectedIndexChanged
        Try
            If IsNothing(Me.ActiveControl) = False Then
                If Me.ActiveControl.Name = "cboDivision" AndAlso (cboDivision.SelectedValue <> gCnstSelect And cboDivision.SelectedValue <> Nothing) Then
                    ctrl = cboDivision
                    If (cboDivision.SelectedValue = gCnstCustom) Then
                        chkCustomSelectAll.Checked = False
                        ' At the lowest level only the division choice is dropped and nothing
                        ' below needs refilling.
                        listCheck(clscustomarray.Division, cboDivision)
                        showSelectCustom(cboDivision)
                        cmbString = clscustomarray.Division
                        contentDelete(clscustomarray.Division)
                        cboDivision.Focus()
                    Else
                        If Not IsNothing(arrayId) Then
                            Array.Clear(arrayId, 0, arrayId.Length)
                        End If
                        pnlCustom.Visible = False
                        uEnableControls(True, {dgvToeSSOnlineData, cboSection, btnView, rbtFather, rbtStudents, rbtGuardian, rbtMother, rbtStaffs, btnUpload, btnRefresh, rbtNewUpload, rbtReupload})
                        contentDelete(clscustomarray.Division)
                        getSectionId()
                        getCourseId()
                        getDivisionId()
                    End If
                    initGrid()
                    dt.Clear()
                End If
                headerchkBox.Checked = False
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub btnCustomOK_Click(sender As Object, e As EventArgs) Handles btnCustomOK.Click
        Try
            collectCheckedIds()
            ' Index is the count of ticked items after collectCheckedIds. With at least one tick,
            ' the level's saved row is replaced, its Tag rebuilt and the next level down refilled.
            ' With none, the combo falls back to All and the saved row is dropped.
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
                ' A ticked select-all puts the combo back on Custom. The combo's
                ' SelectedIndexChanged handler ignores this change because the combo is not the
                ' active control while the panel's button is.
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
            ' Focus returns to the combo, and the controls that showSelectCustom disabled are
            ' enabled again; course and division stay disabled in staff mode.
            ctrl.Focus()
            pnlCustom.Visible = False
            If ctrl.Name = "cboSection" Then

                uEnableControls(True, {dgvToeSSOnlineData, cboSection, btnView, rbtFather, rbtStudents, rbtGuardian, rbtMother, rbtStaffs, btnUpload, btnRefresh, rbtNewUpload, rbtReupload})
            ElseIf ctrl.Name = "cboCourse" Then

                uEnableControls(True, {dgvToeSSOnlineData, cboSection, btnView, rbtFather, rbtStudents, rbtGuardian, rbtMother, rbtStaffs, btnUpload, btnRefresh, rbtNewUpload, rbtReupload})
            ElseIf ctrl.Name = "cboDivision" Then
                uEnableControls(True, {dgvToeSSOnlineData, cboSection, btnView, rbtFather, rbtStudents, rbtGuardian, rbtMother, rbtStaffs, btnUpload, btnRefresh, rbtNewUpload, rbtReupload})
            End If
            uEnableControls(Not rbtStaffs.Checked, {cboCourse, cboDivision})
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the Ids of the ticked list items into checkedIds, which is first sized to the list.
    ''' Index ends as the number of Ids collected.
    ''' </summary>
    Private Sub collectCheckedIds()
        ' With an empty list, ReDim gives a zero-length array, the loop does not run and Index
        ' stays 0. Ids are stored as Integer, so the item text must be numeric.
        ReDim checkedIds(lstCustom.Items.Count - 1)
        Array.Clear(checkedIds, 0, checkedIds.Length)
        Index = 0
        For n As Integer = 0 To lstCustom.Items.Count - 1
            If lstCustom.Items(n).Checked Then

                checkedIds(Index) = lstCustom.Items(n).SubItems.Item(1).Text
                Index += 1

            End If
        Next
    End Sub

    ''' <summary>
    ''' Joins the first Index values into a comma list, e.g. 3 and 5 give "3,5". It then appends a
    ''' row whose Condition is "Name IN(3,5) " and whose Id is "3,5". It relies on Index set by
    ''' collectCheckedIds.
    ''' </summary>
    Private Sub customAdd(ByVal Name As String, ByVal value() As Integer)
        Dim str As String
        Dim n As Integer
        ' Commits any deletions from contentDelete before the new row is appended.
        dsCustom.AcceptChanges()
        If cmbString = clscustomarray.Division Then
            For i As Integer = 0 To Index - 1
                If i = 0 Then
                    customDivisionId = value(i)
                Else
                    customDivisionId = customDivisionId & "," & value(i)
                End If
            Next
            str = Name & " IN(" & customDivisionId & ") "
        ElseIf cmbString = clscustomarray.Course Then
            For i As Integer = 0 To Index - 1
                If i = 0 Then
                    customCourseId = value(i)
                Else
                    customCourseId = customCourseId & "," & value(i)
                End If
            Next
            str = Name & " IN(" & customCourseId & ") "
        ElseIf cmbString = clscustomarray.Section Then
            For i As Integer = 0 To Index - 1
                If i = 0 Then
                    customSectionId = value(i)
                Else
                    customSectionId = customSectionId & "," & value(i)
                End If
            Next
            str = Name & " IN(" & customSectionId & ") "
        End If
        ' n becomes the new row's index because Rows.Add appends at the end.
        n = dsCustom.Tables(0).Rows.Count
        dsCustom.Tables(0).Rows.Add()
        dsCustom.Tables(0).Rows(n)("Name") = Name
        dsCustom.Tables(0).Rows(n)("Condition") = str
        If cmbString = clscustomarray.Course Then
            dsCustom.Tables(0).Rows(n)("Id") = customCourseId
        ElseIf cmbString = clscustomarray.Division Then
            dsCustom.Tables(0).Rows(n)("Id") = customDivisionId
        ElseIf cmbString = clscustomarray.Section Then
            dsCustom.Tables(0).Rows(n)("Id") = customSectionId
        End If

    End Sub

    Private Sub btnView_Click(sender As Object, e As EventArgs) Handles btnView.Click
        Try
            If isValidView() Then
                headerchkBox.Checked = False
                Cursor = Cursors.WaitCursor
                ' The columns cleared here are rebuilt by initGrid inside view; if the result is
                ' still empty, No Data is shown.
                If dgvToeSSOnlineData.Rows.Count > 0 Then
                    dgvToeSSOnlineData.Rows.Clear()
                    dgvToeSSOnlineData.Columns.Clear()
                End If
                view()
                Cursor = Cursors.Default
                If dgvToeSSOnlineData.Rows.Count <= 0 Then
                    uMsgI("No Data")
                End If
            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub btnCustomCancel_Click(sender As Object, e As EventArgs) Handles btnCustomCancel.Click
        Dim n As Integer
        pnlCustom.Visible = False
        uEnableControls(True, {dgvToeSSOnlineData, cboSection, btnView, rbtFather, rbtStudents, rbtGuardian, rbtMother, rbtStaffs, btnUpload, btnRefresh, rbtNewUpload, rbtReupload})
        uEnableControls(Not rbtStaffs.Checked, {cboCourse, cboDivision})
        If dsCustom.Tables(0).Rows.Count > 0 Then
            ' n becomes 1 when a saved Custom row exists for this level (Item(0) is the Name
            ' column). In that case the combo keeps its Custom choice and earlier picks; otherwise
            ' it falls back to All.
            For i As Integer = 0 To dsCustom.Tables(0).Rows.Count - 1
                If dsCustom.Tables(0).Rows(i).Item(0) = cmbString Then
                    n = 1
                End If
            Next
        End If
        If n <> 1 Then
            ' Focus comes first, so setting All below passes the active-control test in the
            ' combo's SelectedIndexChanged handler, which then refills the lower levels and
            ' empties the grid.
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

    Private Sub chkCustomSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkCustomSelectAll.CheckedChanged
        Try
            ' chkLod is 1 only while lstCustom_ItemCheck sets this box, and then the items are
            ' left as they are. Otherwise, ticking or unticking the box applies to every list
            ' item.
            If chkLod = 0 Then
                If chkCustomSelectAll.Checked = True Then
                    For j As Integer = 0 To lstCustom.Items.Count - 1

                        lstCustom.Items(j).Checked = True

                    Next
                Else
                    For j As Integer = 0 To lstCustom.Items.Count - 1

                        lstCustom.Items(j).Checked = False

                    Next
                End If
            End If
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub view()

        ' initGrid runs first, so each view starts from an empty grid in the current layout.
        initGrid()
        headerchkBox.Checked = False

        If (rbtStaffs.Checked) Then
            viewStaffs()
        Else
            viewStudents()
        End If

    End Sub

    Private Sub viewStaffs()

        Dim i, j As Long
        Dim strSql As String
        Dim dt As DataTable

        ' Only staff already marked as inserted online are listed. New upload then keeps those
        ' whose photo flag is null, and Reupload keeps those where it is set.
        strSql = "SELECT StaffId, Name, ShortName, MobileNo, Email " & _
                " FROM Staffs where IsInsertedTELVILIOOnline Is Not Null "

        ' Staff are filtered by section only, with a Custom choice read from cboSection.Tag.
        If (cboSection.SelectedValue <> gCnstAll) Then
            If (cboSection.SelectedValue = gCnstCustom) Then
                strSql = strSql & " AND Staffs.SectionID IN (" & cboSection.Tag & ")"
            Else
                strSql = strSql & " AND Staffs.SectionID = " & cboSection.SelectedValue
            End If
        End If

        If (rbtNewUpload.Checked) Then
            strSql = strSql + " AND Staffs.IsStaffPhotoInsertedTELVILIOOnline Is Null"
        Else
            strSql = strSql + " AND Staffs.IsStaffPhotoInsertedTELVILIOOnline Is Not Null"
        End If

        strSql = strSql & " ORDER BY Name"

        dt = getDataTable(strSql, Nothing, Nothing)

        With dgvToeSSOnlineData
            .Rows.Clear()

            If dt.Rows.Count > 0 Then
                ' i walks the query rows and j the grid rows, so staff without a photo file leave
                ' no gap. If the second of three staff has no file, the grid gets two rows
                ' numbered 1 and 2. Dir returns the file name when the path exists and an empty
                ' string otherwise.
                Do While i < dt.Rows.Count

                    'Check photo exist in harddisk
                    If Dir(staffPhotoPath & "SF" & dt.Rows(i)("StaffId")) <> "" Then
                        ' A row is added only when j has reached the current count, so any
                        ' existing row is filled before a new one is made.
                        If j >= .Rows.Count Then
                            .Rows.Add()
                        End If

                        .Rows(j).Cells(cxStaffId).Value = dt.Rows(i)("StaffId")
                        .Rows(j).Cells(cxStaffSlNo).Value = j + 1
                        .Rows(j).Cells(cxStaffName).Value = dt.Rows(i)("Name")
                        .Rows(j).Cells(cxStaffShortName).Value = uNullStr(dt.Rows(i)("ShortName"))
                        .Rows(j).Cells(cxStaffMobile).Value = uNullStr(dt.Rows(i)("MobileNo"))
                        .Rows(j).Cells(cxStaffEmail).Value = uNullStr(dt.Rows(i)("Email"))
                        ' The path is rebuilt from the Id with no extension: StaffId 12 gives
                        ' LinkedFiles\SF12 under gDataPath.
                        .Rows(j).Cells(cxStaffPhoto).Value = staffPhotoPath & "SF" & .Rows(j).Cells(cxStaffId).Value.ToString()

                        j += 1
                    End If
                    i += 1
                Loop
            End If
        End With
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Try
            Cursor = Cursors.WaitCursor
            refreshForm()
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        MyBase.Dispose()
        Me.Close()
    End Sub

    Private Sub viewStudents()

        Dim i, j As Long
        Dim strSql As String
        Dim dt As DataTable
        Dim strPhotoPath As String
        ' This local strAdmissionNo hides the form field, so listing rows leaves the Id list used
        ' by updateStudents untouched.
        Dim strAdmissionNo As String

        ' Guardian mode leaves strPhotoPath unset here; the loop sets it per row.
        If (rbtStudents.Checked) Then
            strPhotoPath = studentPhotoPath
        ElseIf (rbtFather.Checked) Then
            strPhotoPath = fatherPhotoPath
        ElseIf (rbtMother.Checked) Then
            strPhotoPath = motherPhotoPath
        End If

        ' Relations is an inner join, so a student with no matching guardian relation is never
        ' listed. Divisions is a left join, so students without a division still appear.
        strSql = "SELECT Students.AdmissionNo, Students.Name, Students.Gender, " & _
                " Relations.Description AS GRelation,  Students.AdmissionNoActual, Students.ClassNo, Divisions.Description " & _
                " FROM ((Students " & _
                " INNER JOIN Courses ON Students.CourseId = Courses.CourseId) " & _
                " INNER JOIN Relations ON Students.GRelationID = Relations.RelationId) " & _
                " LEFT JOIN Divisions ON Students.DivisionId = Divisions.DivisionId " & _
                " WHERE Students.IsInsertedTELVILIOOnline IS NOT NULL"

        ' New upload keeps rows whose flag for the chosen photo kind is null; Reupload keeps those
        ' where it is set.
        If (rbtNewUpload.Checked) Then
            If (rbtStudents.Checked) Then
                strSql = strSql & " AND Students.IsStudentPhotoInsertedTELVILIOOnline Is Null"
            ElseIf (rbtFather.Checked) Then
                strSql = strSql & " AND Students.IsFatherPhotoInsertedTELVILIOOnline Is Null"
            ElseIf (rbtMother.Checked) Then
                strSql = strSql & " AND Students.IsMotherPhotoInsertedTELVILIOOnline Is Null"
            ElseIf (rbtGuardian.Checked) Then
                strSql = strSql & " AND Students.IsGuardianPhotoInsertedTELVILIOOnline Is Null"
            End If
        Else
            If (rbtStudents.Checked) Then
                strSql = strSql & " AND Students.IsStudentPhotoInsertedTELVILIOOnline Is Not Null"
            ElseIf (rbtFather.Checked) Then
                strSql = strSql & " AND Students.IsFatherPhotoInsertedTELVILIOOnline Is Not Null"
            ElseIf (rbtMother.Checked) Then
                strSql = strSql & " AND Students.IsMotherPhotoInsertedTELVILIOOnline Is Not Null"
            ElseIf (rbtGuardian.Checked) Then
                strSql = strSql & " AND Students.IsGuardianPhotoInsertedTELVILIOOnline Is Not Null"
            End If
        End If

        If (cboSection.SelectedValue <> gCnstAll) Then
            If (cboSection.SelectedValue = gCnstCustom) Then
                strSql = strSql & " AND Courses.SectionID IN (" & cboSection.Tag & ")"
            Else
                strSql = strSql & " AND Courses.SectionID = " & cboSection.SelectedValue
            End If
        End If

        If (cboCourse.SelectedValue <> gCnstAll) Then
            If (cboCourse.SelectedValue = gCnstCustom) Then
                strSql = strSql & " AND Students.CourseID IN (" & cboCourse.Tag & ")"
            Else
                strSql = strSql & " AND Students.CourseID = " & cboCourse.SelectedValue
            End If
        End If

        ' Besides Custom and a single division, the combo offers blank and non-blank choices.
        ' Blank matches a null or zero DivisionId.
        If (cboDivision.SelectedValue <> gCnstAll) Then
            If (cboDivision.SelectedValue = gCnstCustom) Then
                strSql = strSql & " AND Students.DivisionId IN (" & cboDivision.Tag & ")"
            ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstBlank) Then
                strSql = strSql & " AND (Students.DivisionId is Null OR Students.DivisionId = 0)"
            ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstNonBlank) Then
                strSql = strSql & " AND (Students.DivisionId is not Null AND Students.DivisionId <> 0)"
            Else
                strSql = strSql & " AND Students.DivisionId = " & cboDivision.SelectedValue
            End If
        End If

        strSql = strSql & " ORDER BY Courses.CourseOrder, Divisions.SlOrder, Students.ClassNo, Students.Name"
        dt = getDataTable(strSql, Nothing, Nothing)

        With dgvToeSSOnlineData
            .Rows.Clear()

            If dt.Rows.Count > 0 Then
                Do While i < dt.Rows.Count

                    ' In guardian mode the folder is picked per row from the relation. A Father
                    ' relation reads the father folder and a Mother relation reads the mother
                    ' folder. Any other relation has no photo.
                    If rbtGuardian.Checked Then
                        If UCase(dt.Rows(i)("GRelation")) = "FATHER" Then
                            strPhotoPath = fatherPhotoPath
                        ElseIf UCase(dt.Rows(i)("GRelation")) = "MOTHER" Then
                            strPhotoPath = motherPhotoPath
                        Else
                            strPhotoPath = ""
                        End If
                    End If

                    ' Student photo files are named by admission number with no extension, so in
                    ' Father mode admission number 1024 is looked up as LinkedFiles\Father\1024.
                    strAdmissionNo = dt.Rows(i)("AdmissionNo").ToString()

                    'Check photo exist in harddisk
                    If Dir(strPhotoPath & strAdmissionNo) <> "" Then
                        If j >= .Rows.Count Then
                            .Rows.Add()
                        End If

                        .Rows(j).Cells(cxSlNo).Value = j + 1
                        .Rows(j).Cells(cxAdmissionNo).Value = dt.Rows(i)("AdmissionNo")
                        .Rows(j).Cells(cxAdmissionNoActual).Value = dt.Rows(i)("AdmissionNoActual")
                        .Rows(j).Cells(cxClassNo).Value = uNullStr(dt.Rows(i)("ClassNo"))
                        .Rows(j).Cells(cxDivision).Value = uNullStr(dt.Rows(i)("Description"))
                        .Rows(j).Cells(cxName).Value = uNullStr(dt.Rows(i)("Name"))
                        .Rows(j).Cells(cxPhoto).Value = strPhotoPath & .Rows(j).Cells(cxAdmissionNo).Value.ToString()

                        j += 1
                    End If
                    i += 1
                Loop
            End If
        End With
    End Sub

    Private Sub transferStaffPhoto(tranObj As OleDbTransaction)

        Dim i As Long
        Dim photoPath, destinationPath As String
        ' Each ticked photo is copied as the installation Id followed by the staff Id plus .jpeg,
        ' so installation 7 and staff 12 give 712.jpeg.
        Dim destinationDir As String = "C:\SCPRN\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\PHOTO\STAFF\"

        strStaffId = ""

        ' Emptying the folder first means it holds only this batch, and File.Copy, which does not
        ' overwrite, never meets a file left by an earlier upload.
        Call deleteDirectory(destinationDir)
        My.Computer.FileSystem.CreateDirectory("C:\SCPRN\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\PHOTO\STAFF\") 'create installation id directory

        With dgvToeSSOnlineData
            For i = 0 To .Rows.Count - 1
                ' The loop stops at the first row whose Id is empty.
                If .Rows(i).Cells(cxStaffId).Value.ToString() = "" Then
                    Exit For
                End If

                If .Rows(i).Cells(cxStaffSelect).Value = True Then
                    photoPath = .Rows(i).Cells(cxStaffPhoto).Value.ToString()
                    destinationPath = destinationDir & txtInstllationId.Text & .Rows(i).Cells(cxStaffId).Value.ToString() & ".jpeg"
                    File.Copy(photoPath, destinationPath)
                    ' Builds the comma list of Ids, such as "12,15", which updateStaffs later
                    ' places in an IN clause.
                    If strStaffId = "" Then
                        strStaffId = .Rows(i).Cells(cxStaffId).Value.ToString()
                    Else
                        strStaffId = strStaffId & "," & .Rows(i).Cells(cxStaffId).Value.ToString()
                    End If
                End If
            Next
        End With

    End Sub

    Private Sub transferStudentRelatedPhoto(tranObj As OleDbTransaction)
        Dim i As Long
        Dim photoPath, destinationPath As String
        Dim destinationDir As String

        ' The staging subfolder depends on the photo kind. Guardian photos go to GUARDIAN whatever
        ' the relation, using the father or mother file that viewStudents chose for the row.
        If (rbtStudents.Checked) Then
            destinationDir = "C:\SCPRN\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\PHOTO\STUDENT\"
        ElseIf (rbtFather.Checked) Then
            destinationDir = "C:\SCPRN\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\PHOTO\FATHER\"
        ElseIf (rbtMother.Checked) Then
            destinationDir = "C:\SCPRN\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\PHOTO\MOTHER\"
        ElseIf (rbtGuardian.Checked) Then
            destinationDir = "C:\SCPRN\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\PHOTO\GUARDIAN\"
        End If

        Call deleteDirectory(destinationDir)
        My.Computer.FileSystem.CreateDirectory(destinationDir)

        strAdmissionNo = ""

        With dgvToeSSOnlineData
            For i = 0 To .Rows.Count - 1
                If .Rows(i).Cells(cxAdmissionNo).Value.ToString() = "" Then
                    Exit For
                End If

                If .Rows(i).Cells(cxSelect).Value = True Then
                    photoPath = .Rows(i).Cells(cxPhoto).Value.ToString()
                    ' Uses the same naming as the staff copy: installation 7 and admission number
                    ' 1024 give 71024.jpeg.
                    destinationPath = destinationDir & txtInstllationId.Text & .Rows(i).Cells(cxAdmissionNo).Value.ToString() & ".jpeg"
                    File.Copy(photoPath, destinationPath)

                    ' The comma list, such as "1024,1031", is what updateStudents puts in its IN
                    ' clause.
                    If strAdmissionNo = "" Then
                        strAdmissionNo = .Rows(i).Cells(cxAdmissionNo).Value.ToString()
                    Else
                        strAdmissionNo = strAdmissionNo & "," & .Rows(i).Cells(cxAdmissionNo).Value.ToString()
                    End If
                End If
            Next
        End With

    End Sub

    Private Sub updateStudents(tranObj As OleDbTransaction)

        Dim strSql As String = ""
        Dim cmd As New OleDbCommand

        'update IsStudentPhotoInsertedTELVILIOOnline flag
        If (rbtStudents.Checked) Then
            ' The list from the transfer goes in unquoted, so "1024,1031" gives IN (1024,1031).
            ' Only the flag for the current photo kind is set to 'Y'.
            strSql = "UPDATE Students SET IsStudentPhotoInsertedTELVILIOOnline = 'Y' WHERE AdmissionNO IN (" & strAdmissionNo & ")"
        End If

        'update IsFatherPhotoInsertedTELVILIOOnline flag
        If (rbtFather.Checked) Then
            strSql = "UPDATE Students SET IsFatherPhotoInsertedTELVILIOOnline = 'Y' WHERE AdmissionNO IN (" & strAdmissionNo & ")"
        End If

        'update IsMotherPhotoInsertedTELVILIOOnline flag
        If (rbtMother.Checked) Then
            strSql = "UPDATE Students SET IsMotherPhotoInsertedTELVILIOOnline = 'Y' WHERE AdmissionNO IN (" & strAdmissionNo & ")"
        End If

        'update IsGuardianPhotoInsertedTELVILIOOnline flag
        If (rbtGuardian.Checked) Then
            strSql = "UPDATE Students SET IsGuardianPhotoInsertedTELVILIOOnline = 'Y' WHERE AdmissionNO IN (" & strAdmissionNo & ")"
        End If

        ' The command is bound to tranObj, so the change becomes permanent only at upload's
        ' Commit.
        cmd = New OleDbCommand(strSql, conSchool, tranObj)
        cmd.ExecuteNonQuery()
        cmd.Dispose()

    End Sub

    Private Sub updateStaffs(tranObj As OleDbTransaction)

        Dim strSql As String = ""
        Dim cmd As New OleDbCommand

        'update IsStaffPhotoInsertedTELVILIOOnline flag
        strSql = "UPDATE Staffs" & _
                " SET IsStaffPhotoInsertedTELVILIOOnline = 'Y' WHERE StaffID IN (" & strStaffId & ")"

        ' Runs on the open transaction, like updateStudents, so upload's Commit or Rollback
        ' decides its outcome.
        cmd = New OleDbCommand(strSql, conSchool, tranObj)
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    Private Sub deleteDirectory(path As String)

        ' Dir on a folder path ending in a backslash returns a file name, or an empty string when
        ' the folder is empty or missing, so deletion runs only when files exist. Only top-level
        ' files are removed; the folder and any subfolders stay.
        If Dir(path) <> "" Then
            Dim filePaths = My.Computer.FileSystem.GetFiles(path)
            For Each filePath In filePaths
                My.Computer.FileSystem.DeleteFile(filePath)
            Next
        End If

    End Sub

    Private Function isValidView() As Boolean

        ' The settings are checked in order, and only the first missing one is reported.
        If txtInstllationId.Text = "" Then
            uMsgE("Set Installation Id")
            isValidView = False
        ElseIf txteSSSchoolId.Text = "" Then
            uMsgE("Set telviLio School Id")
            isValidView = False
        ElseIf strBaseAddress = "" Then
            uMsgE("Set telviLio Base Address ")
            isValidView = False
        ElseIf strBucketName = "" Then
            uMsgE("Set telviLio Bucket Name")
            isValidView = False
        Else
            isValidView = True
        End If

    End Function

    Private Function isUploadable() As Boolean

        ' Rows.Count covers the grid rows, and isSelected then requires at least one ticked row.
        If dgvToeSSOnlineData.Rows.Count <= 0 Then
            uMsgI("No Data")
            isUploadable = False
        ElseIf isSelected() = False Then
            uMsgE("Select any one of the data")
            isUploadable = False
        Else
            isUploadable = True
        End If

    End Function

    Private Function uploadtoeSSOnline() As Boolean

        Dim onlineCode As Integer
        ' A fresh UploadData gets the school, installation, academic year, address and bucket
        ' settings, and then the method for the current photo kind is called. A nonzero returned
        ' code counts as success, and the response text is kept for the failure message.
        Dim telviLioOnlineApp As telviLioOnline.UploadData

        telviLioOnlineApp = New telviLioOnline.UploadData

        telviLioOnlineApp.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        telviLioOnlineApp.installationId = txtInstllationId.Text
        telviLioOnlineApp.academicYear = gAcademicYearDesc
        telviLioOnlineApp.baseAddress = strBaseAddress
        telviLioOnlineApp.bucketName = strBucketName

        If (rbtStudents.Checked) Then
            onlineCode = telviLioOnlineApp.UploadStudentPhoto()
        ElseIf (rbtFather.Checked) Then
            onlineCode = telviLioOnlineApp.UploadFatherPhoto()
        ElseIf (rbtMother.Checked) Then
            onlineCode = telviLioOnlineApp.UploadMotherPhoto()
        ElseIf (rbtGuardian.Checked) Then
            onlineCode = telviLioOnlineApp.UploadGuardianPhoto()
        ElseIf (rbtStaffs.Checked) Then
            onlineCode = telviLioOnlineApp.UploadStaffPhoto()
        End If

        strOnlineResponse = telviLioOnlineApp.onlineResponse
        telviLioOnlineApp = Nothing

        uploadtoeSSOnline = IIf(onlineCode = 0, False, True)

    End Function

    Private Function authUser(fileActionKey As String)

        ' Uses the same setup as uploadtoeSSOnline plus the action key and the password from
        ' isAuthenticatedUser; a zero code from IsAuthenticatedUser counts as refused. The
        ' function has no declared type, so it returns the Boolean as Object.
        Dim onlineCode As Integer
        Dim telviLioOnlineApp As telviLioOnline.UploadData

        telviLioOnlineApp = New telviLioOnline.UploadData

        telviLioOnlineApp.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        telviLioOnlineApp.installationId = txtInstllationId.Text
        telviLioOnlineApp.academicYear = gAcademicYearDesc
        telviLioOnlineApp.fileActionKey = fileActionKey
        telviLioOnlineApp.baseAddress = strBaseAddress
        telviLioOnlineApp.bucketName = strBucketName
        telviLioOnlineApp.password = isAuthenticatedUser
        onlineCode = telviLioOnlineApp.IsAuthenticatedUser()
        strOnlineResponse = telviLioOnlineApp.onlineResponse
        telviLioOnlineApp = Nothing

        authUser = IIf(onlineCode = 0, False, True)

    End Function

    Private Function isSelected() As Boolean

        ' Returns True at the first ticked row; reaching an empty Id or the end leaves the default
        ' False. The staff constants name the same columns as the student ones, so this works in
        ' both layouts.
        Dim i As Long

        With dgvToeSSOnlineData
            For i = 0 To .Rows.Count - 1
                If .Rows(i).Cells(cxStaffId).Value.ToString() = "" Then
                    Exit For
                End If

                If .Rows(i).Cells(cxStaffSelect).Value = True Then
                    isSelected = True
                    Exit Function
                End If
            Next
        End With

    End Function

    Private Sub checkCustomSelection()
        ' The box is ticked only when the list is non-empty and every item is ticked; an empty
        ' list hides the box.
        Dim checkAll As Boolean = True
        For j As Integer = 0 To lstCustom.Items.Count - 1
            If lstCustom.Items(j).Checked = False Then
                checkAll = False
                Exit For
            End If
        Next
        chkCustomSelectAll.Visible = True
        If lstCustom.Items.Count = 0 Then
            checkAll = False

            chkCustomSelectAll.Visible = False
        End If
        chkCustomSelectAll.Checked = checkAll
    End Sub

    Private Sub dgvToeSSOnlineData_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvToeSSOnlineData.CellContentClick
        ' k counts the ticked rows other than the clicked one, then adds the clicked cell's
        ' pending value. With 5 rows, 4 others ticked and this one just ticked, k is 5 and the
        ' header box is ticked. Unticking any row clears the header box.
        If TypeOf dgvToeSSOnlineData.CurrentCell.OwningColumn Is DataGridViewCheckBoxColumn Then
            Dim cb As DataGridViewCheckBoxCell = CType(dgvToeSSOnlineData.CurrentCell, DataGridViewCheckBoxCell)
            Dim k As Long = 0
            For Each row As DataGridViewRow In dgvToeSSOnlineData.Rows
                If row.Index <> cb.RowIndex Then
                    If row.Cells("checkBoxColumn").Value = True Then
                        k += 1
                    End If
                End If
            Next
            If cb.EditingCellValueChanged Then
                If (cb.EditingCellFormattedValue = False) Then
                    headerchkBox.Checked = False
                    k -= 1
                Else
                    k += 1
                    If k = dgvToeSSOnlineData.Rows.Count Then
                        headerchkBox.Checked = True
                    Else
                        headerchkBox.Checked = False
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub lstCustom_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lstCustom.ItemCheck
        Try
            ' ItemCheck fires before the change, so the clicked item is judged by e.NewValue (0 is
            ' Unchecked) and the others by their current state. If any item would end up unticked,
            ' select-all is cleared with chkLod set, so the other items keep their ticks.
            For j As Integer = 0 To lstCustom.Items.Count - 1

                If (j = e.Index) Then
                    If e.NewValue <> 0 Then

                    Else
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                Else
                    If lstCustom.Items(j).Checked = False Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                End If
            Next
            ' Every item is or is about to be ticked. This can raise CheckedChanged with chkLod at
            ' 0, which ticks every item, matching the state just found.
            chkCustomSelectAll.Checked = True
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
End Class
