Imports System.Data.OleDb

''' <summary>
''' UAS > Upload Data: sends the UAS parts, subjects, tools and course subjects to telviLio Online
''' and marks them IsInsertedeSSOnline, so that UAS Upload Exams and Download Marks can offer
''' them. New Upload lists the rows not yet sent, Reupload those already sent. frmStateTabUpload
''' does the same for the State tabulation masters.
''' </summary>
Partial Public Class frmUASUploadData
    Inherits System.Windows.Forms.Form

    'Grid columns: heading rows carry "*" in cxId; record rows carry their group in cxTable
    Const cxId As Byte = 0
    ''' <summary>
    ''' Heading rows leave the serial number empty, which is how the select-all box tells them apart
    ''' from record rows.
    ''' </summary>
    Const cxSlNo As Byte = 1
    Const cxSelect As Byte = 2
    Const cxName As Byte = 3
    Const cxSort As Byte = 4
    Const cxTable As Byte = 5
    ''' <summary>
    ''' These three ids are filled only for course subject rows; the JSON writer prefixes each with
    ''' the installation id.
    ''' </summary>
    Const cxCourseId As Byte = 6
    Const cxPartId As Byte = 7
    Const cxSubjectId As Byte = 8

    ''' <summary>
    ''' Lives inside the grid's control collection, drawn over the tick column's header cell; its
    ''' Click handler sets every record row's tick.
    ''' </summary>
    Dim WithEvents headerchkBox As New CheckBox
    Dim uploadFolder As String
    ''' <summary>
    ''' Set by generate_Json_Masters and read by uploadtoeSSOnline, so the JSON must be written
    ''' before the upload call; refreshForm and upload clear it.
    ''' </summary>
    Dim strFileName As String
    Dim strBaseAddress As String
    Dim strBucketName As String
    ''' <summary>
    ''' Filled from the upload object after each attempt and passed to showFailedMessage when the
    ''' portal refuses the file.
    ''' </summary>
    Dim strOnlineResponse As String

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Wait cursor stays on while the settings are read and the grid is built; the Catch restores
    ''' it before reporting, so a failed load does not leave the form busy.
    ''' </summary>
    Private Sub frmUASUploadData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Cursor = Cursors.WaitCursor
            showTitleIcon(Me)
            refreshForm()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>The tabulation type: the portal's tabulationTypeCode and the fileActionKey prefix.</summary>
    Protected Overridable ReadOnly Property tabulationType As String
        Get
            ' The upload key becomes "UAS_MASTER_INSERT" or "UAS_MASTER_UPDATE", and the file name
            ' carries "uasmaster"; an override changes the key, the file name and the portal's
            ' tabulation type code together.
            Return "UAS"
        End Get
    End Property

    ''' <summary>
    ''' Reads the connection settings that isValidView requires, then resets to New Upload with an
    ''' empty grid, so View must be pressed again before anything can be uploaded.
    ''' </summary>
    Private Sub refreshForm()
        txtInstllationId.Text = getParams("INSTALLATION-ID", conReg, Nothing)
        txteSSSchoolId.Text = geSSSchoolId
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg, Nothing)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg, Nothing)
        strFileName = ""
        rbtNewUpload.Checked = True
        initGrid()
    End Sub

    Private Sub initGrid()
        With dgvToeSSOnlineData
            .Rows.Clear()
            .Columns.Clear()
            .ColumnHeadersDefaultCellStyle.Font = New Font("Microsoft Sans Serif", 9.75F, FontStyle.Bold)
            ' Eight headings are laid down first; inserting the tick column at index 2 pushes Name
            ' to 3 and Order to 4, which is what the cx constants expect.
            uDgdfillHeader(dgvToeSSOnlineData, New String() {"Id", "Sl.No.", "Name", "Order", "", "", "", ""})
            Dim chkcol As New DataGridViewCheckBoxColumn
            chkcol.Name = "checkBoxColumn"
            chkcol.HeaderText = ""
            .Columns.Insert(cxSelect, chkcol)
            ' Nine width values, one per column once the tick column is in place.
            uDgdSetColumnWidthAuto(dgvToeSSOnlineData, New Double() {0, 1, 1, 10, 1, 0, 0, 0, 0})
            udgdColumnAlign(dgvToeSSOnlineData, DataGridViewContentAlignment.MiddleCenter, New Integer() {cxSlNo, cxSort})
            udgdColumnNotSortable(dgvToeSSOnlineData, New Integer() {0, 1, 2, 3, 4, 5, 6, 7, 8})
            For Each col As DataGridViewColumn In .Columns
                ' Only the tick column accepts edits; every other cell is display only.
                col.ReadOnly = (col.Index <> cxSelect)
            Next
            ' The select-all box sits in the header cell of the tick column.
            Dim rect As Rectangle = .GetCellDisplayRectangle(cxSelect, -1, True)
            headerchkBox.Size = New Size(18, 18)
            ' Centres the 18-pixel box in the header cell, e.g. a 40-pixel-wide cell gives an
            ' offset of (40 - 18) \ 2 = 11.
            headerchkBox.Location = New Point(rect.X + (rect.Width - 18) \ 2, rect.Y + 3)
            headerchkBox.Checked = False
            ' initGrid runs on every View, mode switch and refresh, so the box is added only once
            ' and merely unticked on later calls.
            If Not .Controls.Contains(headerchkBox) Then .Controls.Add(headerchkBox)
        End With
    End Sub

    Private Sub headerchkBox_Click(sender As Object, e As EventArgs) Handles headerchkBox.Click
        ' Commits any half-finished cell edit so the loop below is not overwritten by it.
        dgvToeSSOnlineData.EndEdit()
        For Each dr As DataGridViewRow In dgvToeSSOnlineData.Rows
            If CStr(dr.Cells(cxSlNo).Value) <> "" Then dr.Cells(cxSelect).Value = headerchkBox.Checked
        Next
    End Sub

    ''' <summary>
    ''' Checks installation id, school id, base address and bucket name in that order and stops at
    ''' the first empty one with its own message.
    ''' </summary>
    Private Function isValidView() As Boolean
        If txtInstllationId.Text = "" Then
            uMsgE("Set Installation Id")
            Return False
        End If
        If txteSSSchoolId.Text = "" Then
            uMsgE("Set telviLio School Id")
            Return False
        End If
        If strBaseAddress = "" Then
            uMsgE("Set telviLio Base Address ")
            Return False
        End If
        If strBucketName = "" Then
            uMsgE("Set telviLio Bucket Name")
            Return False
        End If
        Return True
    End Function

    Private Sub btnView_Click(sender As Object, e As EventArgs) Handles btnView.Click
        Try
            If isValidView() Then
                Me.Cursor = Cursors.WaitCursor
                initGrid()
                viewMasters()
                Me.Cursor = Cursors.Default
                ' addGroup adds nothing for an empty table, so zero rows means all four queries
                ' came back empty.
                If dgvToeSSOnlineData.Rows.Count <= 0 Then uMsgE("No data to view")
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

#Region "ViewMasters"
    ''' <summary>
    ''' One block per master group, a bold heading row followed by its records. New Upload lists
    ''' the rows whose IsInsertedeSSOnline is Null, Reupload those where it is set.
    ''' </summary>
    Protected Overridable Sub viewMasters()
        ' Appended straight after the column name, e.g. "WHERE IsInsertedeSSOnline Is Null" for
        ' New Upload.
        Dim strFilter As String = IIf(rbtNewUpload.Checked, " Is Null", " Is Not Null")
        Dim tblCourseSubjects As DataTable

        ' Only Parts returns a SortOrder column, so only part rows get a value in the Order column
        ' and a SortOrder field in the JSON.
        addGroup("Parts", "Parts", getDataTable("SELECT PartId AS Id, PartName AS Name, PartOrder AS SortOrder FROM USAPartMaster WHERE IsInsertedeSSOnline" & strFilter & " ORDER BY PartOrder", conSchool))
        addGroup("Subjects", "Subjects", getDataTable("SELECT SubjectId AS Id, SubjectName AS Name FROM USASubjectMaster WHERE IsInsertedeSSOnline" & strFilter & " ORDER BY SubjectName", conSchool))
        addGroup("Tools", "Tools", getDataTable("SELECT ToolId AS Id, ToolName AS Name FROM USAToolMaster WHERE IsInsertedeSSOnline" & strFilter & " ORDER BY ToolName", conSchool))

        tblCourseSubjects = getDataTable("SELECT USACourseSubject.CourseSubjectId AS Id, Courses.Description AS CourseName, USAPartMaster.PartName, USASubjectMaster.SubjectName, USACoursePart.CourseId, USACoursePart.PartId, USACourseSubject.SubjectId
                    FROM (((USACourseSubject INNER JOIN USACoursePart ON USACourseSubject.CoursePartId = USACoursePart.CoursePartId)
                    INNER JOIN Courses ON USACoursePart.CourseId = Courses.CourseID)
                    INNER JOIN USAPartMaster ON USACoursePart.PartId = USAPartMaster.PartId)
                    INNER JOIN USASubjectMaster ON USACourseSubject.SubjectId = USASubjectMaster.SubjectId
                    WHERE USACourseSubject.IsInsertedeSSOnline" & strFilter & " ORDER BY Courses.CourseOrder, USAPartMaster.PartOrder, USASubjectMaster.SubjectName", conSchool)
        ' Course subjects have no single name column, so one is built as "course - part - subject"
        ' for display.
        tblCourseSubjects.Columns.Add("Name")
        For Each dr As DataRow In tblCourseSubjects.Rows
            dr("Name") = dr("CourseName") & " - " & dr("PartName") & " - " & dr("SubjectName")
        Next
        addGroup("CourseSubjects", "Course Subjects", tblCourseSubjects)
    End Sub

    ''' <summary>
    ''' strTable is the key used later as the JSON property and by updateSql; strHeading is only the
    ''' visible text. An empty table adds no heading either.
    ''' </summary>
    Protected Sub addGroup(strTable As String, strHeading As String, tbl As DataTable)
        Dim intRow, i As Integer
        If tbl.Rows.Count = 0 Then Exit Sub
        With dgvToeSSOnlineData
            intRow = .Rows.Add()
            .Rows(intRow).Cells(cxId).Value = "*"
            .Rows(intRow).Cells(cxName).Value = strHeading
            .Rows(intRow).Cells(cxName).Style.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
            ' The heading's tick cell is locked; isTicked also skips heading rows by their "*" id.
            .Rows(intRow).Cells(cxSelect).ReadOnly = True
            For i = 0 To tbl.Rows.Count - 1
                intRow = .Rows.Add()
                .Rows(intRow).Cells(cxId).Value = tbl.Rows(i).Item("Id")
                ' Serial numbers restart at 1 in each group.
                .Rows(intRow).Cells(cxSlNo).Value = i + 1
                .Rows(intRow).Cells(cxSelect).Value = False
                .Rows(intRow).Cells(cxName).Value = uNullStr(tbl.Rows(i).Item("Name"))
                .Rows(intRow).Cells(cxTable).Value = strTable
                If tbl.Columns.Contains("SortOrder") Then .Rows(intRow).Cells(cxSort).Value = uNullStr(tbl.Rows(i).Item("SortOrder"))
                If tbl.Columns.Contains("CourseId") Then
                    .Rows(intRow).Cells(cxCourseId).Value = tbl.Rows(i).Item("CourseId")
                    .Rows(intRow).Cells(cxPartId).Value = tbl.Rows(i).Item("PartId")
                    .Rows(intRow).Cells(cxSubjectId).Value = tbl.Rows(i).Item("SubjectId")
                End If
            Next
        End With
    End Sub
#End Region

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        Try
            ' Commits a tick still being edited so isUploadable sees it.
            dgvToeSSOnlineData.EndEdit()
            If isUploadable() = True Then
                ' Tells the login form which form to call upload on after a successful login.
                frmUserLogin.strFormName = Me.Name
                ' When the stored setting matches this fixed value the upload runs at once;
                ' otherwise the login dialog is shown and calls upload itself.
                If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
                    upload()
                Else
                    frmUserLogin.BringToFront()
                    frmUserLogin.ShowDialog()
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Sends the ticked rows; frmUserLogin calls this back after the login. The rows are marked
    ''' IsInsertedeSSOnline only after the portal accepts the file.
    ''' </summary>
    Public Sub upload()
        Try
            strFileName = ""
            strOnlineResponse = ""
            ' One folder per installation, e.g. installation 101 writes under ...\UPLOADS\101\;
            ' CreateDirectory does nothing if the folder already exists.
            My.Computer.FileSystem.CreateDirectory("C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\")
            uploadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\"
            If isNetwork() Then
                ' Checked again here because upload is also entered from the login form, not only
                ' from btnUpload_Click.
                If isUploadable() Then
                    Me.Cursor = Cursors.WaitCursor
                    generate_Json_Masters()
                    If uploadtoeSSOnline(tabulationType & IIf(rbtNewUpload.Checked, "_MASTER_INSERT", "_MASTER_UPDATE")) = True Then
                        ' Rows are marked only after the portal accepts the file; a refused upload
                        ' leaves them unmarked so they are offered again.
                        updateMasters()
                        ' Passes the same value that btnUpload_Click compares against.
                        UpdateParams("z†‰‰|z‹")
                        Me.Cursor = Cursors.Default
                        uMsgI("Uploaded Successfully")
                        startTimer()
                        ' Rebuilding under New Upload drops the rows just marked 'Y', since the
                        ' filter asks for Null; under Reupload they stay listed.
                        initGrid()
                        viewMasters()
                    Else
                        Me.Cursor = Cursors.Default
                        showFailedMessage(strOnlineResponse)
                    End If
                End If
                Me.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Function isTicked(dr As DataGridViewRow) As Boolean
        ' AndAlso keeps CBool from reading the heading rows' tick cell, which is never given a
        ' value.
        Return CStr(dr.Cells(cxId).Value) <> "*" AndAlso CBool(dr.Cells(cxSelect).Value)
    End Function

    Private Function isUploadable() As Boolean
        ' Rows.Count includes heading rows, so a grid with rows but no ticks falls through to the
        ' second message.
        If dgvToeSSOnlineData.Rows.Count = 0 Then
            uMsgI("No Data")
            Return False
        End If
        For Each dr As DataGridViewRow In dgvToeSSOnlineData.Rows
            If isTicked(dr) Then Return True
        Next
        uMsgE("Select any one of the data")
        Return False
    End Function

    ''' <summary>
    ''' Writes one JSON object whose keys are the groups, each an array of its ticked rows. Ids
    ''' are the installation id and the row id joined, e.g. 101 and 3 give 1013.
    ''' </summary>
    Private Sub generate_Json_Masters()
        Dim filewrite As Integer
        Dim strCurrentTable As String = ""
        Dim strInst As String = txtInstllationId.Text

        ' Int(100000000 * Rnd() + 1) gives 1 to 100000000, e.g. "101_uasmaster48213.json" for
        ' installation 101.
        strFileName = strInst + "_" + LCase(tabulationType) + "master" + CStr(Int(100000000.0 * Rnd() + 1)) + ".json"
        filewrite = FreeFile()
        ' Output mode replaces any file of the same name; Print writes no line breaks, so the JSON
        ' ends up as one line.
        FileOpen(filewrite, uploadFolder + strFileName, OpenMode.Output)
        Print(filewrite, "{")
        For Each dr As DataGridViewRow In dgvToeSSOnlineData.Rows
            If isTicked(dr) Then
                ' A change of group closes the previous object and array before opening the new
                ' key; within a group "}," separates objects. This relies on addGroup keeping each
                ' group's rows together.
                If strCurrentTable <> dr.Cells(cxTable).Value.ToString Then
                    If strCurrentTable <> "" Then
                        Print(filewrite, "}")
                        Print(filewrite, "],")
                    End If
                    strCurrentTable = dr.Cells(cxTable).Value.ToString
                    Print(filewrite, Chr(34) + strCurrentTable + Chr(34) + ":[")
                Else
                    Print(filewrite, "},")
                End If
                Print(filewrite, "{")
                If strCurrentTable = "CourseSubjects" Then
                    ' Ids are joined as digits and written unquoted, so the portal receives them
                    ' as numbers.
                    Print(filewrite, Chr(34) + "OfflineId" + Chr(34) + ":" + strInst + dr.Cells(cxId).Value.ToString + ",")
                    Print(filewrite, Chr(34) + "CourseId" + Chr(34) + ":" + strInst + dr.Cells(cxCourseId).Value.ToString + ",")
                    Print(filewrite, Chr(34) + "PartId" + Chr(34) + ":" + strInst + dr.Cells(cxPartId).Value.ToString + ",")
                    Print(filewrite, Chr(34) + "SubjectId" + Chr(34) + ":" + strInst + dr.Cells(cxSubjectId).Value.ToString)
                Else
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(dr.Cells(cxName).Value.ToString) + Chr(34) + ",")
                    If strCurrentTable = "Parts" And CStr(dr.Cells(cxSort).Value) <> "" Then
                        Print(filewrite, Chr(34) + "OfflineId" + Chr(34) + ":" + strInst + dr.Cells(cxId).Value.ToString + ",")
                        Print(filewrite, Chr(34) + "SortOrder" + Chr(34) + ":" + CStr(uNullNum(dr.Cells(cxSort).Value)))
                    Else
                        Print(filewrite, Chr(34) + "OfflineId" + Chr(34) + ":" + strInst + dr.Cells(cxId).Value.ToString)
                    End If
                End If
            End If
        Next
        ' Closes the last object and array; isUploadable has already ensured at least one row was
        ' written.
        If strCurrentTable <> "" Then
            Print(filewrite, "}")
            Print(filewrite, "]")
        End If
        Print(filewrite, "}")
        FileClose(filewrite)
    End Sub

    Private Function replaceJson(strInput As String) As String
        ' Backslashes are doubled first so the backslash added before each quote is not doubled
        ' again, e.g. a"b\ becomes a\"b\\.
        Return Replace(Replace(strInput, "\", "\\"), Chr(34), "\" & Chr(34))
    End Function

    Private Function uploadtoeSSOnline(fileActionKey As String) As Boolean
        Dim clsUpload As New telviLioOnline.UploadData
        Dim retValue As Integer
        clsUpload.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        ' CInt throws on a non-numeric installation id; the exception is reported by upload's
        ' Catch.
        clsUpload.installationId = CInt(txtInstllationId.Text)
        clsUpload.academicYear = gAcademicYearDesc
        clsUpload.baseAddress = strBaseAddress
        clsUpload.bucketName = strBucketName
        clsUpload.fileActionKey = fileActionKey
        clsUpload.fileName = strFileName
        clsUpload.isNewUpload = rbtNewUpload.Checked
        clsUpload.tabulationTypeCode = tabulationType
        clsUpload.password = isAuthenticatedUser
        retValue = clsUpload.UploadSchoolData()
        strOnlineResponse = clsUpload.onlineResponse
        clsUpload = Nothing
        ' Any non-zero result from UploadSchoolData counts as accepted.
        Return retValue <> 0
    End Function

    ''' <summary>The statement that marks one row of a master group sent; its id is the parameter.</summary>
    Protected Overridable Function updateSql(strTable As String) As String
        ' Anything other than Parts, Subjects or Tools is taken as a course subject row.
        Select Case strTable
            Case "Parts" : Return "UPDATE USAPartMaster SET IsInsertedeSSOnline = 'Y' WHERE PartId = ?"
            Case "Subjects" : Return "UPDATE USASubjectMaster SET IsInsertedeSSOnline = 'Y' WHERE SubjectId = ?"
            Case "Tools" : Return "UPDATE USAToolMaster SET IsInsertedeSSOnline = 'Y' WHERE ToolId = ?"
            Case Else : Return "UPDATE USACourseSubject SET IsInsertedeSSOnline = 'Y' WHERE CourseSubjectId = ?"
        End Select
    End Function

    ''' <summary>
    ''' One UPDATE per ticked row on conSchool; under Reupload the rows are already 'Y' and are
    ''' simply set again.
    ''' </summary>
    Private Sub updateMasters()
        Dim comm As OleDbCommand
        For Each dr As DataGridViewRow In dgvToeSSOnlineData.Rows
            If isTicked(dr) Then
                comm = New OleDbCommand(updateSql(dr.Cells(cxTable).Value.ToString), conSchool)
                ' OleDb binds "?" parameters by position, so the name "Id" only labels the single
                ' value.
                comm.Parameters.AddWithValue("Id", CLng(dr.Cells(cxId).Value))
                comm.ExecuteNonQuery()
                comm.Dispose()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Switching mode empties the grid so rows listed for one mode cannot be sent under the other
    ''' mode's key.
    ''' </summary>
    Private Sub rbtNewUpload_Click(sender As Object, e As EventArgs) Handles rbtNewUpload.Click, rbtReupload.Click
        Try
            initGrid()
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Re-reads the settings, so changes made elsewhere take effect without reopening the form.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            refreshForm()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' The form is disposed before Close is called.
        Me.Dispose()
        Me.Close()
    End Sub
End Class
