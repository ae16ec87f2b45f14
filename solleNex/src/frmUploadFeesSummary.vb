' Builds a JSON fee report for the students listed in the grid, sends it to an online service
' through UploadData and marks those students in the school database. View fills the grid through
' viewStudents. Upload checks the network, the grid and the settings that refreshForm loaded, then
' either calls upload directly or opens the login form. upload opens one transaction on conSchool
' and runs one of four generators, chosen by the checked radio button. Each generator reads the
' grid rows plus the tables or SQL from getDetailedFeesSummary, designQry or busFeesToPay, writes
' a file, and leaves strFileName, strStudentId and isJsonGenerated for the later steps. upload
' then authenticates, optionally validates the schedule, uploads, flags the students with
' updateStudents and commits, and rolls back on every other outcome.
Imports System.Data.OleDb

''' <summary>
''' Lists students whose IsInsertedTELVILIOOnline is set, generates one of four fee JSON files for them
''' from the school database, uploads the file, and flags the students written. The form-level
''' fields carry state from generation to upload within one upload() call.
''' </summary>
Public Class frmUploadFeesSummary

    ''' <summary>
    ''' Filter rows, one per customAdd call: the column to filter in Name, an SQL IN condition in
    ''' Condition and the joined ids in Id. customok creates its table, and both customAdd and
    ''' contentDelete work on Tables(0).
    ''' </summary>
    Public dsCustom As New DataSet
    ''' <summary>
    ''' Form-level table that busFeesToPay and getBusFeesSummary overwrite with their month lookup.
    ''' viewStudents, generate_Json_GeneralFeesSummary, getAdmissionTypeId and getCourseId each
    ''' declare a local dt, which hides this field inside them.
    ''' </summary>
    Public dt As New DataTable
    ''' <summary>
    ''' Holds the three-row Code/Code1 table that dsColAdd rebuilds and content fills with brace
    ''' placeholders.
    ''' </summary>
    Private ds As New DataSet
    ''' <summary>
    ''' Supplies the Division, Course and Section values that customAdd compares with cmbString to
    ''' choose which id field and condition it builds.
    ''' </summary>
    Private clscustomarray As New clsCustomArray
    ''' <summary>
    ''' Check box that addCheckBoxToGrid lays over the grid header. HeaderCheckBox_Clicked copies
    ''' its state to the rows, the grid's cell-content handler sets it from the rows, and
    ''' viewStudents clears it whenever the list is reloaded.
    ''' </summary>
    Private headerchkBox As New CheckBox()
    ''' <summary>
    ''' Service address and storage path, both read from settings in refreshForm. isValidUpload
    ''' refuses to upload while either is empty, and authUser and uploadtoeSSOnline pass them on to
    ''' UploadData.
    ''' </summary>
    Private strBaseAddress As String
    Private strBucketName As String

    Private selectedIndex As Integer = 0
    Private ctrl As ComboBox
    Private arrayId As Array
    Private chkcol As DataGridViewCheckBoxColumn
    ''' <summary>
    ''' Comma-joined id lists that customAdd builds, one per filter kind. Each is rebuilt starting
    ''' from the first selected id. When customAdd runs with Index at zero, the loop does not run
    ''' and the field keeps its previous value.
    ''' </summary>
    Private customSectionId As String
    Private customCourseId As String
    Private customDivisionId As String

    ''' <summary>
    ''' Grid column indexes, in the header order that initGrid sets. Column 0 holds
    ''' Students.AdmissionNo, the key that every query and JSON id uses, while column 2 only
    ''' displays AdmissionNoActual. Columns 0 and 6 get zero width, so the key and DivisionID travel
    ''' in hidden cells.
    ''' </summary>
    Private Const cxStdAdmissionNo As Byte = 0
    Private Const cxStdSlNo As Byte = 1
    Private Const cxStdAdmissionNoActual As Byte = 2
    Private Const cxStdClassNo As Byte = 3
    Private Const cxStdName As Byte = 4
    Private Const cxStdDivision As Byte = 5
    Private Const cxStdDivisionId As Byte = 6

    ''' <summary>
    ''' Runs init under a wait cursor. Any exception resets the cursor and goes to errorTrap, so the
    ''' form still opens.
    ''' </summary>
    Private Sub frmUploadFeesSummary_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Cursor = Cursors.WaitCursor
            Call init()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Set-up order: the filter table and the custom list are prepared first, then refreshForm
    ''' loads the settings and builds the empty grid, and dsColAdd fills the placeholder table last.
    ''' </summary>
    Private Sub init()
        showTitleIcon(Me)
        initForm()
        customok()
        listLoad()
        refreshForm()
        dsColAdd()
    End Sub

    Private Sub initForm()
        showTitleIcon(Me)
    End Sub

#Region "Load"


    ''' <summary>
    ''' Gives dsCustom a table with three untyped columns. DataSet.Clear only empties rows, so the
    ''' table added here is the one that later Clear calls leave in place.
    ''' </summary>
    Public Sub customok()
        dsCustom.Clear()
        dsCustom.Tables.Add()
        dsCustom.Tables(0).Columns.Add("Name")
        dsCustom.Tables(0).Columns.Add("Condition")
        dsCustom.Tables(0).Columns.Add("Id")
    End Sub

    ''' <summary>
    ''' Sets up lstCustom as a checked list with an 18-pixel check column, the hidden id column and
    ''' a name column. The header is hidden so only the rows show.
    ''' </summary>
    Private Sub listLoad()
        lstCustom.Columns.Clear()
        lstCustom.CheckBoxes = True
        lstCustom.Columns.Add("Select", 18)
        ' The Id column has width 0, so it is hidden, but SubItems(1) still carries the id that
        ' collectCheckedIds reads.
        lstCustom.Columns.Add("Id", 0)
        lstCustom.Columns.Add("Name", 180)
        lstCustom.GridLines = False
        lstCustom.MultiSelect = False
        lstCustom.FullRowSelect = True
        lstCustom.HeaderStyle = ColumnHeaderStyle.None
    End Sub

    ''' <summary>
    ''' Reloads the installation id, school id, service address and storage path from settings and
    ''' resets the choices. Setting rbtGeneralFees.Checked from code raises no Click event, so
    ''' initGrid is called directly, which also empties any student list already shown.
    ''' </summary>
    Private Sub refreshForm()
        txtInstllationId.Text = getParams("INSTALLATION-ID", conReg, Nothing)
        txteSSSchoolId.Text = geSSSchoolId
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg, Nothing)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg, Nothing)
        pnlCustom.Visible = False
        chkCustomSelectAll.Checked = False
        rbtGeneralFees.Checked = True
        initGrid()

    End Sub

    ''' <summary>
    ''' Tables.Clear runs first, so repeated calls leave exactly one Code/Code1 table in ds before
    ''' content fills it.
    ''' </summary>
    Private Sub dsColAdd()
        ds.Tables.Clear()
        ds.Tables.Add()
        ds.Tables(0).Columns.Add("Code")
        ds.Tables(0).Columns.Add("Code1")
        Call content()
    End Sub

    ''' <summary>
    ''' Adds three rows and sets Code on the first two only, so the third row's Code stays null.
    ''' Code1 is set to an empty string on all three rows.
    ''' </summary>
    Private Sub content()
        For i = 0 To 2
            ds.Tables(0).Rows.Add()
        Next
        ds.Tables(0).Rows(0)("Code") = "{Section}"
        ds.Tables(0).Rows(1)("Code") = "{Course}"

        For i = 0 To 2
            ds.Tables(0).Rows(i)("Code1") = ""
        Next
    End Sub



#End Region

#Region "ControlEvents"


    ''' <summary>
    ''' Rebuilds the grid only when this radio button holds focus, so a Click raised while focus
    ''' sits elsewhere changes nothing. initGrid drops every row, so after switching report type the
    ''' students must be listed again with View before Upload finds any data.
    ''' </summary>
    Private Sub rbtGeneralFees_Click(sender As Object, e As System.EventArgs) Handles rbtGeneralFees.Click
        Try
            If Not IsNothing(Me.ActiveControl) Then


                If Me.ActiveControl.Name = "rbtGeneralFees" Then
                    Me.Cursor = Cursors.WaitCursor
                    initGrid()
                    Me.Cursor = Cursors.Default
                End If


            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Same focus guard and grid reset as the general-fees button, for the detailed fees report.
    ''' </summary>
    Private Sub rbtDetailedFees_Click(sender As Object, e As System.EventArgs) Handles rbtDetailedFees.Click
        Try
            If Not IsNothing(Me.ActiveControl) Then


                If Me.ActiveControl.Name = "rbtDetailedFees" Then
                    Me.Cursor = Cursors.WaitCursor
                    initGrid()
                    Me.Cursor = Cursors.Default
                End If


            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure: network, then grid data, then
    ''' settings. AndAlso keeps isValidUpload from running, and from showing its own message, once
    ''' isUploadable has already refused.
    ''' </summary>
    Private Sub btnUpload_Click(sender As System.Object, e As System.EventArgs) Handles btnUpload.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            If (isNetwork() = True) Then
                If isUploadable() = True AndAlso isValidUpload() = True Then
                    ' A matching setting sends the request straight to upload. Otherwise the login
                    ' form opens modally, strFormName names this form, and upload does not run
                    ' from this handler.
                    If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
                        frmUserLogin.strFormName = Me.Name
                        upload()
                    Else
                        frmUserLogin.strFormName = Me.Name
                        frmUserLogin.ShowDialog()
                        ' ShowDialog blocks until the login form closes, so BringToFront runs only
                        ' after that.
                        frmUserLogin.BringToFront()
                    End If
                End If
            End If
            ' The cursor returns to normal only after upload and its network calls have returned.
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the select-all box from the list: True only when the list has items and every one is
    ''' checked. With three items of which one is unchecked, the loop stops at that item and the
    ''' flag stays False. An empty list also yields False.
    ''' </summary>
    Private Sub checkCustomSelection()
        Dim intI As Integer
        Dim blnFlag As Boolean = True
        For intI = 0 To lstCustom.Items.Count - 1
            If lstCustom.Items(intI).Checked = False Then
                blnFlag = False
                Exit For
            End If
        Next
        If lstCustom.Items.Count = 0 Then
            blnFlag = False
            chkCustomSelectAll.Visible = False
        End If
        chkCustomSelectAll.Visible = True
        chkCustomSelectAll.Checked = blnFlag
    End Sub

    ''' <summary>
    ''' Removes every filter row whose Name equals the argument. Delete only marks each match, and
    ''' the AcceptChanges call at the end turns those marks into removals from the table.
    ''' </summary>
    Private Sub contentDelete(ByVal Name As String)
        If dsCustom.Tables(0).Rows.Count > 0 Then
            For i = 0 To dsCustom.Tables(0).Rows.Count - 1
                If dsCustom.Tables(0).Rows(i)("Name") = Name Then
                    dsCustom.Tables(0).Rows(i).Delete()
                End If
            Next
            dsCustom.AcceptChanges()
        End If
    End Sub

    Private Sub getSectionId()
    End Sub

    Private Sub getCourseId()
    End Sub

    Private Sub getDivisionId()
    End Sub

    Private Sub controlChange()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid columns for the four report types, which share one layout. Rows and
    ''' columns are cleared first, so every call discards the students already listed.
    ''' </summary>
    Private Sub initGrid()

        dgvUploadFeesSummary.Rows.Clear()
        dgvUploadFeesSummary.Columns.Clear()
        dgvUploadFeesSummary.ColumnHeadersDefaultCellStyle.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
        With dgvUploadFeesSummary
            ' Each of the four report types qualifies, so the columns are built whenever any one
            ' of the radio buttons is checked.
            If rbtGeneralFees.Checked Or rbtDetailedFees.Checked Or rbtBusFeesSummary.Checked Or rbtDetailedBusFees.Checked Then
                uDgdfillHeader(dgvUploadFeesSummary, New String() {"Id", "Sl.No.", "Admission No.", "Class No.", "Name", "Division", "DivisionId"})
                ' The width factors line up with the seven headers. The zero entries hide the Id
                ' and DivisionId columns, whose values the generators still read.
                uDgdSetColumnWidthAuto(dgvUploadFeesSummary, New Double() {0, 0.5, 1, 0.8, 2.2, 1.5, 0})
                udgdColumnAlign(dgvUploadFeesSummary, DataGridViewContentAlignment.BottomLeft, New Integer() {1, 2, 4, 3})
                udgdColumnAlign(dgvUploadFeesSummary, DataGridViewContentAlignment.BottomCenter, New Integer() {1})
                ' Every column except DivisionId is made read-only, so the listed data cannot be
                ' edited in place.
                dgvUploadFeesSummary.Columns(cxStdAdmissionNo).ReadOnly = True
                dgvUploadFeesSummary.Columns(cxStdSlNo).ReadOnly = True
                dgvUploadFeesSummary.Columns(cxStdAdmissionNoActual).ReadOnly = True
                dgvUploadFeesSummary.Columns(cxStdClassNo).ReadOnly = True
                dgvUploadFeesSummary.Columns(cxStdName).ReadOnly = True
                dgvUploadFeesSummary.Columns(cxStdDivision).ReadOnly = True
            End If

        End With
    End Sub

#Region "Choose"
    Private Sub addCheckBoxToGrid()

        ' Places the header check box over the header cell of column 2, shifted 42 pixels right
        ' and 2 down. The handler is removed before it is added, so repeated calls do not run
        ' HeaderCheckBox_Clicked more than once per click.
        Dim rect As Rectangle = dgvUploadFeesSummary.GetCellDisplayRectangle(2, -1, True)
        headerchkBox.Size = New Size(18, 18)
        rect.Offset(42, 2)
        headerchkBox.Location = rect.Location
        dgvUploadFeesSummary.Controls.Add(headerchkBox)
        RemoveHandler headerchkBox.Click, AddressOf HeaderCheckBox_Clicked
        AddHandler headerchkBox.Click, AddressOf HeaderCheckBox_Clicked
    End Sub
    Private Sub dgvUploadFeesSummary_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    End Sub

    ''' <summary>
    ''' Copies the header box's state into the checkbox cell of each row that has a serial number.
    ''' EndEdit runs first, committing any cell under edit, so that ending the edit later does not
    ''' overwrite the copied value.
    ''' </summary>
    Private Sub HeaderCheckBox_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim row As DataGridViewRow
        dgvUploadFeesSummary.EndEdit()
        For Each row In dgvUploadFeesSummary.Rows
            If (CStr(row.Cells(cxStdSlNo).Value) <> "") Then
                TryCast(row.Cells("checkBoxColumn"), DataGridViewCheckBoxCell).Value = headerchkBox.Checked
            End If
        Next
    End Sub
    ''' <summary>
    ''' Re-entry guard: lstCustom_ItemCheck sets it to 1 while it changes chkCustomSelectAll, and
    ''' chkCustomSelectAll_CheckedChanged changes the list items only while it is 0.
    ''' </summary>
    Private chkLod As Integer
    ''' <summary>
    ''' Ids of the checked list items. collectCheckedIds resizes the array to the item count, so the
    ''' initial 51 slots matter only before its first call.
    ''' </summary>
    Private checkedIds(50) As Integer
    ''' <summary>
    ''' Number of valid entries at the front of checkedIds. customAdd joins exactly the first Index
    ''' values of the array it is given.
    ''' </summary>
    Private Index As Integer
    ''' <summary>
    ''' Collects the Id sub-item of each checked item into checkedIds and counts them in Index. The
    ''' array is first sized to the list, and SubItems(1) must be numeric text for the Integer
    ''' assignment.
    ''' </summary>
    Private Sub collectCheckedIds()
        ' With an empty list this becomes ReDim checkedIds(-1), an empty array, and the loop below
        ' does nothing.
        ReDim checkedIds(lstCustom.Items.Count - 1)
        Array.Clear(checkedIds, 0, checkedIds.Length)
        Index = 0
        Dim intI As Integer
        For intI = 0 To lstCustom.Items.Count - 1
            If lstCustom.Items(intI).Checked = True Then
                checkedIds(Index) = lstCustom.Items(intI).SubItems(1).Text
                Index = Index + 1
            End If
        Next

    End Sub
    Private cmbString As String
    ''' <summary>
    ''' Joins the first Index ids into the id field chosen by cmbString and appends a filter row.
    ''' For Name "Students.DivisionID" with value {4, 7, 9} and Index 3, customDivisionId becomes
    ''' "4,7,9" and Condition becomes "Students.DivisionID IN(4,7,9) ". If cmbString matches none of
    ''' the three kinds, Condition stays Nothing and the row gets no Id.
    ''' </summary>
    Private Sub customAdd(ByVal Name As String, ByVal value() As Integer)
        Dim Condition As String
        Dim dRow As Integer
        ' Commits pending row changes before the new row is added, so earlier filter rows count as
        ' Unchanged from here on.
        dsCustom.AcceptChanges()
        If cmbString = clscustomarray.Division Then
            For i = 0 To Index - 1
                If i = 0 Then
                    customDivisionId = value(i)
                Else
                    customDivisionId = customDivisionId & "," & value(i)
                End If
            Next
            Condition = Name & " " & "IN(" & customDivisionId & ") "
        ElseIf cmbString = clscustomarray.Course Then
            For i = 0 To Index - 1
                If i = 0 Then
                    customCourseId = value(i)
                Else
                    customCourseId = customCourseId & "," & value(i)
                End If
            Next
            Condition = Name & " " & "IN(" & customCourseId & ") "
        ElseIf cmbString = clscustomarray.Section Then
            For i = 0 To Index - 1
                If i = 0 Then
                    customSectionId = value(i)
                Else
                    customSectionId = customSectionId & "," & value(i)
                End If
            Next
            Condition = Name & " " & "IN(" & customSectionId & ") "
        End If
        ' The row count taken before Rows.Add is the index of the row about to be added.
        dRow = dsCustom.Tables(0).Rows.Count
        dsCustom.Tables(0).Rows.Add()
        dsCustom.Tables(0).Rows(dRow)("Name") = Name
        dsCustom.Tables(0).Rows(dRow)("Condition") = Condition
        If cmbString = clscustomarray.Course Then
            dsCustom.Tables(0).Rows(dRow)("Id") = customCourseId
        ElseIf cmbString = clscustomarray.Division Then
            dsCustom.Tables(0).Rows(dRow)("Id") = customDivisionId
        ElseIf cmbString = clscustomarray.Section Then
            dsCustom.Tables(0).Rows(dRow)("Id") = customSectionId
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Button view click event
    ''' </summary>
    Private Sub btnView_Click(sender As System.Object, e As System.EventArgs) Handles btnView.Click
        Try
            ' viewStudents clears and refills the grid, so an empty grid afterwards means no
            ' student passed the filter.
            viewStudents()

            If dgvUploadFeesSummary.Rows.Count <= 0 Then uMsgI("No data")
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Display list of students at filter.
    ''' </summary>
    Private Sub viewStudents()
        ' A fresh list starts with the header box cleared, because none of the new rows is
        ' selected yet.
        headerchkBox.Checked = False

        Dim strQry As String

        ' Names the StudentRegister table inside the separate Register.mdb file in gDataPath, with
        ' the password produced by Decrypt, so the query below can join a table from a second
        ' database.
        Dim strRegisterTable As String = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "]" & _
        ".StudentRegister"

        ' The leading '' column is unnamed and the loop below never reads it. Courses and the
        ' register are inner joins, so a student without a course or without a register row is
        ' left out. Divisions is a left join, so a student without a division still appears, with
        ' a null Division.
        strQry = "SELECT '',Students.AdmissionNo,Students.AdmissionNoActual, Students.ClassNo, Students.Name,Students.CourseID," & vbNewLine &
                 "        Divisions.Description AS Division,Students.DivisionID FROM (Courses INNER JOIN ((Students LEFT JOIN Divisions ON " & vbNewLine &
                 "            Students.DivisionID = Divisions.DivisionID) INNER JOIN  " &
                 "(SELECT *  FROM " & strRegisterTable & ")AS reg ON " &
                 "Students.AdmissionNo = reg.AdmissionNo) ON Courses.CourseID = Students.CourseID)"
        ' Both bus reports inner join the stop assignments, so only students with a stop are
        ' listed, and a student with two stop rows is listed twice. generate_Json_BusFeesSummary
        ' relies on this when it reads each listed student's first stop row.
        If rbtBusFeesSummary.Checked Or rbtDetailedBusFees.Checked Then
            strQry += " INNER JOIN unStudentBusStop ON Students.AdmissionNo = unStudentBusStop.AdmissionNo  "
        End If
        ' Only students whose IsInsertedTELVILIOOnline is set are listed. The per-report flags
        ' that updateStudents writes play no part here, so the same students reappear after an
        ' upload.
        strQry += " WHERE Students.IsInsertedTELVILIOOnline Is Not Null"

        ' This order (course, then division, then class number, then name) is the order in which
        ' students appear in the grid, and so in each JSON file.
        strQry += " ORDER BY Courses.CourseOrder, Divisions.SlOrder, Students.ClassNo, Students.Name"

        Dim dt As DataTable
        Dim cnt As Long
        Dim dgv As DataGridView
        dt = getDataTable(strQry, Nothing, Nothing)
        dgv = dgvUploadFeesSummary
        dgv.Rows.Clear()
        If dt.Rows.Count > 0 Then
            ' One grid row per record, with serial numbers starting at 1 (cnt + 1). The two
            ' admission numbers are stored raw, while the class number, name, division and
            ' division id pass through uNullStr.
            Do While cnt < dt.Rows.Count
                If cnt >= dgv.Rows.Count Then dgv.Rows.Add()
                dgv.Rows(cnt).Cells(cxStdSlNo).Value = cnt + 1 'SlNo
                dgv.Rows(cnt).Cells(cxStdAdmissionNo).Value = dt.Rows(cnt)("AdmissionNo") 'Admission No.
                dgv.Rows(cnt).Cells(cxStdAdmissionNoActual).Value = dt.Rows(cnt)("AdmissionNoActual") 'Admission No.
                dgv.Rows(cnt).Cells(cxStdClassNo).Value = uNullStr(dt.Rows(cnt)("ClassNo")) 'Class nO.
                dgv.Rows(cnt).Cells(cxStdName).Value = uNullStr(dt.Rows(cnt)("Name")) 'Name
                dgv.Rows(cnt).Cells(cxStdDivision).Value = uNullStr(dt.Rows(cnt)("Division")) 'Division
                dgv.Rows(cnt).Cells(cxStdDivisionId).Value = uNullStr(dt.Rows(cnt)("DivisionID")) 'DivisionID
                cnt = cnt + 1
            Loop
        End If
        dgv = Nothing
    End Sub

    ''' <summary>
    ''' Acts only when the user changed the box itself, so that it holds focus, and chkLod is 0; it
    ''' then checks or unchecks every item. Each item change raises lstCustom_ItemCheck, which sets
    ''' this box again, and that handler raises chkLod around the changes that clear the box so they
    ''' do not restart this loop.
    ''' </summary>
    Private Sub chkCustomSelectAll_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkCustomSelectAll.CheckedChanged
        Try
            Dim intI As Integer
            If Not IsNothing(Me.ActiveControl) Then

                If Me.ActiveControl.Name = "chkCustomSelectAll" Then
                    If chkLod = 0 Then
                        If chkCustomSelectAll.Checked = True Then
                            For intI = 0 To lstCustom.Items.Count - 1
                                lstCustom.Items(intI).Checked = True
                            Next
                        Else
                            For intI = 0 To lstCustom.Items.Count - 1
                                lstCustom.Items(intI).Checked = False
                            Next
                        End If
                    End If
                End If

            End If
            ' chkLod is reset on every pass, so a stale 1 cannot block the next user click.
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try

    End Sub
    ''' <summary>
    ''' ItemCheck fires before the item changes, so the clicked item is judged by e.NewValue while
    ''' the other items are read from their current Checked state. With three items, items 0 and 1
    ''' already checked and item 2 being checked, no unchecked item is found and the select-all box
    ''' is set. Any other unchecked item, or the clicked one going to Unchecked (0), clears the box
    ''' under chkLod = 1.
    ''' </summary>
    Private Sub lstCustom_ItemCheck(sender As Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles lstCustom.ItemCheck

        Dim intI As Integer
        Try

            For intI = 0 To lstCustom.Items.Count - 1
                If intI = e.Index Then
                    If e.NewValue = 0 Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                ElseIf lstCustom.Items(intI).Checked = False Then
                    chkLod = 1
                    chkCustomSelectAll.Checked = False
                    chkLod = 0
                    Exit Sub
                End If
            Next
            chkCustomSelectAll.Checked = True
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the settings and resets the report choice. Because refreshForm calls initGrid, this
    ''' also empties the student list.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As System.Object, e As System.EventArgs) Handles btnRefresh.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Call refreshForm()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
        MyBase.Dispose()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same authentication branch as btnUpload_Click, but without the network and settings checks.
    ''' The login form opens modeless with Show, so this handler returns at once.
    ''' </summary>
    Private Sub btnInstallmentOk_Click(sender As System.Object, e As System.EventArgs)
        Try
            If (isUploadable() = True) Then
                If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
                    frmUserLogin.strFormName = Me.Name
                    upload()
                Else
                    frmUserLogin.strFormName = Me.Name
                    frmUserLogin.Show()
                End If
            End If

        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' True only when the grid has rows and the first row carries an admission key; a blank first
    ''' row counts as no data. In both failing cases it shows "No Data" and returns the default
    ''' False.
    ''' </summary>
    Private Function isUploadable() As Boolean
        Dim blnRtn As Boolean
        With dgvUploadFeesSummary
            If dgvUploadFeesSummary.Rows.Count > 0 Then
                If dgvUploadFeesSummary.Rows(0).Cells(cxStdAdmissionNo).Value.ToString = "" Then
                    uMsgI("No Data")
                Else
                    blnRtn = True
                End If
            Else
                uMsgI("No Data")
                blnRtn = False
            End If
        End With

        Return blnRtn
    End Function

    Private Function isSelected() As Boolean
        Dim blnRtn As Boolean
        Return blnRtn
    End Function

#End Region

#Region "Upload Fees Summary"


    Public Sub upload()
        ' trans records whether dbTrans is still open. Each Commit or Rollback below clears it, so
        ' the Catch rolls back only a transaction that no other step has ended.
        Dim dbTrans As OleDbTransaction = Nothing
        Dim trans As Boolean = False

        Dim strError As String = ""
        Try
            ' The grid and settings checks are repeated here, so upload refuses an empty grid or
            ' missing settings whichever caller runs it.
            If (dgvUploadFeesSummary.Rows.Count > 0) Then

                If isUploadable() = True Then
                    If isValidUpload() Then
                        Cursor = Cursors.WaitCursor
                        ' One transaction covers every read in the generators and the final flag
                        ' update. OleDb requires each command on a connection with an open
                        ' transaction to carry that transaction, which is why dbTrans is passed
                        ' down to every query.
                        dbTrans = conSchool.BeginTransaction
                        trans = True
                        ' Cleared first, so that the upload can continue only when a generator has
                        ' actually written a student object.
                        isJsonGenerated = False

                        Dim column_name As String
                        Dim strValidScheduleColumn As String
                        Dim blnValidateScehdule As Boolean

                        ' Each branch writes its own file and picks three things: the flag column,
                        ' the schedule name used for validation, and the setting that turns
                        ' validation on. Both detailed branches call getDetailedFeesSummary first,
                        ' because their generators only filter the tables it fills.
                        If rbtGeneralFees.Checked = True Then
                            generate_Json_GeneralFeesSummary(CLng(txtInstllationId.Text), dbTrans)
                            column_name = "IsFeesSummaryInsertedTELVILIOOnline"
                            strValidScheduleColumn = "VALID_FEES_SCHEDULE"
                            ' CBool turns the setting text into the validation switch. Text such
                            ' as "True" or "False" converts; any other text throws, and the Catch
                            ' then rolls back.
                            blnValidateScehdule = CBool(getParams("TELVILIO_ONLINE_FEES_UPLOAD", conReg, Nothing))
                        ElseIf rbtDetailedFees.Checked = True Then
                            getDetailedFeesSummary(CLng(txtInstllationId.Text), dbTrans)
                            generate_Json_DetailedFeesSummary(dbTrans)
                            column_name = "IsDetailedFeesSummaryInsertedTELVILIOOnline"
                            strValidScheduleColumn = "VALID_FEES_SCHEDULE"
                            blnValidateScehdule = CBool(getParams("TELVILIO_ONLINE_FEES_UPLOAD", conReg, Nothing))

                        ElseIf rbtBusFeesSummary.Checked = True Then
                            generate_Json_BusFeesSummary(CLng(txtInstllationId.Text), dbTrans)
                            column_name = "IsBusFeesSummaryInsertedTELVILIOOnline"
                            strValidScheduleColumn = "VALID_BUS_SCHEDULE"
                            blnValidateScehdule = CBool(getParams("TELVILIO_ONLINE_BUSFEES_UPLOAD", conReg, Nothing))

                        ElseIf rbtDetailedBusFees.Checked = True Then
                            getDetailedFeesSummary(CLng(txtInstllationId.Text), dbTrans)
                            generate_Json_DetailedBusFeesSummary(dbTrans)
                            column_name = "IsDetailedBusFeesSummaryInsertedTELVILIOOnline"
                            strValidScheduleColumn = "VALID_BUS_SCHEDULE"
                            blnValidateScehdule = CBool(getParams("TELVILIO_ONLINE_BUSFEES_UPLOAD", conReg, Nothing))
                        End If

                        ' Continues only when the generator wrote at least one student object.
                        ' Otherwise the Else branch names the empty report and rolls back.
                        If isJsonGenerated = True.ToString Then

                            ' Without a network connection the transaction is rolled back here and
                            ' no message is shown.
                            If isNetwork() = True Then
                                ' authUser asks the service to check the stored credentials and
                                ' leaves its reply in strOnlineResponse. If this check fails,
                                ' showFailedMessage displays that reply.
                                If authUser("PHOTO_UPLOAD") Then
                                    Dim blnIsValidUpload As Boolean

                                    ' Schedule validation runs only when the setting read above is
                                    ' on, and validUploadtoeSSOnline sends the schedule name as
                                    ' its action key.
                                    If blnValidateScehdule = True Then
                                        blnIsValidUpload = validUploadtoeSSOnline(strValidScheduleColumn)
                                    Else
                                        blnIsValidUpload = True
                                    End If
                                    If blnIsValidUpload = True Then
                                        ' The file named by strFileName is sent only after
                                        ' authentication and validation have both passed.
                                        If uploadtoeSSOnline(strError) Then
                                            ' The flags are written inside the transaction and
                                            ' committed only after the service has accepted the
                                            ' file, so a refused upload leaves no student flagged.
                                            updateStudents(column_name, dbTrans)
                                            dbTrans.Commit()
                                            trans = False
                                            ' Passes the same literal that btnUpload_Click and
                                            ' btnInstallmentOk_Click compare with
                                            ' TELVILIO_ONLINE_ISAUTHENTICATEDUSER.
                                            UpdateParams("z†‰‰|z‹")
                                            uMsgI("Uploaded Successfully")
                                            startTimer()
                                            ' The grid is reloaded after success. Because it lists
                                            ' students by IsInsertedTELVILIOOnline, the same
                                            ' students show again.
                                            viewStudents()

                                        Else
                                            ' The service refused the file: the flags are not
                                            ' written, and the service's reply is shown.
                                            dbTrans.Rollback()
                                            trans = False
                                            showFailedMessage(strOnlineResponse)
                                        End If

                                    Else
                                        ' Validation failed. A reply containing "fail" blocks the
                                        ' upload and shows the online-payment message. A reply
                                        ' saying the fees module is not taken uploads anyway and
                                        ' then passes FALSE to both fees-upload helpers. Any other
                                        ' reply rolls back and shows the reply.
                                        If strOnlineResponse.Contains("fail") Then
                                            UpdateParams("z†‰‰|z‹")
                                            uMsgE("Cannot upload, Online Payment exist")
                                            startTimer()
                                            dbTrans.Rollback()
                                            trans = False
                                        ElseIf blnValidateScehdule = "TRUE" And strOnlineResponse.Contains("Fees Module is not taken!!") Then
                                            If uploadtoeSSOnline(strError) Then
                                                updateStudents(column_name, dbTrans)
                                                dbTrans.Commit()
                                                trans = False
                                                UpdateParams("z†‰‰|z‹")
                                                UpdateParamsFeesUpload("FALSE")
                                                UpdateParamsBusFeesUpload("FALSE")
                                                uMsgI("Uploaded Successfully")
                                                startTimer()
                                                viewStudents()

                                            Else
                                                dbTrans.Rollback()
                                                trans = False
                                                showFailedMessage(strOnlineResponse)
                                            End If
                                        Else
                                            dbTrans.Rollback()
                                            trans = False
                                            showFailedMessage(strOnlineResponse)
                                        End If

                                    End If
                                Else
                                    ' Authentication failed: the work is rolled back and the reply
                                    ' stored by authUser is shown.
                                    dbTrans.Rollback()
                                    trans = False
                                    showFailedMessage(strOnlineResponse)
                                End If
                            Else
                                dbTrans.Rollback()
                                trans = False
                            End If
                        Else
                            ' No object was written: the message names the report type, the unused
                            ' transaction is rolled back and the login form is closed.
                            If rbtGeneralFees.Checked = True Then
                                uMsgI("No General Fees Summary to upload")
                            ElseIf rbtDetailedFees.Checked = True Then
                                uMsgI("No Detailed Fees Summary to upload")
                            ElseIf rbtBusFeesSummary.Checked = True Then
                                uMsgI("No Bus Fees Summary to upload")
                            ElseIf rbtDetailedBusFees.Checked = True Then
                                uMsgI("No Detailed Bus Fees Summary to upload")
                            End If
                            dbTrans.Rollback()
                            trans = False
                            frmUserLogin.Close()
                        End If
                        Cursor = Cursors.Default
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception raised before a Commit or Rollback ends up here, so the transaction is
            ' undone and the message goes to errorTrap.
            If trans = True Then
                dbTrans.Rollback() 'roll back
            End If
            errorTrap(ex.Message, "Item")
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Fills an UploadData request and calls IsAuthenticatedUser. The request carries the school id
    ''' setting, the installation id (CInt throws on non-numeric text), the academic year, the
    ''' action key, the address, the storage path, and isAuthenticatedUser as the password. A
    ''' nonzero result counts as success. The reply text is copied into strOnlineResponse before the
    ''' object is dropped. With no As clause, the function returns an Object holding the Boolean.
    ''' </summary>
    Private Function authUser(fileActionKey As String)
        Dim blnRtn As Object
        Dim ue As New telviLioOnline.UploadData
        ue.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        ue.installationId = CInt(txtInstllationId.Text)
        ue.academicYear = gAcademicYearDesc
        ue.fileActionKey = fileActionKey
        ue.baseAddress = strBaseAddress
        ue.bucketName = strBucketName
        ue.password = isAuthenticatedUser
        Dim intRes As Integer = ue.IsAuthenticatedUser()
        strOnlineResponse = ue.onlineResponse
        ue = Nothing
        blnRtn = IIf(intRes = 0, False, True)

        Return blnRtn
    End Function

    ''' <summary>
    ''' Sets the given flag column to 'Y' for every admission number in strStudentId; with
    ''' "101,102,105" the WHERE becomes AdmissionNo IN (101,102,105). An empty list skips the
    ''' statement, so no "IN ()" is ever sent. fieldName goes straight into the SQL, so it must be
    ''' one of the four column names that upload chooses.
    ''' </summary>
    Private Sub updateStudents(ByVal fieldName As String, ByVal tranObj As OleDbTransaction)
        Dim strQuery As String
        Dim cmd As New OleDbCommand
        If strStudentId <> "" Then
            strQuery = "UPDATE Students SET " & fieldName & " = 'Y'" &
                       " WHERE AdmissionNo IN (" & strStudentId & ")"
            cmd = New OleDbCommand(strQuery, conSchool, tranObj)
            cmd.ExecuteNonQuery()
        End If

        cmd.Dispose()
    End Sub

    ''' <summary>
    ''' Comma-separated admission numbers of the students in the current file. Each generator resets
    ''' it and updateStudents reads it. The detailed generators add every listed student before
    ''' looking at bills. The bus summary adds a student once per month written, and the repeats do
    ''' no harm inside IN.
    ''' </summary>
    Private strStudentId As String
    ''' <summary>
    ''' Set by a generator once it writes a student object. upload reads it to decide whether there
    ''' is anything to send.
    ''' </summary>
    Private isJsonGenerated As Boolean
    ''' <summary>
    ''' Admission numbers found in the deleted-bill tables for receipts that the detailed generators
    ''' wrote. Each of these students later gets an empty object in the same file.
    ''' </summary>
    Private strDeletedAdmissionNo As String


    ' PRIVATE VARIABLES FOR FEES SCHEDULE
    Private dtGeneralFees As DataTable
    ''' <summary>
    ''' Bill headers and bill lines that getDetailedFeesSummary loads for all students; the detailed
    ''' generators filter them per student and per bill through DataViews.
    ''' generate_Json_BusFeesSummary also reuses dtBusFees for each student's month list.
    ''' </summary>
    Private dtGeneralFeesDetails As DataTable
    Private dtBusFees As DataTable
    Private dtBusFeesDetails As DataTable
    Private dtMiscellaneous As DataTable
    Private dtMiscellaneousDetails As DataTable
#Region "Get table for reupload"
    ''' <summary>
    ''' Loads six whole tables inside the upload transaction, one query each: fee bills and their
    ''' lines, bus bills and their lines, and miscellaneous bills and their lines. Errors go to
    ''' errorTrap and are not rethrown, so upload still goes on to the generator.
    ''' </summary>
    Private Sub getDetailedFeesSummary(ByVal installationId As Long, ByVal tranObj As OleDbTransaction)

        Try

            Dim strFeesQry As String
            ' One row per fee bill with its lines summed. Bounced cheques are left out, and
            ' cancelled bills are kept with their Cancelled value. BillNoSeries sits in the GROUP
            ' BY so that ORDER BY can use it, which puts the newest bills first.
            strFeesQry = _
            "SELECT unFeesCollection.BillNoId, unFeesCollection.BillNo, unFeesCollection.AdmissionNo, " &
            " unFeesCollection.Fine, unFeesCollection.Discount, Sum(unFeesCollectionDet.Amount) AS SumOfAmount, " &
            " unFeesCollection.ColDate,unFeesCollection.Cancelled " &
            "FROM unFeesCollection INNER JOIN unFeesCollectionDet ON " &
            " unFeesCollection.BillNoId = unFeesCollectionDet.BillNoId   WHERE  " &
            " unFeesCollection.BouncedCheque = 'N' " &
            " GROUP BY unFeesCollection.BillNoId, unFeesCollection.BillNo, " &
            " unFeesCollection.AdmissionNo, unFeesCollection.Fine, unFeesCollection.Discount, " &
            " unFeesCollection.ColDate, unFeesCollection.Cancelled ,unFeesCollection.BillNoSeries " &
            " ORDER BY unFeesCollection.ColDate DESC , unFeesCollection.BillNoSeries DESC"
            dtGeneralFees = New DataTable
            dtGeneralFees = getDataTable(strFeesQry, conSchool, tranObj)

            ' Every fee bill line with its fee and installment names, ordered by installment order
            ' and then fee order. The generator filters these lines by BillNoId, so each bill's
            ' BillDetails come out in that order.
            strFeesQry =
        "SELECT unFeesMaster.FeesName, unFeesMaster.FeesOrder," &
        "unInstallmentMaster.InstallmentName, unFeesCollectionDet.Amount  , unFeesCollectionDet.BillNoId " &
        "FROM unFeesMaster INNER JOIN (unInstallmentMaster  " &
        "INNER JOIN unFeesCollectionDet ON unInstallmentMaster.InstallmentId = " &
        " unFeesCollectionDet.InstallmentId) ON unFeesMaster.FeesId = unFeesCollectionDet.FeesId " &
        " ORDER BY unInstallmentMaster.InstallmentOrder, unFeesMaster.FeesOrder "
            dtGeneralFeesDetails = New DataTable
            dtGeneralFeesDetails = getDataTable(strFeesQry, conSchool, tranObj)

            ' Bus bills summarised the same way as fee bills: bounced cheques excluded, cancelled
            ' bills kept with their flag, newest first.
            strFeesQry =
            "SELECT unBusFeesCollection.BillNoId, unBusFeesCollection.BillNo, unBusFeesCollection.ColDate, " &
            " unBusFeesCollection.AdmissionNo, unBusFeesCollection.Fine, unBusFeesCollection.Discount, " &
            " Sum(unBusFeesCollectionDet.Amount) AS SumOfAmount,unBusFeesCollection.Cancelled" &
            " FROM unBusFeesCollection INNER JOIN " &
            " unBusFeesCollectionDet ON unBusFeesCollection.BillNoId = unBusFeesCollectionDet.BillNoId   WHERE  " &
            " unBusFeesCollection.BouncedCheque = 'N' " &
            " GROUP BY unBusFeesCollection.BillNoId, unBusFeesCollection.BillNo, unBusFeesCollection.ColDate, " &
            " unBusFeesCollection.AdmissionNo, unBusFeesCollection.Fine, unBusFeesCollection.Discount, " &
            " unBusFeesCollection.BillNoSeries,unBusFeesCollection.Cancelled ORDER BY unBusFeesCollection.ColDate DESC , " &
            " unBusFeesCollection.BillNoSeries DESC "

            dtBusFees = New DataTable
            dtBusFees = getDataTable(strFeesQry, conSchool, tranObj)
            ' Bus bill lines with their month names, ordered by month order, for the detailed bus
            ' report.
            strFeesQry =
            "SELECT unBusFeesCollectionDet.Amount, unBusMonths.BusMonthName, unBusFeesCollectionDet.BillNoId " &
            " FROM unBusMonths INNER JOIN unBusFeesCollectionDet ON unBusMonths.MonthId = " &
            " unBusFeesCollectionDet.MonthId ORDER BY unBusMonths.BusMonthOrder "
            dtBusFeesDetails = New DataTable
            dtBusFeesDetails = getDataTable(strFeesQry, conSchool, tranObj)

            'MiscFees
            strFeesQry =
                "SELECT unMiscFeesCollection.BillNoId, unMiscFeesCollection.BillNo, unMiscFeesCollection.ColDate, " &
                " Sum(unMiscFeesCollectionDet.Amount) AS SumOfAmount, unMiscFeesCollection.AdmissionNo" &
                " FROM unMiscFeesCollection INNER JOIN " &
                " unMiscFeesCollectionDet ON unMiscFeesCollection.BillNoId = unMiscFeesCollectionDet.BillNoId " &
                " GROUP BY " &
                " unMiscFeesCollection.AdmissionNo,unMiscFeesCollection.BillNoId, unMiscFeesCollection.BillNo, unMiscFeesCollection.ColDate, " &
                " unMiscFeesCollection.BillNoSeries ORDER BY unMiscFeesCollection.ColDate DESC , " &
                " unMiscFeesCollection.BillNoSeries DESC"
            ' Unlike the two bill queries above, the miscellaneous bills query has no
            ' BouncedCheque filter and no Cancelled column.
            dtMiscellaneous = New DataTable
            dtMiscellaneous = getDataTable(strFeesQry, conSchool, tranObj)

            strFeesQry =
                "SELECT unMiscFeesCollectionDet.Amount, unFeesMaster.FeesName, unMiscFeesCollectionDet.BillNoId " &
              " FROM unFeesMaster INNER JOIN unMiscFeesCollectionDet ON unFeesMaster.FeesId = " &
              " unMiscFeesCollectionDet.FeesId ORDER BY unFeesMaster.FeesOrder"
            dtMiscellaneousDetails = New DataTable
            dtMiscellaneousDetails = getDataTable(strFeesQry, conSchool, tranObj)

        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

#End Region

#Region "Generate Json code"

    ''' <summary>
    ''' Folder and file name of the JSON file, set by whichever generator runs. uploadtoeSSOnline
    ''' sends strFileName with its request.
    ''' </summary>
    Private uploadFolder As String
    Private strFileName As String
    ''' <summary>
    ''' File number used by the three generators that rely on this form-level field;
    ''' generate_Json_GeneralFeesSummary declares its own.
    ''' </summary>
    Private fileNum As Long


    ''' <summary>
    ''' Reply text from the last UploadData call, kept so that upload can test it and show it.
    ''' </summary>
    Private strOnlineResponse As String
    ' PRIVATE VARIABLES FOR STUDENT BASIC INFORMATIONS

    Private concessionAmt As Long
    ''' <summary>
    ''' Result field of getDeletedBills and getDeletedBusBills. The generators declare a local
    ''' strAdmissionNo of their own, which hides this field inside them.
    ''' </summary>
    Private strAdmissionNo As String
    ''' <summary>
    ''' Writes one JSON object per fee bill of each listed student, with the bill's lines nested in
    ''' BillDetails. It then writes one empty object for each student found only through a deleted
    ''' receipt. Print adds no line breaks, so the whole array lands on a single line. The grid loop
    ''' stops at the first row with an empty admission key.
    ''' </summary>
    Private Sub generate_Json_DetailedFeesSummary(ByVal tranObj As OleDb.OleDbTransaction)

        Dim dblTotalAmt As Double
        Dim dvBillDetails As DataView
        Dim dvFeesDetails As DataView
        Dim strPrvAdmissionNo As String
        Try
            Dim strBillNo As String

            strStudentId = ""

            strDeletedAdmissionNo = ""

            ' Creates the per-installation upload folder when it is missing; the file name also
            ' starts with the installation id.
            uploadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\"
            My.Computer.FileSystem.CreateDirectory(uploadFolder)
            strFileName = txtInstllationId.Text & "_detailed_fees_summary.json"

            With dgvUploadFeesSummary

                If .Rows.Count > 0 Then
                    fileNum = FreeFile()
                    ' OpenMode.Output creates the file, or overwrites an earlier file of the same
                    ' name.
                    FileOpen(fileNum, uploadFolder & strFileName, OpenMode.Output)
                    Try
                    Print(fileNum, "[")
                    For intRowIndx = 0 To .Rows.Count - 1

                        If .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString = "" Then
                            Exit For
                        Else
                            If strStudentId <> "" Then strStudentId += ","
                            strStudentId &= .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value
                            dvBillDetails = New DataView(dtGeneralFees)
                            Dim strAdmissionNo As Object = .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value
                            ' RowFilter compares AdmissionNo as a number, so the admission key
                            ' must be numeric text. A student with no bills writes nothing but has
                            ' already been added to strStudentId.
                            dvBillDetails.RowFilter = "AdmissionNo=" & strAdmissionNo & ""

                            If dvBillDetails.Count > 0 Then
                                For intB = 0 To dvBillDetails.Count - 1
                                    ' strPrvAdmissionNo holds the admission number of the last object
                                    ' written. Once it is set, an object is open and gets "},"
                                    ' before the next "{".
                                    If strPrvAdmissionNo <> "" Then Print(fileNum, "},")

                                    ' Each bill opens its own object. The OfflineStudentId that
                                    ' follows joins the installation id and the admission number
                                    ' with no separator, so installation 12 and admission 345 give
                                    ' the bare number 12345.
                                    Print(fileNum, "{")

                                    'Id
                                    '.Rows(intRowIndx).Cells(0).Value - Admission Number
                                    Print(fileNum, Chr(34) & "OfflineStudentId" & Chr(34) & ":" & txtInstllationId.Text & .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString & ",")

                                    ' DivisionId is built the same way, installation id followed
                                    ' by division id (12 and 7 give 127), and becomes null when
                                    ' the hidden division cell is empty.
                                    If .Rows(intRowIndx).Cells(cxStdDivisionId).Value.ToString = "" Then
                                        Print(fileNum, Chr(34) & "DivisionId" & Chr(34) & ":null,")
                                    Else
                                        Print(fileNum, Chr(34) & "DivisionId" & Chr(34) & ":" & txtInstllationId.Text & .Rows(intRowIndx).Cells(cxStdDivisionId).Value.ToString & ",")
                                    End If

                                    ' In a .NET custom format each "/" is replaced by the current
                                    ' culture's date separator. ReceiptDate below uses ColDate's
                                    ' default string form.
                                    Print(fileNum, Chr(34) & "UploadedDate" & Chr(34) & ":" & Chr(34) & Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & Chr(34) & ",")
                                    Print(fileNum, Chr(34) & "ReceiptDate" & Chr(34) & ":" & Chr(34) & dvBillDetails.Item(intB).Item("ColDate").ToString & Chr(34) & ",")
                                    Print(fileNum, Chr(34) & "ReceiptNo" & Chr(34) & ":" & Chr(34) & dvBillDetails.Item(intB).Item("BillNo").ToString & Chr(34) & ",")
                                    strBillNo = dvBillDetails.Item(intB).Item("BillNo").ToString

                                    ' The receipt total is the summed lines plus the fine minus
                                    ' the discount: 1500 + 50 - 100 gives 1450.
                                    dblTotalAmt = dvBillDetails.Item(intB).Item("SumOfAmount") + dvBillDetails.Item(intB).Item("Fine") _
                                               - dvBillDetails.Item(intB).Item("Discount")
                                    Print(fileNum, Chr(34) & "TotalAmount" & Chr(34) & ":" & dblTotalAmt.ToString & ",")

                                    Print(fileNum, Chr(34) & "Fine" & Chr(34) & ":" & dvBillDetails.Item(intB).Item("Fine").ToString & ",")

                                    Print(fileNum, Chr(34) & "Subsidy" & Chr(34) & ":" & dvBillDetails.Item(intB).Item("Discount").ToString & ",")

                                    ' Any non-empty Cancelled value is sent as the quoted text
                                    ' "true", and an empty one as an empty string.
                                    If dvBillDetails.Item(intB).Item("Cancelled").ToString <> "" Then
                                        Dim ax As Boolean = True
                                        Print(fileNum, Chr(34) & "Cancelled" & Chr(34) & ":" & Chr(34) & ax.ToString.ToLower & Chr(34) & ",")
                                    Else
                                        Print(fileNum, Chr(34) & "Cancelled" & Chr(34) & ":" & Chr(34) & "" & Chr(34) & ",")
                                    End If

                                    dvFeesDetails = New DataView(dtGeneralFeesDetails)

                                    ' Selects the lines of this bill only; a bill with no lines
                                    ' gets no BillDetails key.
                                    dvFeesDetails.RowFilter = "BillNoId=" & dvBillDetails.Item(intB).Item("BillNoId") & ""

                                    If dvFeesDetails.Count > 0 Then
                                        Print(fileNum, Chr(34) & "BillDetails" & Chr(34) & ":[")
                                        For intD = 0 To dvFeesDetails.Count - 1
                                            If intD > 0 Then Print(fileNum, "},")

                                            Print(fileNum, "{")
                                            Print(fileNum, Chr(34) & "InstallmentName" & Chr(34) & ":" & Chr(34) & dvFeesDetails.Item(intD).Item("InstallmentName").ToString & Chr(34) & ",")

                                            Print(fileNum, Chr(34) & "FeeName" & Chr(34) & ":" & Chr(34) & dvFeesDetails.Item(intD).Item("FeesName").ToString & Chr(34) & ",")

                                            ' A null amount is replaced by "0.00" in the
                                            ' underlying dtGeneralFeesDetails row, so later reads
                                            ' of that row see it too.
                                            If uNullStr(dvFeesDetails.Item(intD).Item("Amount")) = "" Then dvFeesDetails.Item(intD).Item("Amount") = "0.00"

                                            concessionAmt = 0

                                            ' FeesDue and AmountPaid both come from the line
                                            ' amount, and AmountPaid passes through
                                            ' formatToCurrency. The concession is written as 0
                                            ' every time.
                                            Print(fileNum, Chr(34) & "FeesDue" & Chr(34) & ":" & dvFeesDetails.Item(intD).Item("Amount").ToString & ",")

                                            concessionAmt = 0

                                            Print(fileNum, Chr(34) & "FeesConcessionAmount" & Chr(34) & ":" & concessionAmt & ",")
                                            Print(fileNum, Chr(34) & "AmountPaid" & Chr(34) & ":" & formatToCurrency(dvFeesDetails.Item(intD).Item("Amount")) & ",")

                                            Print(fileNum, Chr(34) & "SerialOrder" & Chr(34) & ":" & dvFeesDetails.Item(intD).Item("FeesOrder").ToString & " ")

                                        Next
                                        Dim strDeletedAdmisionNo As String 'Deleted Bill Admission Number
                                        ' Looks up the last receipt number written among the
                                        ' deleted fee bills. If that deleted receipt belongs to a
                                        ' different student, that student's number is added to
                                        ' strDeletedAdmissionNo, for example "205", and later
                                        ' "205,310".
                                        strDeletedAdmisionNo = CStr(getDeletedBills(strBillNo, tranObj))
                                        If .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString <> strDeletedAdmisionNo Then
                                            If strDeletedAdmisionNo <> "" Then
                                                If strDeletedAdmissionNo = "" Then
                                                    strDeletedAdmissionNo = strDeletedAdmisionNo
                                                Else
                                                    strDeletedAdmissionNo = strDeletedAdmissionNo & "," & strDeletedAdmisionNo
                                                End If
                                            End If
                                        End If
                                        ' Closes the last line object and the BillDetails array.
                                        ' The bill object itself stays open until the next "}," or
                                        ' the final "}".
                                        Print(fileNum, "}")
                                        Print(fileNum, "]")

                                    End If
                                    strPrvAdmissionNo = .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString
                                Next
                                isJsonGenerated = True
                            End If
                        End If

                    Next
                    If strDeletedAdmissionNo <> "" Then

                        ' Each deleted student gets an object with empty receipt fields, zero
                        ' amounts and an empty BillDetails array. A number equal to the one
                        ' written just before is skipped, so "205,205,310" yields objects for 205
                        ' and 310 only, while repeats that are not adjacent are written again.
                        Dim strDeltedAdmission() As String = strDeletedAdmissionNo.Split(",")
                        For intLoop = 0 To strDeltedAdmission.Length - 1
                            dvBillDetails = New DataView(dtGeneralFees)
                            Dim deletedAdmission As String = strDeltedAdmission(intLoop).ToString
                            If deletedAdmission <> strPrvAdmissionNo Then
                                If deletedAdmission <> "" Then
                                    dvBillDetails.RowFilter = "AdmissionNo=" & deletedAdmission & ""
                                End If
                                If strPrvAdmissionNo <> "" Then Print(fileNum, "},")
                                Dim dtDivisionDetails As DataTable
                                ' DivisionID is read from Students here because a deleted student
                                ' need not be in the grid; no row, or an empty value, gives null.
                                dtDivisionDetails = getDataTable("SELECT DivisionID FROM Students WHERE AdmissionNo = " & deletedAdmission, conSchool, tranObj)

                                Print(fileNum, "{")
                                Print(fileNum, Chr(34) & "OfflineStudentId" & Chr(34) & ":" & txtInstllationId.Text & strDeltedAdmission(intLoop).ToString & ",")
                                If dtDivisionDetails.Rows.Count > 0 Then
                                    If dtDivisionDetails.Rows(0)("DivisionID").ToString Is DBNull.Value Or dtDivisionDetails.Rows(0)("DivisionID").ToString = "" Then
                                        Print(fileNum, Chr(34) & "DivisionId" & Chr(34) & ":null,")
                                    Else
                                        Print(fileNum, Chr(34) & "DivisionId" & Chr(34) & ":" & txtInstllationId.Text & dtDivisionDetails.Rows(0)("DivisionID").ToString & ",")
                                    End If
                                Else
                                    Print(fileNum, Chr(34) & "DivisionId" & Chr(34) & ":null,")
                                End If
                                ' UploadedDate is sent empty for these objects, unlike the bill
                                ' objects.
                                Print(fileNum, Chr(34) & "UploadedDate" & Chr(34) & ":" & Chr(34) & "" & Chr(34) & ",")
                                Print(fileNum, Chr(34) & "ReceiptDate" & Chr(34) & ":" & Chr(34) & "" & Chr(34) & ",")
                                Print(fileNum, Chr(34) & "ReceiptNo" & Chr(34) & ":" & Chr(34) & "" & Chr(34) & ",")
                                Print(fileNum, Chr(34) & "TotalAmount" & Chr(34) & ":0.00,")
                                Print(fileNum, Chr(34) & "Fine" & Chr(34) & ":0.00,")
                                Print(fileNum, Chr(34) & "Subsidy" & Chr(34) & ":0.00,")
                                Print(fileNum, Chr(34) & "Cancelled" & Chr(34) & ":" & Chr(34) & "" & Chr(34) & ",")
                                Print(fileNum, Chr(34) & "BillDetails" & Chr(34) & ":[")

                                Print(fileNum, "]")
                                isJsonGenerated = True
                            End If
                            strPrvAdmissionNo = strDeltedAdmission(intLoop).ToString
                        Next
                    End If
                    ' strPrvAdmissionNo stays empty only when no object was written. The file then
                    ' holds just "[", and isJsonGenerated is cleared so nothing is uploaded.
                    If strPrvAdmissionNo <> "" Then

                        Print(fileNum, "}")
                        Print(fileNum, "]")
                    Else
                        isJsonGenerated = False
                    End If
                    FileClose(fileNum)
                    Catch ex As Exception
                        ' On any write error the file is closed, the flag is cleared, and the
                        ' exception is rethrown so that upload's Catch rolls back.
                        FileClose(fileNum)
                        isJsonGenerated = False
                        Throw
                    End Try
                Else
                    isJsonGenerated = False
                End If

            End With

        Catch ex As Exception
            ' upload() rolls back and reports the error.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes one object per listed student who is not in unStudentsAvoided and has fee rows from
    ''' designQry, each holding an InstallmentDetails array of installment objects with their fees.
    ''' Amount, Paid and Balance come straight from the designQry columns, so FeesDue equals
    ''' Balance, and Concession is 0 every time.
    ''' </summary>
    Private Sub generate_Json_GeneralFeesSummary(ByVal installationId As Long, ByVal tranObj As OleDbTransaction)


        strStudentId = ""

        My.Computer.FileSystem.CreateDirectory("C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\")

        uploadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\"
        strFileName = txtInstllationId.Text & "_general_feesSummary.json"

        Dim fileNum As Integer
        Dim strPrv As String

        With dgvUploadFeesSummary

            If .Rows.Count > 0 Then
                fileNum = FreeFile()
                FileOpen(fileNum, uploadFolder & strFileName, OpenMode.Output)
                Try
                Print(fileNum, "[")
                For intRowIndx = 0 To .Rows.Count - 1

                    If .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString = "" Then
                        Exit For
                    Else
                        ' Avoided students get no object and no flag. For each other student, the
                        ' designQry SQL for that admission number runs inside the transaction.
                        If studentAvoidedFromFees(CLng(.Rows(intRowIndx).Cells(cxStdAdmissionNo).Value), tranObj) = False Then
                            Dim strqry As String = designQry(CLng(.Rows(intRowIndx).Cells(cxStdAdmissionNo).Value), tranObj)
                            Dim dt As New DataTable
                            dt = getDataTable(strqry, conSchool, tranObj)
                            If dt.Rows.Count > 0 Then

                                ' strPrv holds the last student written; once it is set, the
                                ' previous object is closed with "}," before the next one opens.
                                If strPrv <> "" Then Print(fileNum, "},")
                                Print(fileNum, "{")

                                'Id
                                '.Rows(intRowIndx).Cells(0).Value - Admission Number
                                Print(fileNum, Chr(34) & "OfflineStudentId" & Chr(34) & ":" & txtInstllationId.Text & .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString & ",")

                                'Generate current Date.
                                Print(fileNum, Chr(34) & "UploadedDate" & Chr(34) & ":" & Chr(34) & Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & Chr(34) & ",")

                                ' Only students with at least one fee row join strStudentId here,
                                ' so only they are flagged later.
                                If strStudentId <> "" Then strStudentId += ","
                                strStudentId &= .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value

                                Print(fileNum, Chr(34) & "InstallmentDetails" & Chr(34) & ":[")
                                For intCol = 0 To dt.Rows.Count - 1
                                    If intCol > 0 Then Print(fileNum, "},")

                                    Dim dvFeesDetails As New DataView(dt)
                                    Dim cmbInstId As Object = dt.Rows(intCol)("InstallmentId")
                                    dvFeesDetails.RowFilter = "InstallmentId=" & dt.Rows(intCol)("InstallmentId") & ""

                                    Print(fileNum, "{")
                                    ' replaceJson escapes backslashes, slashes and quotes in the
                                    ' names before they are placed between quotes.
                                    Print(fileNum, Chr(34) & "InstallmentName" & Chr(34) & ":" & Chr(34) & replaceJson(dt.Rows(intCol)("InstallmentName").ToString) & Chr(34) & ",")

                                    Print(fileNum, Chr(34) & "Fees" & Chr(34) & ":[")
                                    Dim instFeesCount As Long = 0
                                    For intC = 0 To dvFeesDetails.Count - 1

                                        If instFeesCount > 0 Then Print(fileNum, "},")
                                        instFeesCount = instFeesCount + 1
                                        Print(fileNum, "{")
                                        Print(fileNum, Chr(34) & "FeeName" & Chr(34) & ":" & Chr(34) & replaceJson(dt.Rows(intCol)("FeesName").ToString) & Chr(34) & ",")

                                        ' FineStarts is the earliest fine date set for the
                                        ' student's course and this installment, formatted as
                                        ' dd/MMM/yyyy.
                                        Print(fileNum, Chr(34) & "FineStarts" & Chr(34) & ":" & Chr(34) & Format(getFirstFineDate(CLng(.Rows(intRowIndx).Cells(cxStdAdmissionNo).Value), CLng(dt.Rows(intCol)("InstallmentId")), tranObj), "dd/MMM/yyyy") & Chr(34) & ",")
                                        Print(fileNum, Chr(34) & "FeesDue" & Chr(34) & ":" & dt.Rows(intCol)("Balance").ToString & ",")

                                        concessionAmt = 0

                                        Print(fileNum, Chr(34) & "Concession" & Chr(34) & ":" & concessionAmt & ",")

                                        Print(fileNum, Chr(34) & "TotalAmount" & Chr(34) & ":" & dt.Rows(intCol)("Amount").ToString & ",")

                                        ' A null Paid is replaced by "0.00" in the DataTable row
                                        ' before it is printed.
                                        If uNullStr(dt.Rows(intCol)("Paid")) = "" Then dt.Rows(intCol)("Paid") = "0.00"

                                        Print(fileNum, Chr(34) & "AmountPaid" & Chr(34) & ":" & dt.Rows(intCol)("Paid") & ",")


                                        Print(fileNum, Chr(34) & "Balance" & Chr(34) & ":" & dt.Rows(intCol)("Balance").ToString & ",")

                                        Print(fileNum, Chr(34) & "SerialOrder" & Chr(34) & ":" & dt.Rows(intCol)("FeesOrder").ToString & "")

                                        intCol = intCol + 1
                                    Next


                                    Print(fileNum, "}")
                                    Print(fileNum, "]")

                                    intCol = intCol - 1
                                Next

                                strPrv = .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString
                                Print(fileNum, "}")
                                Print(fileNum, "]")


                                ' Set only when an object was written for this student.
                                isJsonGenerated = True
                            End If
                        End If
                    End If

                Next

                ' The closing "}" and "]" are written even when no student produced an object.
                ' isJsonGenerated then stays False, so upload rolls back without sending that
                ' file.
                Print(fileNum, "}")
                Print(fileNum, "]")


                FileClose(fileNum)
                Catch ex As Exception
                    ' A write error closes the file and rethrows. Unlike the detailed generators,
                    ' this one leaves isJsonGenerated as it was.
                    FileClose(fileNum)
                    Throw
                End Try

            Else
                isJsonGenerated = False
            End If
        End With
    End Sub


    ''' <summary>
    ''' Writes one flat object per bus month that busFeesToPay returns for each listed, non-avoided
    ''' student. Each object carries the bus name and stop from the student's first stop row, plus
    ''' that month's fine date, amounts and balance.
    ''' </summary>
    Private Sub generate_Json_BusFeesSummary(ByVal installationId As Long, ByVal tranObj As OleDbTransaction)


        'Fees To PAY

        Dim strFeesQry As String
        ' Stop assignments for all students, with stop name, bus name and stop amount, filtered
        ' per student below.
        strFeesQry =
                "SELECT unStopMaster.StopName, unBusMaster.BusName, unBusStop.Amount, " &
                " unStudentBusStop.BusStopId , unStudentBusStop.AdmissionNo FROM unBusMaster INNER JOIN (unStopMaster INNER JOIN " &
                " (unBusStop INNER JOIN unStudentBusStop ON unBusStop.BusStopId = " &
                " unStudentBusStop.BusStopId) ON unStopMaster.StopId = unBusStop.StopId) ON " &
                " unBusMaster.BusId = unBusStop.BusId "
        Dim dtBusStopNme As New DataTable
        dtBusStopNme = getDataTable(strFeesQry, conSchool, tranObj)

        strStudentId = ""

        My.Computer.FileSystem.CreateDirectory("C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\")

        uploadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\"
        strFileName = txtInstllationId.Text & "_bus_feesSummary.json"

        Dim strPrv As String

        With dgvUploadFeesSummary

            If .Rows.Count > 0 Then
                fileNum = FreeFile()
                FileOpen(fileNum, uploadFolder & strFileName, OpenMode.Output)
                Try
                Print(fileNum, "[")
                For intRowIndx = 0 To .Rows.Count - 1

                    If .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString = "" Then
                        Exit For
                    Else
                        Dim dvFeesDetails As New DataView(dtBusStopNme)
                        Dim strAdmissionNo As Object = .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value
                        ' Filtering on the numeric admission key picks this student's stop rows.
                        dvFeesDetails.RowFilter = "AdmissionNo=" & strAdmissionNo & ""
                        Dim busStopId As Long

                        If studentAvoidedFromFees(CLng(.Rows(intRowIndx).Cells(cxStdAdmissionNo).Value), tranObj) = False Then
                            ' Reads the student's first stop row. For bus reports, viewStudents
                            ' lists students only through this same assignment table, so a listed
                            ' student has at least one stop row.
                            busStopId = CLng(dvFeesDetails(0)("BusStopId"))

                            ' busFeesToPay returns SQL for each month's charge and paid total for
                            ' this student and stop. The result is run here and replaces
                            ' dtBusFees.
                            strFeesQry = busFeesToPay(CLng(.Rows(intRowIndx).Cells(cxStdAdmissionNo).Value), busStopId, tranObj)


                            dtBusFees = New DataTable
                            dtBusFees = getDataTable(strFeesQry, conSchool, tranObj)


                            ' A student with no chargeable months writes nothing and stays out of
                            ' strStudentId.
                            If dtBusFees.Rows.Count > 0 Then
                                Dim dblBalanceAmt As Double
                                For fees = 0 To dtBusFees.Rows.Count - 1

                                    Dim dblPaidAmt As Double = uNullNum(dtBusFees.Rows(fees)("Paid"))
                                    ' Balance is the amount minus the paid total, with nulls
                                    ' counted as 0: 800 charged and 500 paid give 300, which is
                                    ' written both as FeesDue and as Balance.
                                    dblBalanceAmt = uNullNum(dtBusFees.Rows(fees)("Amount")) - uNullNum(dtBusFees.Rows(fees)("Paid"))

                                    If strPrv <> "" Then Print(fileNum, "},")
                                    Print(fileNum, "{")

                                    'Id
                                    '.Rows(intRowIndx).Cells(0).Value - Admission Number
                                    Print(fileNum, Chr(34) & "OfflineStudentId" & Chr(34) & ":" & txtInstllationId.Text & .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString & ",")

                                    'Generate current Date.
                                    Print(fileNum, Chr(34) & "UploadedDate" & Chr(34) & ":" & Chr(34) & Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & Chr(34) & ",")

                                    ' strStudentId grows once per month written, so a student with
                                    ' three months appears in it three times.
                                    If strStudentId <> "" Then strStudentId += ","
                                    strStudentId &= .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value
                                    Print(fileNum, Chr(34) & "InstallmentName" & Chr(34) & ":" & Chr(34) & replaceJson(dtBusFees.Rows(fees)("BusMonthName").ToString.Trim) & Chr(34) & ",")

                                    Print(fileNum, Chr(34) & "BusName" & Chr(34) & ":" & Chr(34) & replaceJson(dvFeesDetails(0)("BusName").ToString.Trim) & Chr(34) & ",")
                                    Print(fileNum, Chr(34) & "BusStop" & Chr(34) & ":" & Chr(34) & replaceJson(dvFeesDetails(0)("StopName").ToString.Trim) & Chr(34) & ",")
                                    ' FineStarts arrives already formatted from
                                    ' getFirstFineDateofBusFees. With no fine setting it is
                                    ' Nothing, and the quoted value is empty.
                                    Print(fileNum, Chr(34) & "FineStarts" & Chr(34) & ":" & Chr(34) & getFirstFineDateofBusFees(CLng(.Rows(intRowIndx).Cells(cxStdAdmissionNo).Value), CLng(dtBusFees.Rows(fees)("MonthId")), tranObj) & Chr(34) & ",")

                                    Print(fileNum, Chr(34) & "FeesDue" & Chr(34) & ":" & dblBalanceAmt & ",")

                                    concessionAmt = 0

                                    Print(fileNum, Chr(34) & "Concession" & Chr(34) & ":" & concessionAmt & ",")

                                    Print(fileNum, Chr(34) & "TotalAmount" & Chr(34) & ":" & dtBusFees.Rows(fees)("Amount").ToString & ",")


                                    Print(fileNum, Chr(34) & "AmountPaid" & Chr(34) & ":" & dtBusFees.Rows(fees)("Paid") & ",")

                                    ' Balance is the last key, so it carries no trailing comma.
                                    ' The object closes at the next "}," or at the final "}".
                                    Print(fileNum, Chr(34) & "Balance" & Chr(34) & ":" & dblBalanceAmt _
                                    )

                                    strPrv = .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString

                                Next


                                ' Set only when months were written for this student.
                                isJsonGenerated = True
                            End If
                        End If
                    End If

                Next
                ' The closing brackets are written even when no object was produced;
                ' isJsonGenerated then stays False and upload sends nothing.
                Print(fileNum, "}")
                Print(fileNum, "]")


                FileClose(fileNum)
                Catch ex As Exception
                    FileClose(fileNum)
                    Throw
                End Try
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same shape as the detailed fees summary, but built from dtBusFees and dtBusFeesDetails, with
    ''' BusMonthName sent as InstallmentName and deleted bills looked up in
    ''' unBusFeesCollectionDelete. Here strBillNo, not strPrvAdmissionNo, marks whether an object is
    ''' open.
    ''' </summary>
    Private Sub generate_Json_DetailedBusFeesSummary(ByVal tranObj As OleDb.OleDbTransaction)

        Try
            Dim dvFeesDetails As DataView
            Dim dvBillDetails As DataView
            Dim strBillNo As String
            Dim strPrvAdmissionNo As String
            Dim dblTotalAmt As Double


            ' The per-file lists are reset and the file is named before any grid row is read.
            strStudentId = ""

            strDeletedAdmissionNo = ""

            uploadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\"
            My.Computer.FileSystem.CreateDirectory(uploadFolder)
            strFileName = txtInstllationId.Text & "_busfees_detailed.json"

            With dgvUploadFeesSummary

                If .Rows.Count > 0 Then
                    fileNum = FreeFile()
                    FileOpen(fileNum, uploadFolder & strFileName, OpenMode.Output)
                    Try
                    Print(fileNum, "[")
                    For intRowIndx = 0 To .Rows.Count - 1

                        If .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString = "" Then
                            Exit For
                        Else
                            If strStudentId <> "" Then strStudentId += ","
                            strStudentId &= .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value
                            dvBillDetails = New DataView(dtBusFees)
                            Dim strAdmissionNo As Object = .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value
                            ' Filters the bus bills loaded by getDetailedFeesSummary. Every listed
                            ' student has already entered strStudentId, whether or not they have
                            ' bills.
                            dvBillDetails.RowFilter = "AdmissionNo=" & strAdmissionNo & ""

                            If dvBillDetails.Count > 0 Then
                                For intB = 0 To dvBillDetails.Count - 1
                                    ' strBillNo holds the last receipt number written. Once it is
                                    ' set, an object is open. strPrvAdmissionNo here only feeds the
                                    ' repeat check for the deleted admissions below.
                                    If strBillNo <> "" Then Print(fileNum, "},")

                                    Print(fileNum, "{")

                                    'Id
                                    '.Rows(intRowIndx).Cells(0).Value - Admission Number
                                    Print(fileNum, Chr(34) & "OfflineStudentId" & Chr(34) & ":" & txtInstllationId.Text & .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString & ",")

                                    If .Rows(intRowIndx).Cells(cxStdDivisionId).Value.ToString = "" Then
                                        Print(fileNum, Chr(34) & "DivisionId" & Chr(34) & ":null,")
                                    Else
                                        Print(fileNum, Chr(34) & "DivisionId" & Chr(34) & ":" & txtInstllationId.Text & .Rows(intRowIndx).Cells(cxStdDivisionId).Value.ToString & ",")
                                    End If

                                    Print(fileNum, Chr(34) & "UploadedDate" & Chr(34) & ":" & Chr(34) & Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & Chr(34) & ",")
                                    Print(fileNum, Chr(34) & "ReceiptDate" & Chr(34) & ":" & Chr(34) & dvBillDetails.Item(intB).Item("ColDate").ToString & Chr(34) & ",")
                                    Print(fileNum, Chr(34) & "ReceiptNo" & Chr(34) & ":" & Chr(34) & dvBillDetails.Item(intB).Item("BillNo").ToString & Chr(34) & ",")
                                    strBillNo = dvBillDetails.Item(intB).Item("BillNo").ToString

                                    ' Same total as in the fee report: summed lines plus fine
                                    ' minus discount.
                                    dblTotalAmt = dvBillDetails.Item(intB).Item("SumOfAmount") + dvBillDetails.Item(intB).Item("Fine") _
                                               - dvBillDetails.Item(intB).Item("Discount")
                                    Print(fileNum, Chr(34) & "TotalAmount" & Chr(34) & ":" & dblTotalAmt.ToString & ",")

                                    Print(fileNum, Chr(34) & "Fine" & Chr(34) & ":" & dvBillDetails.Item(intB).Item("Fine").ToString & ",")

                                    Print(fileNum, Chr(34) & "Subsidy" & Chr(34) & ":" & dvBillDetails.Item(intB).Item("Discount").ToString & ",")

                                    If dvBillDetails.Item(intB).Item("Cancelled").ToString <> "" Then
                                        Dim ax As Boolean = True
                                        Print(fileNum, Chr(34) & "Cancelled" & Chr(34) & ":" & Chr(34) & ax.ToString.ToLower & Chr(34) & ",")
                                    Else
                                        Print(fileNum, Chr(34) & "Cancelled" & Chr(34) & ":" & Chr(34) & "" & Chr(34) & ",")
                                    End If

                                    dvFeesDetails = New DataView(dtBusFeesDetails)

                                    dvFeesDetails.RowFilter = "BillNoId=" & dvBillDetails.Item(intB).Item("BillNoId") & ""

                                    If dvFeesDetails.Count > 0 Then
                                        Print(fileNum, Chr(34) & "BillDetails" & Chr(34) & ":[")
                                        For intD = 0 To dvFeesDetails.Count - 1
                                            If intD > 0 Then Print(fileNum, "},")

                                            Print(fileNum, "{")
                                            ' The month name goes out as InstallmentName. These
                                            ' line objects carry no fee name or serial order, and
                                            ' AmountPaid is the raw amount.
                                            Print(fileNum, Chr(34) & "InstallmentName" & Chr(34) & ":" & Chr(34) & dvFeesDetails.Item(intD).Item("BusMonthName").ToString & Chr(34) & ",")

                                            If uNullStr(dvFeesDetails.Item(intD).Item("Amount")) = "" Then dvFeesDetails.Item(intD).Item("Amount") = "0.00"

                                            Print(fileNum, Chr(34) & "FeesDue" & Chr(34) & ":" & dvFeesDetails.Item(intD).Item("Amount").ToString & ",")

                                            concessionAmt = 0

                                            Print(fileNum, Chr(34) & "FeesConcessionAmount" & Chr(34) & ":" & concessionAmt & ",")
                                            Print(fileNum, Chr(34) & "AmountPaid" & Chr(34) & ":" & dvFeesDetails.Item(intD).Item("Amount") & " ")

                                        Next
                                        Dim strDeletedAdmisionNo As String 'Deleted Bill Admission Number
                                        ' The last receipt written is looked up among the deleted
                                        ' bus bills. If it belongs to a different student, that
                                        ' student's number is added to strDeletedAdmissionNo.
                                        strDeletedAdmisionNo = CStr(getDeletedBusBills(strBillNo, tranObj))
                                        If .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString <> strDeletedAdmisionNo Then
                                            If strDeletedAdmisionNo <> "" Then
                                                If strDeletedAdmissionNo = "" Then
                                                    strDeletedAdmissionNo = strDeletedAdmisionNo
                                                Else
                                                    strDeletedAdmissionNo = strDeletedAdmissionNo & "," & strDeletedAdmisionNo
                                                End If
                                            End If
                                        End If
                                        Print(fileNum, "}")
                                        Print(fileNum, "]")

                                    End If
                                    strPrvAdmissionNo = .Rows(intRowIndx).Cells(cxStdAdmissionNo).Value.ToString
                                Next
                                isJsonGenerated = True
                            End If
                        End If

                    Next
                    If strDeletedAdmissionNo <> "" Then

                        ' Deleted students get empty objects as in the fee report. Here
                        ' UploadedDate is the current time, and DivisionId is computed as a Long
                        ' from the installation id and division id text, so 12 and 7 give 127.
                        Dim strDeltedAdmission() As String = strDeletedAdmissionNo.Split(",")
                        For intLoop = 0 To strDeltedAdmission.Length - 1
                            dvBillDetails = New DataView(dtGeneralFees)
                            Dim deletedAdmission As String = strDeltedAdmission(intLoop).ToString
                            If deletedAdmission <> strPrvAdmissionNo Then
                                If deletedAdmission <> "" Then
                                    dvBillDetails.RowFilter = "AdmissionNo=" & deletedAdmission & ""
                                End If
                                If strBillNo <> "" Then Print(fileNum, "},")
                                Dim dtDivisionDetails As DataTable
                                Dim strDivisionId As Long?
                                dtDivisionDetails = getDataTable("SELECT DivisionID FROM Students WHERE AdmissionNo = " & deletedAdmission, conSchool, tranObj)
                                If dtDivisionDetails.Rows.Count > 0 Then


                                    If dtDivisionDetails.Rows(0)("DivisionID").ToString Is DBNull.Value Or dtDivisionDetails.Rows(0)("DivisionID").ToString = "" Then
                                        strDivisionId = Nothing
                                    Else
                                        strDivisionId = Convert.ToInt64(txtInstllationId.Text & dtDivisionDetails.Rows(0)("DivisionID"))
                                    End If
                                Else
                                    strDivisionId = Nothing
                                End If

                                Print(fileNum, "{")
                                Print(fileNum, Chr(34) & "OfflineStudentId" & Chr(34) & ":" & txtInstllationId.Text & strDeltedAdmission(intLoop).ToString & ",")
                                ' A Long? without a value prints null, so both a missing student
                                ' and an empty division yield null.
                                Print(fileNum, Chr(34) & "DivisionId" & Chr(34) & ":" & If(strDivisionId.HasValue, strDivisionId.Value.ToString, "null") & ",")
                                Print(fileNum, Chr(34) & "UploadedDate" & Chr(34) & ":" & Chr(34) & Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & Chr(34) & ",")
                                Print(fileNum, Chr(34) & "ReceiptDate" & Chr(34) & ":" & Chr(34) & "" & Chr(34) & ",")
                                Print(fileNum, Chr(34) & "ReceiptNo" & Chr(34) & ":" & Chr(34) & "" & Chr(34) & ",")
                                Print(fileNum, Chr(34) & "TotalAmount" & Chr(34) & ":0.00,")
                                Print(fileNum, Chr(34) & "Fine" & Chr(34) & ":0.00,")
                                Print(fileNum, Chr(34) & "Subsidy" & Chr(34) & ":0.00,")

                                Print(fileNum, Chr(34) & "Cancelled" & Chr(34) & ":" & Chr(34) & "" & Chr(34) & ",")

                                Print(fileNum, Chr(34) & "BillDetails" & Chr(34) & ":[")

                                Print(fileNum, "]")
                                isJsonGenerated = True
                            End If
                            strPrvAdmissionNo = strDeltedAdmission(intLoop).ToString
                        Next
                    End If
                    ' If no receipt was written, strBillNo stays empty; the array is then left
                    ' unclosed and the flag is cleared, so upload sends nothing.
                    If strBillNo <> "" Then

                        Print(fileNum, "}")
                        Print(fileNum, "]")
                    Else
                        isJsonGenerated = False
                    End If
                    FileClose(fileNum)
                    Catch ex As Exception
                        FileClose(fileNum)
                        isJsonGenerated = False
                        Throw
                    End Try
                Else
                    isJsonGenerated = False
                End If

            End With

        Catch ex As Exception
            ' upload() rolls back and reports the error.
            Throw
        End Try


    End Sub


#End Region
    ''' <summary>
    ''' Builds and returns, as text, the SQL that lists each bus month's charge and paid total for
    ''' one student at one stop. The paid-months lookup is the only query it runs itself. Paid
    ''' months come from schedule rows joined with payments, unpaid months from the student's
    ''' schedules with Paid 0, and a per-month add-or-less amount is applied at the end.
    ''' </summary>
    Private Function busFeesToPay(ByVal admissionNo As Long, ByVal busStopId As Long, _
    ByVal tranObj As OleDbTransaction, Optional ByVal InstallmentOrderUpto As Long = 0) As String
        Dim strRtn As String
        'Fees Paid
        Dim strPaidQry As String
        ' Months the student paid on an advance bill. Advance settlements for these months are
        ' left out of the paid total, so such a month is not counted twice.
        Dim strAdvanceQry As String = "SELECT unBusFeesCollectionDet.MonthId FROM unBusFeesCollection " & vbNewLine &
                    "                    INNER JOIN unBusFeesCollectionDet ON unBusFeesCollection.BillNoId = unBusFeesCollectionDet.BillNoId " & vbNewLine &
                    "                    WHERE unBusFeesCollection.AdmissionNo=" & admissionNo & " AND Cancelled IS NULL AND BouncedCheque = 'N' AND Advance = 'Y'"
        'Collected fees

        strPaidQry = "SELECT BusStopId, MonthId, Amount FROM unBusFeesCollection " & vbNewLine &
                "                INNER JOIN unBusFeesCollectionDet ON unBusFeesCollection.BillNoId = unBusFeesCollectionDet.BillNoId " & vbNewLine &
                "                WHERE AdmissionNo = " & admissionNo & " AND Cancelled IS NULL AND BouncedCheque = 'N'"

        'Settled Advance fees    


        Dim strAdvanceSettledQry As String = "SELECT unBusAdvanceSettled.BusStopId, unBusAdvanceSettledDet.MonthId, unBusAdvanceSettledDet.Amount" & vbNewLine &
                    "                    FROM unBusAdvanceSettled INNER JOIN unBusAdvanceSettledDet ON unBusAdvanceSettled.BusSettledId = unBusAdvanceSettledDet.BusSettledId " & vbNewLine &
                    "                    WHERE unBusAdvanceSettled.AdmissionNo=" & admissionNo & " AND unBusAdvanceSettledDet.MonthId NOT IN (" & strAdvanceQry & ")"

        'Full Q

        strPaidQry = "SELECT BusStopId, MonthId, Sum(Amount) AS PaidAmt FROM (" & strPaidQry & " UNION ALL " & strAdvanceSettledQry & ") AS Z1 " & _
        "GROUP BY BusStopId, MonthId"

        'FeesToPay
        'Fees set in unBusSchedule except allot for Current admNo and PassenegerTypeId as 1
        Dim strToPayQry As String = "SELECT BusStopId, MonthId, Amount FROM unBusSchedule " & vbNewLine &
                "                WHERE PassengerTypeId = " & PassengerTypeId.Student & vbNewLine &
                "                AND MonthId NOT IN (SELECT MonthId FROM unStudentBusStopChange WHERE " & vbNewLine &
                "                AdmissionNo = " & admissionNo & ") AND MonthId NOT IN (SELECT MonthId " & vbNewLine &
                "                FROM unStudentBusFeesScHedule WHERE AdmissionNo = " & admissionNo & ")" & vbNewLine &
                "                AND MonthId NOT IN (SELECT  BusMonthId " & vbNewLine &
                "                FROM unTempBusStopChange WHERE admissionNo = " & admissionNo & vbNewLine &
                "                AND BusMonthId IS NOT NULL )"

        'Fees allotted for add or Drop
        strToPayQry = "SELECT BusStopId, MonthId, Amount FROM ( " & strToPayQry & " UNION ALL " & _
            " SELECT  " & busStopId & " AS BusStopId, BusMonthId AS MonthId, MAX(CalcAmount) as Amount" & vbNewLine &
            "                From unTempBusStopChange where admissionNo =  " & admissionNo & vbNewLine &
            "               AND BusMonthId IS NOT NULL GROUP BY BusMonthId" & " ) AS Qry"
        'FeesToPay
        '-Paid
        Dim strScheduleWithPaidQry As String
        ' Standard schedule months inner-joined with payments on both stop and month, so only
        ' stops and months the student paid for appear, with PaidAmt as Paid. The schedule side
        ' excludes months covered by stop changes, the student's own schedule or temporary
        ' changes, and adds the temporary-change months at the given stop with their highest
        ' CalcAmount.
        strScheduleWithPaidQry = "SELECT Q1.BusStopId, Q1.MonthId, Amount, PaidAmt AS Paid " & vbNewLine &
                "                FROM (" & strToPayQry & ") AS Q1 INNER JOIN (" & strPaidQry & ") AS Q2 ON " & vbNewLine &
               "               Q1.BusStopId = Q2.BusStopId AND Q1.MonthId = Q2.MonthId"

        Dim strScheduleWithPaidQry2 As String
        'stops set in unStudentBusFeesScHedule
        Dim strToScheduleQry As String = "SELECT MonthID, Amount FROM unStudentBusFeesScHedule " & vbNewLine &
                     "                     WHERE AdmissionNo = " & admissionNo
        ' Months from the student's own schedule that have payments, reported at the given stop.
        ' Payments are matched on the month alone.
        strScheduleWithPaidQry2 = "SELECT " & busStopId & " AS BusStopId, Q1.MonthId, Q1.Amount, SUM(PaidAmt) AS Paid " & vbNewLine &
                     "                     FROM (" & strToScheduleQry & ") AS Q1 INNER JOIN (" & strPaidQry & ") AS Q2 ON " & vbNewLine &
                     "                     Q1.MonthId = Q2.MonthId GROUP BY Q1.MonthId, Q1.Amount"
        Dim strScheduleWithPaidQry3 As String
        ' Schedule rows at the stops the student changed to for specific months, plus the
        ' temporary-change months at the given stop.
        Dim strToScheduleQry2 As String = "SELECT unBusSchedule.BusStopId, unBusSchedule.MonthId, Amount FROM unBusSchedule " & vbNewLine &
                 "                 INNER JOIN unStudentBusStopChange ON unBusSchedule.BusStopId = " & vbNewLine &
                 "                 unStudentBusStopChange.BusStopId AND unBusSchedule.MonthId = " & vbNewLine &
                 "                 unStudentBusStopChange.MonthId WHERE unBusSchedule.PassengerTypeId = " & PassengerTypeId.Student & vbNewLine &
                 "                 AND unStudentBusStopChange.AdmissionNo = " & admissionNo & vbNewLine &
                 "                 AND unBusSchedule.MonthId NOT IN (SELECT  BusMonthId " & vbNewLine &
                 "                 FROM unTempBusStopChange WHERE admissionNo = " & admissionNo & vbNewLine &
                 "                 AND BusMonthId IS NOT NULL )"

        strToScheduleQry2 &= "UNION ALL " &
                             " SELECT  " & busStopId & " AS BusStopId, BusMonthId, MAX(CalcAmount) as Amount" & vbNewLine &
                             "                 From unTempBusStopChange where admissionNo =  " & admissionNo & vbNewLine &
                             "                 AND BusMonthId IS NOT NULL GROUP BY BusMonthId"
        ' These months are likewise matched to payments on the month only, and summed per stop,
        ' month and amount.
        strScheduleWithPaidQry3 = "SELECT Q1.BusStopId, Q1.MonthId, Q1.Amount, SUM(PaidAmt) AS Paid " & vbNewLine &
                 "                 FROM (" & strToScheduleQry2 & ") AS Q1 INNER JOIN (" & strPaidQry & ") AS Q2 ON " & vbNewLine &
                 "                 Q1.MonthId = Q2.MonthId GROUP BY Q1.BusStopId, Q1.MonthId, Q1.Amount"
        'FeesToPay
        'stops set in unStudentBusStopChange(New bus stop)
        strScheduleWithPaidQry = "SELECT BusStopId, MonthId, Amount, Paid FROM (" & strScheduleWithPaidQry & " UNION ALL " & _
        strScheduleWithPaidQry2 & " UNION ALL " & strScheduleWithPaidQry3 & ") AS Q1"
        '--------------------------------------------------------------------------------
        'Select query for stops not changed (not in tempStopChange)
        '--------------------------------------------------------------------------------
        Dim strToScheduleQry4 As String = "SELECT unBusSchedule.BusStopId, MonthId, Amount FROM unBusSchedule " & vbNewLine &
            "                    INNER JOIN unStudentBusStop ON unBusSchedule.BusStopId = " & vbNewLine &
            "                    unStudentBusStop.BusStopId WHERE unBusSchedule.PassengerTypeId = " & PassengerTypeId.Student & vbNewLine &
            "                    AND unStudentBusStop.AdmissionNo = " & admissionNo & vbNewLine &
            "                    AND MonthId NOT IN (SELECT MonthId " & vbNewLine &
            "                    FROM unStudentBusStopChange WHERE AdmissionNo = " & admissionNo & ")" & vbNewLine &
            "                    AND MonthId NOT IN (SELECT MonthId " & vbNewLine &
            "                    FROM unStudentBusFeesScHedule WHERE AdmissionNo = " & admissionNo & ")" & vbNewLine &
            "                    AND MonthId NOT IN (SELECT  BusMonthId " & vbNewLine &
            "                    FROM unTempBusStopChange WHERE admissionNo = " & admissionNo & vbNewLine &
            "                    AND BusMonthId IS NOT NULL )"

        ' Stop-change months priced from the schedule of the new stop, excluding months that a
        ' temporary change covers.
        Dim strScheduleWithPaidQry4 As String = "SELECT unBusSchedule.BusStopId, unBusSchedule.MonthId, Amount FROM unBusSchedule " & vbNewLine &
                    "                 INNER JOIN unStudentBusStopChange ON unBusSchedule.BusStopId = " & vbNewLine &
                    "                 unStudentBusStopChange.BusStopId AND unBusSchedule.MonthId = " & vbNewLine &
                    "                 unStudentBusStopChange.MonthId WHERE unBusSchedule.PassengerTypeId = " & PassengerTypeId.Student & vbNewLine &
                    "                 AND unStudentBusStopChange.AdmissionNo = " & admissionNo & vbNewLine &
                    "                 AND unBusSchedule.MonthId NOT IN (SELECT  BusMonthId " & vbNewLine &
                    "                 FROM unTempBusStopChange WHERE admissionNo = " & admissionNo & vbNewLine &
                    "                 AND BusMonthId IS NOT NULL )"

        Dim strTempStopChangeQry As String = " SELECT  " & busStopId & " AS BusStopId, BusMonthId, MAX(CalcAmount) as Amount" & vbNewLine &
                             "                             From unTempBusStopChange where admissionNo =  " & admissionNo & vbNewLine &
                             "                             AND BusMonthId IS NOT NULL GROUP BY BusMonthId"

        ' The unpaid side joins the student's unchanged stop schedule, the stop-change months, the
        ' temporary changes and the student's own schedule months, all with Paid 0. The WHERE 1=1
        ' lets the month exclusion below be appended with AND.
        Dim strScheduleWithPaidQry5 As String = "SELECT " & busStopId & " AS BusStopId, MonthID, Amount FROM  unStudentBusFeesScHedule WHERE AdmissionNo = " & admissionNo
        'End of select qry for stops not changed

        '--------------------------------------------------------------------------------------------------------
        'FeesToPay
        strToScheduleQry4 = "SELECT BusStopId, MonthId, Amount, 0 AS Paid FROM (" & strToScheduleQry4 & " UNION ALL " & _
            strScheduleWithPaidQry4 & " UNION ALL " & strTempStopChangeQry & " UNION ALL " & strScheduleWithPaidQry5 & ") AS Q1 WHERE 1=1"


        dt = New DataTable
        ' Runs the paid query inside the transaction into the form-level dt and gathers every paid
        ' MonthId; months 3 and 4 give "3, 4".
        dt = getDataTable(strPaidQry, conSchool, tranObj)

        'Add Fees allotted for current stopid
        Dim strTemp As String
        For x = 0 To dt.Rows.Count - 1
            If strTemp <> "" Then strTemp += ", "
            strTemp += dt.Rows(x).Item("MonthId")
        Next
        ' Removes the paid months from the unpaid side, so a month with a payment appears only
        ' once, carrying its paid total.
        If strTemp <> "" Then strToScheduleQry4 += " AND MonthId NOT IN (" & strTemp & ")"


        strScheduleWithPaidQry = "SELECT BusStopId, MonthId, Amount, Paid FROM (" & strScheduleWithPaidQry & " " & _
        " UNION ALL " & strToScheduleQry4 & ") AS Q1 "

        Dim strLessQuery As String
        Dim strLessToPayFinalQry As String

        strLessQuery = "SELECT MonthID, Amount AS AddorLess FROM unStudentBusFeesLess " & _
                       " WHERE AdmissionNo = " & admissionNo

        ' Adds the student's per-month add-or-less amount, treating a missing one as 0 through the
        ' Access IIF(ISNULL()) form; 800 with -100 gives 700.
        strLessToPayFinalQry = "SELECT Q1.BusStopId, Q1.MonthId, (Amount + " & _
          "IIF(ISNULL(AddorLess),0,AddorLess)) AS Amount, Paid  " & _
          "FROM (" & strScheduleWithPaidQry & ") AS Q1 LEFT JOIN (" & strLessQuery & ") AS Q2 ON " & _
          " Q1.MonthId = Q2.MonthId"


        ' DISTINCT drops identical month rows. The join with unBusMonths adds the month name, due
        ' date, collection start date and month order, which the generators and the sort use.
        strLessToPayFinalQry = "SELECT DISTINCT  Q1.MonthId, Q2.BusMonthName,Q2.Duedate,Q2.ColStartDate, Q1.Amount, Q1.Paid ,Q2.BusMonthOrder FROM (" & strLessToPayFinalQry & ") " &
                           "AS Q1 INNER JOIN unBusMonths AS Q2 ON Q1.MonthId = " & _
                           "  Q2.MonthId "


        ' A nonzero InstallmentOrderUpto keeps only the months up to that order; the default 0
        ' keeps them all.
        If InstallmentOrderUpto <> 0 Then
            strLessToPayFinalQry &= " WHERE Q2.BusMonthOrder<=" & InstallmentOrderUpto
        End If
        strLessToPayFinalQry &= " ORDER BY Q2.BusMonthOrder"
        strRtn = strLessToPayFinalQry

        Return strRtn
    End Function
    ''' <summary>
    ''' Builds the same month list as busFeesToPay, with three differences. CASE WHEN replaces IIF,
    ''' the final select is DISTINCT TOP(100) PERCENT, and the months excluded from the unpaid side
    ''' come from running the unpaid query itself instead of the paid query.
    ''' </summary>
    Private Function getBusFeesSummary(ByVal admissionNo As Long, ByVal busStopId As Long, _
    ByVal tranObj As OleDbTransaction, Optional ByVal InstallmentOrderUpto As Long = 0) As String
        Dim strRtn As String
        'Fees Paid
        Dim strPaidQry As String
        Dim strAdvanceQry As String = "SELECT unBusFeesCollectionDet.MonthId FROM unBusFeesCollection " & vbNewLine &
                    "                    INNER JOIN unBusFeesCollectionDet ON unBusFeesCollection.BillNoId = unBusFeesCollectionDet.BillNoId " & vbNewLine &
                    "                    WHERE unBusFeesCollection.AdmissionNo=" & admissionNo & " AND Cancelled IS NULL AND BouncedCheque = 'N' AND Advance = 'Y'"
        'Collected fees

        strPaidQry = "SELECT BusStopId, MonthId, Amount FROM unBusFeesCollection " & vbNewLine &
                "                INNER JOIN unBusFeesCollectionDet ON unBusFeesCollection.BillNoId = unBusFeesCollectionDet.BillNoId " & vbNewLine &
                "                WHERE AdmissionNo = " & admissionNo & " AND Cancelled IS NULL AND BouncedCheque = 'N'"

        'Settled Advance fees    


        Dim strAdvanceSettledQry As String = "SELECT unBusAdvanceSettled.BusStopId, unBusAdvanceSettledDet.MonthId, unBusAdvanceSettledDet.Amount" & vbNewLine &
                    "                    FROM unBusAdvanceSettled INNER JOIN unBusAdvanceSettledDet ON unBusAdvanceSettled.BusSettledId = unBusAdvanceSettledDet.BusSettledId " & vbNewLine &
                    "                    WHERE unBusAdvanceSettled.AdmissionNo=" & admissionNo & " AND unBusAdvanceSettledDet.MonthId NOT IN (" & strAdvanceQry & ")"

        'Full Q

        strPaidQry = "SELECT BusStopId, MonthId, Sum(Amount) AS PaidAmt FROM (" & strPaidQry & " UNION ALL " & strAdvanceSettledQry & ") AS Z1 " & _
        "GROUP BY BusStopId, MonthId"

        'FeesToPay
        'Fees set in unBusSchedule except allot for Current admNo and PassenegerTypeId as 1
        Dim strToPayQry As String = "SELECT BusStopId, MonthId, Amount FROM unBusSchedule " & vbNewLine &
                "                WHERE PassengerTypeId = " & PassengerTypeId.Student & vbNewLine &
                "                AND MonthId NOT IN (SELECT MonthId FROM unStudentBusStopChange WHERE " & vbNewLine &
                "                AdmissionNo = " & admissionNo & ") AND MonthId NOT IN (SELECT MonthId " & vbNewLine &
                "                FROM unStudentBusFeesScHedule WHERE AdmissionNo = " & admissionNo & ")" & vbNewLine &
                "                AND MonthId NOT IN (SELECT  BusMonthId " & vbNewLine &
                "                FROM unTempBusStopChange WHERE admissionNo = " & admissionNo & vbNewLine &
                "                AND BusMonthId IS NOT NULL )"

        'Fees allotted for add or Drop
        strToPayQry = "SELECT BusStopId, MonthId, Amount FROM ( " & strToPayQry & " UNION ALL " & _
            " SELECT  " & busStopId & " AS BusStopId, BusMonthId AS MonthId, MAX(CalcAmount) as Amount" & vbNewLine &
            "                From unTempBusStopChange where admissionNo =  " & admissionNo & vbNewLine &
            "               AND BusMonthId IS NOT NULL GROUP BY BusMonthId" & " ) AS Qry"
        'FeesToPay
        '-Paid
        Dim strScheduleWithPaidQry As String
        strScheduleWithPaidQry = "SELECT Q1.BusStopId, Q1.MonthId, Amount, PaidAmt AS Paid " & vbNewLine &
                "                FROM (" & strToPayQry & ") AS Q1 INNER JOIN (" & strPaidQry & ") AS Q2 ON " & vbNewLine &
               "               Q1.BusStopId = Q2.BusStopId AND Q1.MonthId = Q2.MonthId"

        Dim strScheduleWithPaidQry2 As String
        'stops set in unStudentBusFeesScHedule
        Dim strToScheduleQry As String = "SELECT MonthID, Amount FROM unStudentBusFeesScHedule " & vbNewLine &
                     "                     WHERE AdmissionNo = " & admissionNo
        strScheduleWithPaidQry2 = "SELECT " & busStopId & " AS BusStopId, Q1.MonthId, Q1.Amount, SUM(PaidAmt) AS Paid " & vbNewLine &
                     "                     FROM (" & strToScheduleQry & ") AS Q1 INNER JOIN (" & strPaidQry & ") AS Q2 ON " & vbNewLine &
                     "                     Q1.MonthId = Q2.MonthId GROUP BY Q1.MonthId, Q1.Amount"
        Dim strScheduleWithPaidQry3 As String
        Dim strToScheduleQry2 As String = "SELECT unBusSchedule.BusStopId, unBusSchedule.MonthId, Amount FROM unBusSchedule " & vbNewLine &
                 "                 INNER JOIN unStudentBusStopChange ON unBusSchedule.BusStopId = " & vbNewLine &
                 "                 unStudentBusStopChange.BusStopId AND unBusSchedule.MonthId = " & vbNewLine &
                 "                 unStudentBusStopChange.MonthId WHERE unBusSchedule.PassengerTypeId = " & PassengerTypeId.Student & vbNewLine &
                 "                 AND unStudentBusStopChange.AdmissionNo = " & admissionNo & vbNewLine &
                 "                 AND unBusSchedule.MonthId NOT IN (SELECT  BusMonthId " & vbNewLine &
                 "                 FROM unTempBusStopChange WHERE admissionNo = " & admissionNo & vbNewLine &
                 "                 AND BusMonthId IS NOT NULL )"

        strToScheduleQry2 &= "UNION ALL " &
                             " SELECT  " & busStopId & " AS BusStopId, BusMonthId, MAX(CalcAmount) as Amount" & vbNewLine &
                             "                 From unTempBusStopChange where admissionNo =  " & admissionNo & vbNewLine &
                             "                 AND BusMonthId IS NOT NULL GROUP BY BusMonthId"
        strScheduleWithPaidQry3 = "SELECT Q1.BusStopId, Q1.MonthId, Q1.Amount, SUM(PaidAmt) AS Paid " & vbNewLine &
                 "                 FROM (" & strToScheduleQry2 & ") AS Q1 INNER JOIN (" & strPaidQry & ") AS Q2 ON " & vbNewLine &
                 "                 Q1.MonthId = Q2.MonthId GROUP BY Q1.BusStopId, Q1.MonthId, Q1.Amount"
        'FeesToPay
        'stops set in unStudentBusStopChange(New bus stop)
        strScheduleWithPaidQry = "SELECT BusStopId, MonthId, Amount, Paid FROM (" & strScheduleWithPaidQry & " UNION ALL " & _
        strScheduleWithPaidQry2 & " UNION ALL " & strScheduleWithPaidQry3 & ") AS Q1"
        '--------------------------------------------------------------------------------
        'Select query for stops not changed (not in tempStopChange)
        '--------------------------------------------------------------------------------
        Dim strToScheduleQry4 As String = "SELECT unBusSchedule.BusStopId, MonthId, Amount FROM unBusSchedule " & vbNewLine &
            "                    INNER JOIN unStudentBusStop ON unBusSchedule.BusStopId = " & vbNewLine &
            "                    unStudentBusStop.BusStopId WHERE unBusSchedule.PassengerTypeId = " & PassengerTypeId.Student & vbNewLine &
            "                    AND unStudentBusStop.AdmissionNo = " & admissionNo & vbNewLine &
            "                    AND MonthId NOT IN (SELECT MonthId " & vbNewLine &
            "                    FROM unStudentBusStopChange WHERE AdmissionNo = " & admissionNo & ")" & vbNewLine &
            "                    AND MonthId NOT IN (SELECT MonthId " & vbNewLine &
            "                    FROM unStudentBusFeesScHedule WHERE AdmissionNo = " & admissionNo & ")" & vbNewLine &
            "                    AND MonthId NOT IN (SELECT  BusMonthId " & vbNewLine &
            "                    FROM unTempBusStopChange WHERE admissionNo = " & admissionNo & vbNewLine &
            "                    AND BusMonthId IS NOT NULL )"

        Dim strScheduleWithPaidQry4 As String = "SELECT unBusSchedule.BusStopId, unBusSchedule.MonthId, Amount FROM unBusSchedule " & vbNewLine &
                    "                 INNER JOIN unStudentBusStopChange ON unBusSchedule.BusStopId = " & vbNewLine &
                    "                 unStudentBusStopChange.BusStopId AND unBusSchedule.MonthId = " & vbNewLine &
                    "                 unStudentBusStopChange.MonthId WHERE unBusSchedule.PassengerTypeId = " & PassengerTypeId.Student & vbNewLine &
                    "                 AND unStudentBusStopChange.AdmissionNo = " & admissionNo & vbNewLine &
                    "                 AND unBusSchedule.MonthId NOT IN (SELECT  BusMonthId " & vbNewLine &
                    "                 FROM unTempBusStopChange WHERE admissionNo = " & admissionNo & vbNewLine &
                    "                 AND BusMonthId IS NOT NULL )"

        Dim strTempStopChangeQry As String = " SELECT  " & busStopId & " AS BusStopId, BusMonthId, MAX(CalcAmount) as Amount" & vbNewLine &
                             "                             From unTempBusStopChange where admissionNo =  " & admissionNo & vbNewLine &
                             "                             AND BusMonthId IS NOT NULL GROUP BY BusMonthId"

        Dim strScheduleWithPaidQry5 As String = "SELECT " & busStopId & " AS BusStopId, MonthID, Amount FROM  unStudentBusFeesScHedule WHERE AdmissionNo = " & admissionNo
        'End of select qry for stops not changed

        '--------------------------------------------------------------------------------------------------------
        'FeesToPay
        strToScheduleQry4 = "SELECT BusStopId, MonthId, Amount, 0 AS Paid FROM (" & strToScheduleQry4 & " UNION ALL " & _
            strScheduleWithPaidQry4 & " UNION ALL " & strTempStopChangeQry & " UNION ALL " & strScheduleWithPaidQry5 & ") AS Q1 WHERE 1=1"


        dt = New DataTable
        dt = getDataTable(strToScheduleQry4, conSchool, tranObj)

        'Add Fees allotted for current stopid
        Dim strTemp As String
        For x = 0 To dt.Rows.Count - 1
            If strTemp <> "" Then strTemp += ", "
            strTemp += dt.Rows(x).Item("MonthId")
        Next
        If strTemp <> "" Then strToScheduleQry4 += " AND MonthId NOT IN (" & strTemp & ")"


        strScheduleWithPaidQry = "SELECT BusStopId, MonthId, Amount, Paid FROM (" & strScheduleWithPaidQry & " " & _
        " UNION ALL " & strToScheduleQry4 & ") AS Q1 "

        Dim strLessQuery As String
        Dim strLessToPayFinalQry As String

        strLessQuery = "SELECT MonthID, Amount AS AddorLess FROM unStudentBusFeesLess " & _
                       " WHERE AdmissionNo = " & admissionNo

        strLessToPayFinalQry = "SELECT Q1.BusStopId, Q1.MonthId, (Amount + " & _
          "CASE WHEN(AddorLess IS NULL) THEN 0 ELSE AddorLess END) AS Amount, Paid  " & _
          "FROM (" & strScheduleWithPaidQry & ") AS Q1 LEFT JOIN (" & strLessQuery & ") AS Q2 ON " & _
          " Q1.MonthId = Q2.MonthId"


        strLessToPayFinalQry = "SELECT  DISTINCT TOP(100) PERCENT Q1.MonthId, Q2.BusMonthName,Q2.Duedate,Q2.ColStartDate, Q1.Amount, Q1.Paid ,Q2.BusMonthOrder FROM (" & strLessToPayFinalQry & ") " &
                           "AS Q1 INNER JOIN unBusMonths AS Q2 ON Q1.MonthId = " & _
                           "  Q2.MonthId "


        If InstallmentOrderUpto <> 0 Then
            strLessToPayFinalQry &= " WHERE Q2.BusMonthOrder<=" & InstallmentOrderUpto
        End If
        strLessToPayFinalQry &= " ORDER BY Q2.BusMonthOrder"
        strRtn = strLessToPayFinalQry

        Return strRtn
    End Function

    ''' <summary>
    ''' Checks the four settings in a fixed order and reports only the first one that is missing;
    ''' returns True when all are set. The return type is undeclared, so callers receive an Object
    ''' holding the Boolean.
    ''' </summary>
    Private Function isValidUpload()
        If txtInstllationId.Text = "" Then
            uMsgE("Set Installation Id")
            Return False
        ElseIf txteSSSchoolId.Text = "" Then
            uMsgE("Set telviLio School Id")
            Return False
        ElseIf strBaseAddress = "" Then
            uMsgE("Set telviLio Base Address ")
            Return False
        ElseIf strBucketName = "" Then
            uMsgE("Set telviLio Bucket Name ")
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Asks the service whether a fee upload is allowed for the schedule named by fileActionKey;
    ''' this request carries no storage path. A nonzero result means allowed, and the reply text is
    ''' kept for upload's checks.
    ''' </summary>
    Private Function validUploadtoeSSOnline(ByVal fileActionKey As String) As Boolean
        Dim blnRtn As Boolean

        Dim ue As New telviLioOnline.UploadData
        ue.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        ue.installationId = CInt(txtInstllationId.Text)
        ue.academicYear = gAcademicYearDesc
        ue.baseAddress = strBaseAddress
        ue.fileActionKey = fileActionKey
        ue.password = isAuthenticatedUser
        Dim intRes As Integer = ue.ValidFeesUploadToTelvilioOnline()
        strOnlineResponse = ue.onlineResponse
        ue = Nothing
        blnRtn = IIf(intRes = 0, False, True)

        Return blnRtn
    End Function

    ''' <summary>
    ''' Sends strFileName, the file just generated, with the same identity fields as authUser. A
    ''' nonzero result from UploadFeesSummaryAutosync means success, and the reply is kept in
    ''' strOnlineResponse.
    ''' </summary>
    Private Function uploadtoeSSOnline(ByVal fileActionKey As String) As Boolean

        Dim blnRtn As Boolean

        Dim ue As New telviLioOnline.UploadData
        ue.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        ue.installationId = CInt(txtInstllationId.Text)
        ue.academicYear = gAcademicYearDesc
        ue.baseAddress = strBaseAddress
        ue.bucketName = strBucketName
        ue.fileActionKey = fileActionKey
        ue.fileName = strFileName
        ue.password = isAuthenticatedUser
        Dim intRes As Integer = ue.UploadFeesSummaryAutosync()
        strOnlineResponse = ue.onlineResponse
        ue = Nothing
        blnRtn = IIf(intRes = 0, False, True)
        Return blnRtn
    End Function
    ''' <summary>
    ''' Escapes backslashes first, so the backslashes added for slashes and quotes are not doubled:
    ''' a\b/"c becomes a\\b\/\"c. A Nothing input is returned unchanged.
    ''' </summary>
    Private Function replaceJson(ByVal strInput As String) As String

        If Not strInput Is Nothing Then
            If strInput.Contains("\") Then strInput = Replace(strInput, "\", "\\")
            If strInput.Contains("/") Then strInput = Replace(strInput, "/", "\/")
            If strInput.Contains(Chr(34)) Then strInput = Replace(strInput, Chr(34), "\" & Chr(34))
        End If
        replaceJson = strInput

    End Function

    ''' <summary>
    ''' Returns the earliest FineDate set for the student's course and the installment, read through
    ''' a reader inside the transaction. With no row, the function returns its default Nothing. With
    ''' no As clause the value is an Object, which the caller formats.
    ''' </summary>
    Private Function getFirstFineDate(ByVal admissionNo As Long, ByVal installmentId As Long, ByVal tranObj As OleDbTransaction)

        Dim getFirstFineDateCmd As OleDbCommand
        Dim getFirstFineDateDr As OleDbDataReader = Nothing

        Dim getFirstFineDateQry As String

        getFirstFineDateQry = "SELECT unFineSettingDet.FineDate FROM unFineSetting INNER JOIN " & _
        " unFineSettingDet ON unFineSetting.SettingId = unFineSettingDet.SettingId " & _
        " WHERE unFineSetting.CourseId=" & getCourseId(admissionNo, tranObj) & " AND " & _
        "unFineSetting.InstallmentId=" & installmentId

        getFirstFineDateQry &= " ORDER BY unFineSettingDet.FineDate"

        getFirstFineDateCmd = New OleDbCommand(getFirstFineDateQry, conSchool, tranObj)
        getFirstFineDateDr = getFirstFineDateCmd.ExecuteReader()
        If getFirstFineDateDr.Read() Then
            getFirstFineDate = getFirstFineDateDr.GetValue(0)
        End If
        getFirstFineDateDr.Close()
    End Function
    ''' <summary>
    ''' Same lookup for a bus month, returned already formatted as dd/MMM/yyyy, or Nothing when no
    ''' fine date is set. A student missing from Students gives course -1, and the lookup then finds
    ''' no fine date unless a setting uses course -1.
    ''' </summary>
    Private Function getFirstFineDateofBusFees(ByVal admissionNo As Long, ByVal monthId As Long, ByVal tranObj As OleDbTransaction) As String
        Dim strQry As String
        Dim dtBusFineDate As New DataTable
        strQry = "SELECT unBusFineSettingDet.FineDate FROM unBusFineSetting INNER " & _
                " JOIN unBusFineSettingDet ON unBusFineSetting.SettingId = " & _
                " unBusFineSettingDet.SettingId " & _
                " where unBusFineSetting.courseId =" & getCourseId(admissionNo, tranObj) & " And unBusFineSetting.monthId = " & monthId & _
                " ORDER BY unBusFineSettingDet.FineDate"

        dtBusFineDate = getDataTable(strQry, conSchool, tranObj)
        If dtBusFineDate.Rows.Count > 0 Then
            Return Format(dtBusFineDate.Rows(0)("FineDate"), "dd/MMM/yyyy")
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Stores the absolute amount of the last concession row for the student, installment and fee
    ''' in concessionAmt and returns it. With no row, concessionAmt is returned as it already stood.
    ''' </summary>
    Private Function getConcessionDetails(ByVal admissionNo As Long, ByVal instalmntId As Long, ByVal feesId As Long, ByVal tranObj As OleDbTransaction)
        Dim strConcessionQry As String
        strConcessionQry = "SELECT unInstallmentMaster.InstallmentId, unInstallmentMaster.InstallmentName, " & vbNewLine &
                    "                    unFeesMaster.FeesName, unFeesMaster.FeesId, ABS(unStudentFeesAddOrLess.Amount) AS Amount, " & vbNewLine &
                    "                    unStudentFeesAddOrLess.FeesConcession, unInstallmentMaster.InstallmentOrder, " & vbNewLine &
                    "                    unFeesMaster.FeesOrder FROM unInstallmentMaster " & vbNewLine &
                    "                    INNER JOIN (unFeesMaster INNER JOIN unStudentFeesAddOrLess ON unFeesMaster.FeesId = unStudentFeesAddOrLess.FeesId) " & vbNewLine &
                    "                    ON unInstallmentMaster.InstallmentId = unStudentFeesAddOrLess.InstallmentId " & vbNewLine &
                    "                    WHERE unStudentFeesAddOrLess.AdmissionNo = " & admissionNo & vbNewLine &
                    "                        AND unInstallmentMaster.InstallmentId=" & instalmntId & " " & vbNewLine &
                    "                        AND  unFeesMaster.FeesId=" & feesId & vbNewLine &
                    "                        AND unStudentFeesAddOrLess.FeesConcession='Y'"
        Dim concessionDetailsDt As New DataTable
        concessionDetailsDt = getDataTable(strConcessionQry, conSchool, tranObj)


        If concessionDetailsDt.Rows.Count > 0 Then
            For conRow = 0 To concessionDetailsDt.Rows.Count - 1
                concessionAmt = CLng(concessionDetailsDt.Rows(conRow)("Amount"))
            Next
        End If

        Return concessionAmt
    End Function

    ''' <summary>
    ''' Builds per-installment SQL. Allotted amounts come from the student's schedule, the course
    ''' and admission-type schedule, and the non-concession add-or-less rows. These are left-joined
    ''' with the paid and concession totals, and Balance is allotted minus paid minus concession,
    ''' with nulls counted as 0.
    ''' </summary>
    Private Function installmentwiseQry(ByVal admissionNo As Long, ByVal tranObj As OleDbTransaction) As String
        Dim strRtn As String

        ' Both ids come from their lookups, which fall back to 1 for the admission type and to -1
        ' for the course when no row exists.
        Dim admissionTypeId As Long = getAdmissionTypeId(admissionNo, tranObj)
        Dim courseId As Long = getCourseId(admissionNo, tranObj)

        'To Pay query
        Dim qryToBePaid1 As String
        qryToBePaid1 = "SELECT unInstallmentMaster.InstallmentId, unInstallmentMaster.InstallmentName,unStudentFeesSchedule.Amount," & vbNewLine &
                    "                            unInstallmentMaster.InstallmentOrder,unFeesMaster.FeesName FROM unInstallmentMaster " & vbNewLine &
                    "                            INNER JOIN (unFeesMaster INNER JOIN unStudentFeesSchedule ON unFeesMaster.FeesId = unStudentFeesSchedule.FeesId) " & vbNewLine &
                    "                            ON unInstallmentMaster.InstallmentId = unStudentFeesSchedule.InstallmentId WHERE unStudentFeesSchedule.AdmissionNo = " & admissionNo & ""
        Dim qryFeesToPay As String
        qryFeesToPay = "Select unInstallmentMaster.InstallmentId, unInstallmentMaster.InstallmentName," & vbNewLine &
                        "                        unFeesSchedule.Amount, unInstallmentMaster.InstallmentOrder,unFeesMaster.FeesName " & vbNewLine &
                        "                        FROM (unFeesSchedule INNER JOIN unInstallmentMaster On unFeesSchedule.InstallmentId = unInstallmentMaster.InstallmentId) " & vbNewLine &
                        "                        INNER JOIN unFeesMaster On unFeesSchedule.FeesId = unFeesMaster.FeesId WHERE unFeesSchedule.CourseId = " & courseId & "  And unFeesSchedule.AdmissionTypeId = " & admissionTypeId & ""

        'Fees Added/Less Query
        Dim qryFeesAddOrLess As String
        qryFeesAddOrLess = "SELECT unInstallmentMaster.InstallmentId, unInstallmentMaster.InstallmentName," & vbNewLine &
                        "                        unStudentFeesAddOrLess.Amount,unInstallmentMaster.InstallmentOrder,unFeesMaster.FeesName FROM unInstallmentMaster INNER JOIN (unFeesMaster INNER JOIN unStudentFeesAddOrLess ON" & vbNewLine &
                        "                        unFeesMaster.FeesId = unStudentFeesAddOrLess.FeesId) ON unInstallmentMaster.InstallmentId = unStudentFeesAddOrLess.InstallmentId WHERE" & vbNewLine &
                        "                        unStudentFeesAddOrLess.AdmissionNo = " & admissionNo & " And FeesConcession <> 'Y' "


        'Fees allotted for installmentMaster
        qryFeesToPay = "SELECT InstallmentId, InstallmentName,  SUM(Amount) as FeesAmount,FeesName FROM " & vbNewLine &
                       "                        (" & qryToBePaid1 & " UNION ALL " & qryFeesToPay & " UNION ALL " & _
                       qryFeesAddOrLess & ") as Q1 " & vbNewLine &
                       "                        GROUP BY InstallmentId, InstallmentOrder,  InstallmentName, FeesName"


        Dim ToPayqry2 As String

        'Fees paid qry
        ToPayqry2 = "SELECT unInstallmentMaster.InstallmentId, unInstallmentMaster.InstallmentName, " & vbNewLine &
                    "                unFeesCollectionDet.Amount,unFeesCollectionDet.ConcessionAmount,unFeesMaster.FeesName FROM ((unFeesCollection" & vbNewLine &
                    "                INNER JOIN unFeesCollectionDet ON unFeesCollection.BillNoId =" & vbNewLine &
                    "                unFeesCollectionDet.BillNoId) INNER JOIN unFeesMaster ON" & vbNewLine &
                    "                unFeesCollectionDet.FeesId = unFeesMaster.FeesId) INNER JOIN unInstallmentMaster" & vbNewLine &
                    "                ON unFeesCollectionDet.InstallmentId = unInstallmentMaster.InstallmentId WHERE" & vbNewLine &
                    "                unFeesCollection.AdmissionNo = " & admissionNo & " AND Cancelled IS NULL AND BouncedCheque = 'N'"

        'Advance fees

        Dim strADvanceQry As String
        strADvanceQry = "SELECT unFeesCollectionDet.InstallmentId " & vbNewLine &
                    "                    FROM unFeesCollection INNER JOIN unFeesCollectionDet ON unFeesCollection.BillNoId =" & vbNewLine &
                    "                    unFeesCollectionDet.BillNoId WHERE unFeesCollection.AdmissionNo=" & admissionNo & "" & vbNewLine &
                    "                    AND Cancelled IS NULL AND BouncedCheque = 'N' AND Advance = 'Y')"

        'Query for settled advance fees

        Dim strAdvanceSettledQry As String = "SELECT unFeesAdvanceSettledDet.InstallmentId, unInstallmentMaster.InstallmentName," & vbNewLine &
                "                unFeesAdvanceSettledDet.Amount,0 AS ConcessionAmount,unFeesMaster.FeesName" & vbNewLine &
                "                FROM ((unFeesAdvanceSettled INNER JOIN unFeesAdvanceSettledDet ON unFeesAdvanceSettled.FeesSettledId =" & vbNewLine &
                "                unFeesAdvanceSettledDet.FeesSettledId) INNER JOIN unFeesMaster ON" & vbNewLine &
                "                unFeesAdvanceSettledDet.FeesId = unFeesMaster.FeesId) INNER JOIN unInstallmentMaster" & vbNewLine &
                "                ON unFeesAdvanceSettledDet.InstallmentId = unInstallmentMaster.InstallmentId  " & vbNewLine &
                "                WHERE unFeesAdvanceSettled.AdmissionNo=" & admissionNo & vbNewLine &
                "                AND unFeesAdvanceSettledDet.InstallmentId NOT IN (" & strADvanceQry & ")"


        ToPayqry2 = "Select InstallmentId, InstallmentName, FeesName" & vbNewLine &
                "                Sum(Amount) AS PAmount,Sum(ConcessionAmount) as ConcessionAmount FROM (" & ToPayqry2 & "" & vbNewLine &
                "                UNION ALL " & strAdvanceSettledQry & " AS Z1 GROUP BY InstallmentId,InstallmentName,FeesName"

        'full query

        strRtn = "SELECT Q1.InstallmentId, Q1.InstallmentName,  Q1.FeesAmount  as" & vbNewLine &
           "           Amount, Q2.PAmount AS Paid,Q2.ConcessionAmount, CASE WHEN (Q1.FeesAmount IS NULL) THEN 0 ELSE" & vbNewLine &
            "            Q1.FeesAmount END - CASE WHEN(Q2.PAmount IS NULL) THEN 0 ELSE Q2.PAmount END - CASE WHEN(Q2.ConcessionAmount IS NULL) THEN 0 ELSE Q2.ConcessionAmount END  as Balance,Q1.FeesName" & vbNewLine &
            "            FROM (" & qryFeesToPay & ")AS Q1 LEFT JOIN (" & ToPayqry2 & ") AS Q2 ON (Q1.InstallmentId = Q2.InstallmentId)"

        Return strRtn
    End Function

    ''' <summary>
    ''' Returns SQL giving, per installment and fee, the allotted amount, the paid amount and
    ''' Balance. The allotted amount sums three sources: the student's own schedule, the schedule
    ''' for the student's course and admission type, and every add-or-less row, concessions
    ''' included. Paid sums non-cancelled, non-bounced collections plus advance settlements for
    ''' installments without an advance bill.
    ''' </summary>
    Private Function designQry(ByVal admissionNoId As Long, ByVal tranObj As OleDbTransaction) As String
        Dim strRtn, strFeesPaid, strFeesAlloted1 As String
        Dim admissionTypeId As Long = getAdmissionTypeId(admissionNoId, tranObj)
        Dim courseId As Long = getCourseId(admissionNoId, tranObj)

        'first query for fees alloted according to instalment master
        'case:1 standard student
        Dim strtQry1 As String = "SELECT unInstallmentMaster.InstallmentId, unInstallmentMaster.InstallmentName, unFeesMaster.FeesName, unFeesMaster.FeesId, unStudentFeesSchedule.Amount, unInstallmentMaster.InstallmentOrder, unFeesMaster.FeesOrder FROM unInstallmentMaster INNER JOIN (unFeesMaster INNER JOIN unStudentFeesSchedule ON unFeesMaster.FeesId = unStudentFeesSchedule.FeesId) " &
        "ON unInstallmentMaster.InstallmentId = unStudentFeesSchedule.InstallmentId WHERE unStudentFeesSchedule.AdmissionNo = " & admissionNoId

        'case:2 general student
        Dim strtQry2 As String = "SELECT unInstallmentMaster.InstallmentId, unInstallmentMaster.InstallmentName, unFeesMaster.FeesName, unFeesMaster.FeesId, unFeesSchedule.Amount, unInstallmentMaster.InstallmentOrder, unFeesMaster.FeesOrder FROM (unFeesSchedule INNER JOIN unInstallmentMaster ON unFeesSchedule.InstallmentId = unInstallmentMaster.InstallmentId) INNER JOIN unFeesMaster ON unFeesSchedule.FeesId = unFeesMaster.FeesId WHERE unFeesSchedule.CourseId = " & courseId & " and unFeesSchedule.AdmissionTypeId = " & admissionTypeId

        'case:3 concession and advanced fees
        Dim strtQry3 As String = "SELECT unInstallmentMaster.InstallmentId, unInstallmentMaster.InstallmentName, unFeesMaster.FeesName, unFeesMaster.FeesId, unStudentFeesAddOrLess.Amount, unInstallmentMaster.InstallmentOrder, unFeesMaster.FeesOrder FROM unInstallmentMaster INNER JOIN (unFeesMaster INNER JOIN unStudentFeesAddOrLess ON unFeesMaster.FeesId = unStudentFeesAddOrLess.FeesId) ON unInstallmentMaster.InstallmentId = unStudentFeesAddOrLess.InstallmentId WHERE unStudentFeesAddOrLess.AdmissionNo = " & admissionNoId

        'Fees Alloted Qry
        strFeesAlloted1 = "SELECT InstallmentId, InstallmentName, FeesName, FeesId,FeesOrder , SUM(Amount) as FeesAmount FROM " & _
                      "(" & strtQry1 & " UNION ALL " & strtQry2 & " UNION ALL " & _
                       strtQry3 & ") as Q1 " & _
                      "GROUP BY InstallmentId,  InstallmentOrder, FeesOrder," &
                      " InstallmentName, FeesName, FeesId"

        'Fees paid list.

        Dim strCanceldFees As String = "SELECT unInstallmentMaster.InstallmentId, unInstallmentMaster.InstallmentName, unFeesMaster.FeesName, unFeesMaster.FeesId, unFeesCollectionDet.Amount,unFeesMaster.FeesOrder FROM ((unFeesCollection INNER JOIN unFeesCollectionDet ON unFeesCollection.BillNoId = unFeesCollectionDet.BillNoId) INNER JOIN unFeesMaster ON unFeesCollectionDet.FeesId = unFeesMaster.FeesId) INNER JOIN unInstallmentMaster ON unFeesCollectionDet.InstallmentId = unInstallmentMaster.InstallmentId " &
        "WHERE unFeesCollection.AdmissionNo = " & admissionNoId & " AND Cancelled IS NULL AND BouncedCheque = 'N'"

        'Advance Query
        Dim strADvanceQry As String = "SELECT unFeesCollectionDet.InstallmentId " &
                                     " FROM unFeesCollection INNER JOIN unFeesCollectionDet ON unFeesCollection.BillNoId = unFeesCollectionDet.BillNoId " &
                                     "WHERE unFeesCollection.AdmissionNo=" & admissionNoId & "" &
                                     " AND Cancelled IS NULL AND BouncedCheque = 'N' AND Advance = 'Y'"

        ' strtQry1 is reused here for the advance-settled payments; its earlier text is already
        ' embedded in strFeesAlloted1.
        strtQry1 = "SELECT unFeesAdvanceSettledDet.InstallmentId, unInstallmentMaster.InstallmentName, " &
                    " unFeesMaster.FeesName, unFeesAdvanceSettledDet.FeesId, unFeesAdvanceSettledDet.Amount ,unFeesMaster.FeesOrder " &
                    " FROM ((unFeesAdvanceSettled INNER JOIN " &
                "unFeesAdvanceSettledDet ON unFeesAdvanceSettled.FeesSettledId = " &
                "unFeesAdvanceSettledDet.FeesSettledId) INNER JOIN unFeesMaster ON " &
                "unFeesAdvanceSettledDet.FeesId = unFeesMaster.FeesId) INNER JOIN " &
                "unInstallmentMaster ON unFeesAdvanceSettledDet.InstallmentId = " &
                "unInstallmentMaster.InstallmentId   " &
                "WHERE unFeesAdvanceSettled.AdmissionNo=" & admissionNoId & " AND " &
                "unFeesAdvanceSettledDet.InstallmentId NOT IN (" & strADvanceQry & " ) "

        'combined qry.
        strFeesPaid = "SELECT InstallmentId, InstallmentName, FeesName, FeesId,  Sum(Amount) AS PAmount,FeesOrder FROM (" & _
    strCanceldFees & " UNION ALL " & strtQry1 & ") AS Z1 GROUP BY InstallmentId,  InstallmentName, FeesName, FeesId,FeesOrder"

        'full qry with balance
        strRtn = "SELECT Q1.InstallmentId, Q1.InstallmentName, Q1.FeesName, Q1.FeesAmount as Amount,Q1.FeesOrder, Q2.PAmount AS Paid, " &
                  "IIf (isnull(Q1.FeesAmount), 0, Q1.FeesAmount)-IIf(isnull(Q2.PAmount),0,Q2.PAmount) as Balance " &
                  "FROM (" & strFeesAlloted1 & ")AS Q1 LEFT JOIN (" & strFeesPaid & " " &
                  ") AS Q2 ON (Q1.InstallmentId = Q2.InstallmentId) AND (Q1.FeesId = Q2.FeesId)"
        ' The LEFT JOIN on installment and fee keeps unpaid fees with a null Paid, and nulls count
        ' as 0 in Balance: 5000 allotted and 3000 paid give 2000, and 5000 with no payment gives
        ' 5000.
        Return strRtn

    End Function

    ''' <summary>
    ''' True when unStudentsAvoided has any row for the admission number. The general and bus
    ''' summaries then skip the student entirely.
    ''' </summary>
    Private Function studentAvoidedFromFees(ByVal admissionNo As Long, ByVal tranObj As OleDbTransaction)

        Dim strQuery As String
        Dim cmd As New OleDbCommand
        Dim dr As OleDb.OleDbDataReader


        strQuery = "SELECT 1 From unStudentsAvoided WHERE AdmissionNo=" & admissionNo

        cmd = New OleDbCommand(strQuery, conSchool, tranObj)
        dr = cmd.ExecuteReader


        If (dr.Read()) Then
            studentAvoidedFromFees = True
        Else
            studentAvoidedFromFees = False
        End If
        dr.Close()
    End Function

    ''' <summary>
    ''' Returns the admission number of the first deleted fee bill with this receipt number, or an
    ''' empty string. The receipt text goes through strSQL before it is placed in the query, and the
    ''' result also lands in the form-level strAdmissionNo.
    ''' </summary>
    Private Function getDeletedBills(ByVal receiptNumber As String, ByVal tranObj As OleDbTransaction)

        Dim strQuery As String
        Dim cmd As OleDbCommand
        Dim dr As OleDb.OleDbDataReader


        strQuery = "SELECT AdmissionNo FROM unFeesCollectionDelete Where BillNo=" & strSQL(receiptNumber) & ""

        cmd = New OleDbCommand(strQuery, conSchool, tranObj)
        dr = Nothing
        dr = cmd.ExecuteReader

        If (dr.Read()) Then
            strAdmissionNo = dr(0)
        Else
            strAdmissionNo = ""
        End If
        dr.Close()
        Return strAdmissionNo
    End Function
    ''' <summary>
    ''' Same lookup, made against the deleted bus bills for the detailed bus report.
    ''' </summary>
    Private Function getDeletedBusBills(ByVal receiptNumber As String, ByVal tranObj As OleDbTransaction)

        Dim strQuery As String
        Dim cmd As OleDbCommand
        Dim dr As OleDb.OleDbDataReader


        strQuery = "SELECT AdmissionNo FROM unBusFeesCollectionDelete Where BillNo=" & strSQL(receiptNumber) & ""

        cmd = New OleDbCommand(strQuery, conSchool, tranObj)
        dr = Nothing
        dr = cmd.ExecuteReader

        If (dr.Read()) Then
            strAdmissionNo = dr(0)
        Else
            strAdmissionNo = ""
        End If
        dr.Close()
        Return strAdmissionNo
    End Function


#End Region

    ''' <summary>
    ''' Returns the student's admission type, or 1 when unStudentAdmissionType has no row, so
    ''' designQry then reads the type-1 schedule for the course.
    ''' </summary>
    Private Function getAdmissionTypeId(ByVal admissionNo As Long, ByVal tranObj As OleDbTransaction) As Long
        Dim qry As String

        qry = "SELECT AdmissionTypeId From unStudentAdmissionType WHERE AdmissionNo=" & admissionNo

        Dim dt As New DataTable
        dt = getDataTable(qry, conSchool, tranObj)
        If dt.Rows.Count > 0 Then
            getAdmissionTypeId = CLng(dt.Rows(0)("AdmissionTypeId"))
        Else
            getAdmissionTypeId = 1
        End If
        Return getAdmissionTypeId

    End Function

    ''' <summary>
    ''' Returns the student's course, or -1 when no Students row exists for the admission number.
    ''' </summary>
    Private Function getCourseId(ByVal admissionNo As Long, ByVal tranObj As OleDbTransaction) As Long
        Dim qry As String

        qry = "SELECT CourseId FROM Students WHERE AdmissionNo=" & admissionNo

        Dim dt As New DataTable
        dt = getDataTable(qry, conSchool, tranObj)
        If dt.Rows.Count > 0 Then
            getCourseId = dt.Rows(0)("CourseId")
        Else
            getCourseId = -1
        End If
        Return getCourseId
    End Function

    ''' <summary>
    ''' Keeps the header box in step with the row check boxes. The other checked rows are counted,
    ''' then the edited cell's pending value decides. With 5 rows, 4 others checked and this one
    ''' being checked, the count reaches 5 and the header is checked; unchecking any row clears it.
    ''' </summary>
    Private Sub dgvUploadFeesSummary_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvUploadFeesSummary.CellContentClick

        If dgvUploadFeesSummary.Rows.Count > 0 AndAlso TypeOf dgvUploadFeesSummary.CurrentCell.OwningColumn _
         Is DataGridViewCheckBoxColumn Then

            Dim ch1 As DataGridViewCheckBoxCell = CType(dgvUploadFeesSummary.CurrentCell, DataGridViewCheckBoxCell)
            Dim recCount As Long = 0
            For Each r As DataGridViewRow In dgvUploadFeesSummary.Rows
                If r.Index <> ch1.RowIndex AndAlso True.Equals(r.Cells(ch1.ColumnIndex).Value) Then recCount += 1
            Next
            If ch1.EditingCellValueChanged Then 'checking if cell value has been changed
                If ch1.EditingCellFormattedValue = False Then
                    headerchkBox.Checked = False ' Uncheck Header chk box 
                    recCount = recCount - 1
                Else
                    recCount = recCount + 1
                    If recCount = dgvUploadFeesSummary.Rows.Count Then
                        headerchkBox.Checked = True ' check header chkbox When all rows are checked
                    Else
                        headerchkBox.Checked = False ' Uncheck Header chk box
                    End If
                    Return
                End If


            End If
        End If
    End Sub

#Region "Bus Fees Summary"

    ''' <summary>
    ''' Focus-guarded grid reset for the bus fees summary, as for the other report buttons.
    ''' </summary>
    Private Sub rbtBusFeesSummary_Click(sender As Object, e As System.EventArgs) Handles rbtBusFeesSummary.Click
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "rbtBusFeesSummary" Then
                    Me.Cursor = Cursors.WaitCursor
                    initGrid()
                    Me.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

#End Region


    Private Sub rbtNewUpload_Click(sender As Object, e As System.EventArgs)
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "rbtNewUpload" Then
                    Me.Cursor = Cursors.WaitCursor
                    initGrid()
                    Me.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub rbtReupload_Click(sender As Object, e As System.EventArgs)
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "rbtReupload" Then
                    Me.Cursor = Cursors.WaitCursor
                    initGrid()
                    Me.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Focus-guarded grid reset for the detailed bus fees report; the students must be listed again
    ''' afterwards.
    ''' </summary>
    Private Sub rbtDetailedBusFees_Click(sender As Object, e As System.EventArgs) Handles rbtDetailedBusFees.Click
        Try
            If Not IsNothing(Me.ActiveControl) Then


                If Me.ActiveControl.Name = "rbtDetailedBusFees" Then
                    Me.Cursor = Cursors.WaitCursor
                    initGrid()
                    Me.Cursor = Cursors.Default
                End If


            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub


End Class
