' Builds the staff and sibling upload files as hand-written JSON from the checked rows of
' dgvToeSSOnlineData, sends a built file through telviLioOnline.UploadData, and flags uploaded
' rows in the school database. The two generate methods each set the shared strFileName, which
' uploadtoeSSOnline then sends, so a generate call must come before the upload.
' generate_Json_Staffs also collects the selected staff ids into strStaffId, the list updateStaffs
' uses. The event handlers rebuild the grid and the section, course and division selections
' whenever the data type or section changes. The custom-selection panel relies on the shared ctrl
' field being set before showSelectCustom runs.
Imports System.Data.OleDb
Imports System.Math
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

Partial Public Class frmSchoolUploadData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scans the grid top-down and writes one JSON object per checked staff row. The
    ''' comma-separated strStaffId it builds is what updateStaffs later puts in its IN clause. Ids
    ''' are prefixed with the installation id by plain text concatenation: with installation "12"
    ''' and staff 5, OfflineStaffId is written unquoted as 125.
    ''' </summary>
    Private Sub generate_Json_Staffs()
        Dim RowIndex As Long
        Dim fileNum As Integer = 0
        Dim i As Long
        Const strDivisionSQL As String = "SELECT DivisionId, ClassTeacher FROM Divisions"
        ' Divisions is read once, before the loop; each staff row then filters it through its own
        ' DataView instead of querying again.
        Dim dt As DataTable = getDataTable(strDivisionSQL, Nothing, Nothing)
        Dim dv As DataView
        Dim strDivisionId As String
        Dim blnFirstPass As Boolean

        ' Rnd returns a value in [0,1), so the suffix runs from 1 to 100000000; for example, Rnd =
        ' 0.5 gives 50000001.
        strFileName = txtInstllationId.Text & "_staff" & Int((100000000 * Rnd()) + 1) & ".json"
        strStaffId = ""
        blnFirstPass = True
        fileNum = FreeFile()
        FileOpen(fileNum, uploadFolder & strFileName, OpenMode.Output)
        ' The Finally closes the file even when a cell conversion throws partway through. In that
        ' case the file is left holding incomplete JSON.
        Try
        Print(fileNum, "[")

        With dgvToeSSOnlineData
            For RowIndex = 0 To .Rows.Count - 1
                'check the checkbox then takes it
                If .Rows(RowIndex).Cells(cxStaffId).Value.ToString = "" Then
                    ' The first row with an empty staff id ends the scan, so no row below it is
                    ' written, even if it is checked.
                    Exit For
                ElseIf dgvToeSSOnlineData.Rows(RowIndex).Cells(cxStaffSelect).Value = True Then
                    If strStaffId <> "" Then
                        strStaffId = strStaffId & ","
                    End If

                    ' For example, checking staffs 3 and 7 gives "3,7".
                    strStaffId = strStaffId & .Rows(RowIndex).Cells(cxStaffId).Value.ToString


                    ' blnFirstPass stays True until the first object is written, so "}," goes before
                    ' every object but the first. The last object is closed by the "}" after the
                    ' loop.
                    If blnFirstPass = False Then
                        Print(fileNum, "},")
                    End If

                    blnFirstPass = False
                    Print(fileNum, "{")

                    Print(fileNum, Chr(34) & "OfflineStaffId" & Chr(34) & ":" & txtInstllationId.Text & .Rows(RowIndex).Cells(cxStaffId).Value.ToString & ",")
                    ' Free-text fields go through replaceJson and are quoted. Gender and StaffRole
                    ' are quoted without escaping.
                    Print(fileNum, Chr(34) & "Name" & Chr(34) & ":" & Chr(34) & replaceJson(.Rows(RowIndex).Cells(cxStaffName).Value.ToString) & Chr(34) & ",")
                    Print(fileNum, Chr(34) & "ShortName" & Chr(34) & ":" & Chr(34) & replaceJson(.Rows(RowIndex).Cells(cxStaffShortName).Value.ToString) & Chr(34) & ",")
                    Print(fileNum, Chr(34) & "Email" & Chr(34) & ":" & Chr(34) & replaceJson(.Rows(RowIndex).Cells(cxStaffEmail).Value.ToString) & Chr(34) & ",")
                    Print(fileNum, Chr(34) & "Gender" & Chr(34) & ":" & Chr(34) & .Rows(RowIndex).Cells(cxStaffGender).Value.ToString & Chr(34) & ",")
                    ' The DOB cell must hold text in dd-MM-yyyy form: "07-03-1985" becomes
                    ' "1985-03-07". Any other form throws FormatException, which aborts the whole
                    ' file.
                    Print(fileNum, Chr(34) & "Dob" & Chr(34) & ":" & Chr(34) & Date.ParseExact(.Rows(RowIndex).Cells(cxStaffDOB).Value, "dd-MM-yyyy", Nothing).ToString("yyyy-MM-dd") & Chr(34) & ",")
                    Print(fileNum, Chr(34) & "SectionId" & Chr(34) & ":" & txtInstllationId.Text & .Rows(RowIndex).Cells(cxStaffSectionId).Value.ToString & ",")

                    'filtering the class teachers
                    strDivisionId = ""
                    dv = New DataView(dt)
                    ' The filter compares ClassTeacher with the staff id taken as text. A staff
                    ' who is class teacher of no division gets "DivisionId":[].
                    dv.RowFilter = "ClassTeacher = " & .Rows(RowIndex).Cells(cxStaffId).Value.ToString
                    For i = 0 To dv.Count - 1
                        If strDivisionId <> "" Then
                            strDivisionId = strDivisionId & ","
                        End If
                        ' Each division id gets the installation prefix: divisions 4 and 9 under
                        ' installation 12 give "124,129".
                        strDivisionId = strDivisionId & txtInstllationId.Text & dv(i)("DivisionId").ToString
                    Next

                    Print(fileNum, Chr(34) & "DivisionId" & Chr(34) & ":" & "[" & strDivisionId & "]" & ",")
                    Print(fileNum, Chr(34) & "Mobile" & Chr(34) & ":" & Chr(34) & replaceJson(.Rows(RowIndex).Cells(cxStaffMobile).Value.ToString) & Chr(34) & ",")
                    Print(fileNum, Chr(34) & "DesignationId" & Chr(34) & ":" & txtInstllationId.Text & .Rows(RowIndex).Cells(cxStaffDesignationId).Value.ToString & ",")
                    Print(fileNum, Chr(34) & "StaffRole" & Chr(34) & ":" & Chr(34) & .Rows(RowIndex).Cells(cxStaffRole).Value.ToString & Chr(34) & ",")
                    ' removeEnter runs first. Any CR left afterwards becomes a comma and any LF a
                    ' space, and only then is the text escaped.
                    Print(fileNum, Chr(34) & "Address" & Chr(34) & ":" & Chr(34) & replaceJson(Replace(Replace(removeEnter(.Rows(RowIndex).Cells(cxStaffAddress).Value.ToString), vbCr, ","), vbLf, " ")) & Chr(34) & ",")
                    ' This last property has no trailing comma. Its object is closed by the "},"
                    ' of the next written row or by the "}" after the loop.
                    Print(fileNum, Chr(34) & "TerminationStatus" & Chr(34) & ": " & .Rows(RowIndex).Cells(cxStaffTerminationStatus).Value.ToString)
                End If
            Next
        End With

        ' When no row was written, the file holds just "[]".
        If blnFirstPass = False Then
            Print(fileNum, "}")
        End If
        Print(fileNum, "]")
        Finally
        FileClose(fileNum)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one student object per run of adjacent grid rows that share an admission number, with
    ''' one SiblingsDetails entry per row. Rows of a student must be next to each other, because a
    ''' student appearing again later gets a second object. strStudentId is only reset here.
    ''' </summary>
    Private Sub generate_Json_Siblings()
        Dim fileNum As Integer
        Dim RowIndex As Long
        Dim strStudentOfflineId As Long
        Dim blnFirstPass As Boolean

        strFileName = txtInstllationId.Text & "_siblings" & Int((100000000 * Rnd()) + 1) & ".json"
        strStudentId = ""
        blnFirstPass = True
        fileNum = FreeFile()
        FileOpen(fileNum, uploadFolder & strFileName, OpenMode.Output)
        Try
        Print(fileNum, "[")

        With dgvToeSSOnlineData

            For RowIndex = 0 To .Rows.Count - 1
                If .Rows(RowIndex).Cells(cxSibAdmissionNo).Value.ToString = "" Then Exit For
                ' A new run starts when the admission number differs from that of the last student
                ' written. The serial number and Select checkbox are tested only on the first row
                ' of a run. If that row is skipped, strStudentOfflineId keeps its old value, so
                ' the next row of the same student is tested again.
                If strStudentOfflineId <> .Rows(RowIndex).Cells(cxSibAdmissionNo).Value.ToString Then
                    If CStr(.Rows(RowIndex).Cells(cxSibSlNo).Value) <> "" AndAlso dgvToeSSOnlineData.Rows(RowIndex).Cells(cxSibSelect).Value = True Then
                        strStudentOfflineId = .Rows(RowIndex).Cells(cxSibAdmissionNo).Value.ToString
                        ' Closes the previous student: the last sibling object, its array, then
                        ' the student object followed by a comma.
                        If blnFirstPass = False Then
                            Print(fileNum, "}")
                            Print(fileNum, "]")
                            Print(fileNum, "},")
                        End If

                        blnFirstPass = False
                        Print(fileNum, "{")
                        Print(fileNum, Chr(34) & "StudentOfflineId" & Chr(34) & ":" & txtInstllationId.Text & .Rows(RowIndex).Cells(cxSibStudentAdmissionNo).Value.ToString & ",")
                        Print(fileNum, Chr(34) & "Gender" & Chr(34) & ":" & Chr(34) & replaceJson(.Rows(RowIndex).Cells(cxSibGender).Value.ToString) & Chr(34) & ",")

                        Print(fileNum, Chr(34) & "SiblingsDetails" & Chr(34) & ":")
                        Print(fileNum, "[")
                        Print(fileNum, "{")
                        Print(fileNum, Chr(34) & "OfflineSiblingId" & Chr(34) & ":" & txtInstllationId.Text & .Rows(RowIndex).Cells(cxSibRelativeAdmissionNo).Value.ToString & ",")
                        ' Every sibling entry gets the same RelationId, the installation id
                        ' followed by gCnstsiblingId.
                        Print(fileNum, Chr(34) & "RelationId" & Chr(34) & ":" & txtInstllationId.Text & gCnstsiblingId & ",")
                        Print(fileNum, Chr(34) & "Gender" & Chr(34) & ":" & Chr(34) & replaceJson(.Rows(RowIndex).Cells(cxSibSibGender).Value.ToString) & Chr(34))
                    End If
                Else
                    ' The row continues the open student: its last sibling is closed and another
                    ' is opened. Rows here are written whatever their Select checkbox holds. For
                    ' example, rows A, A, B with the first A checked give student A with two
                    ' siblings, then B.
                    Print(fileNum, "},")
                    Print(fileNum, "{")
                    Print(fileNum, Chr(34) & "OfflineSiblingId" & Chr(34) & ":" & txtInstllationId.Text & .Rows(RowIndex).Cells(cxSibRelativeAdmissionNo).Value.ToString & ",")
                    Print(fileNum, Chr(34) & "RelationId" & Chr(34) & ":" & txtInstllationId.Text & gCnstsiblingId & ",")
                    Print(fileNum, Chr(34) & "Gender" & Chr(34) & ":" & Chr(34) & replaceJson(.Rows(RowIndex).Cells(cxSibSibGender).Value.ToString) & Chr(34))
                End If

            Next
        End With

        ' With nothing written, the output is "[]"; otherwise the open sibling, array and student
        ' are closed.
        If blnFirstPass = False Then
            Print(fileNum, "}") 'close Siblings
            Print(fileNum, "]") 'close Siblings
            Print(fileNum, "}") ' Close Json Student
        End If
        Print(fileNum, "]") ' close Json Student
        Finally
        FileClose(fileNum)
        End Try
    End Sub

    ''' <summary>
    ''' Copies form and shared state into an UploadData object and runs UploadSchoolData, which
    ''' sends the file named by strFileName. The service reply is kept in strOnlineResponse for the
    ''' caller. A return value of 0 maps to False and any other value to True.
    ''' </summary>
    Private Function uploadtoeSSOnline(fileActionKey As String) As Boolean
        Dim clsUpload As telviLioOnline.UploadData
        Dim retValue As Integer
        clsUpload = New telviLioOnline.UploadData
        clsUpload.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        clsUpload.installationId = txtInstllationId.Text
        clsUpload.academicYear = gAcademicYearDesc
        clsUpload.baseAddress = strBaseAddress
        clsUpload.bucketName = strBucketName
        clsUpload.fileActionKey = fileActionKey
        clsUpload.fileName = strFileName
        clsUpload.password = isAuthenticatedUser
        retValue = clsUpload.UploadSchoolData()
        strOnlineResponse = clsUpload.onlineResponse
        clsUpload = Nothing
        uploadtoeSSOnline = IIf(retValue = 0, False, True)
    End Function

    ''' <summary>
    ''' Only backslash, slash and double quote are changed, and a Nothing input is returned
    ''' unchanged. Backslashes are doubled first, so the backslashes added for / and " are not
    ''' doubled again: a\b"c becomes a\\b\"c.
    ''' </summary>
    Private Function replaceJson(strInput As String) As String
        If IsNothing(strInput) = False Then
            If strInput.Contains("\") Then
                strInput = Replace(strInput, "\", "\\")
            End If

            If strInput.Contains("/") Then
                strInput = Replace(strInput, "/", "\/")
            End If

            If strInput.Contains(Chr(34)) Then
                strInput = Replace(strInput, Chr(34), "\" & Chr(34))
            End If

        End If

        Return strInput

    End Function

    ''' <summary>
    ''' Strips whitespace runs and the characters . &amp; ? / : \ -. For example, "12-A / B.1"
    ''' becomes "12AB1".
    ''' </summary>
    Private Function removeSplCharactes(ByVal strInput As String) As String
        Dim op As String = Regex.Replace(strInput, "(\s+|\.|&|\?|\/|\:|\\|\-)", "")
        Return op
    End Function

    ''' <summary>
    ''' Sets the flag to 'Y' for each master table whose shared id list is not empty. Each list is
    ''' pasted directly into an IN clause, so it must be a comma-separated list of ids. A table
    ''' whose list is empty is left untouched.
    ''' </summary>
    Private Sub updateMasters()
        Dim comm As OleDbCommand = New OleDbCommand()
        Dim strSQL As String

        If strSectionId <> "" Then
            strSQL = "UPDATE Sections SET IsInsertedTELVILIOOnline = 'Y' WHERE SectionId IN (" & strSectionId & ")"
            comm = New OleDbCommand(strSQL, conSchool)
            comm.ExecuteNonQuery()
            comm.Dispose()
        End If
        If strCourseId <> "" Then
            strSQL = "UPDATE Courses SET IsInsertedTELVILIOOnline = 'Y' WHERE CourseId IN (" & strCourseId & ")"
            comm = New OleDbCommand(strSQL, conSchool)
            comm.ExecuteNonQuery()
            comm.Dispose()
        End If
        If strDivisionId <> "" Then
            strSQL = "UPDATE Divisions SET IsInsertedTELVILIOOnline = 'Y' WHERE DivisionId IN (" & strDivisionId & ")"
            comm = New OleDbCommand(strSQL, conSchool)
            comm.ExecuteNonQuery()
            comm.Dispose()
        End If
        If strDisabilityId <> "" Then
            strSQL = "UPDATE DisabilityMaster SET IsInsertedTELVILIOOnline = 'Y' WHERE DisabilityId IN (" & strDisabilityId & ")"
            comm = New OleDbCommand(strSQL, conSchool)
            comm.ExecuteNonQuery()
            comm.Dispose()
        End If
        If strLanguageId <> "" Then
            strSQL = "UPDATE Languages SET IsInsertedTELVILIOOnline = 'Y' WHERE LanguageID IN (" & strLanguageId & ")"
            comm = New OleDbCommand(strSQL, conSchool)
            comm.ExecuteNonQuery()
            comm.Dispose()
        End If
        If strHouseGroupId <> "" Then
            strSQL = "UPDATE HouseGroups SET IsInsertedTELVILIOOnline = 'Y' WHERE HouseGroupID IN (" & strHouseGroupId & ")"
            comm = New OleDbCommand(strSQL, conSchool)
            comm.ExecuteNonQuery()
            comm.Dispose()
        End If
        If strRelationId <> "" Then
            strSQL = "UPDATE Relations SET IsInsertedTELVILIOOnline = 'Y' WHERE RelationID IN (" & strRelationId & ")"
            comm = New OleDbCommand(strSQL, conSchool)
            comm.ExecuteNonQuery()
            comm.Dispose()
        End If
        If strDesignationId <> "" Then
            strSQL = "UPDATE Designation SET IsInsertedTELVILIOOnline = 'Y' WHERE DesignationID IN (" & strDesignationId & ")"
            comm = New OleDbCommand(strSQL, conSchool)
            comm.ExecuteNonQuery()
            comm.Dispose()
        End If
    End Sub

    Private Sub updateStudents()
        Dim comm As OleDbCommand = New OleDbCommand()
        Dim strSQL As String
        ' strStudentId must hold at least one id, because an empty list would produce "IN ()".
        strSQL = "UPDATE Students SET IsInsertedTELVILIOOnline = 'Y' WHERE AdmissionNo IN (" & strStudentId & ")"
        comm = New OleDbCommand(strSQL, conSchool)
        comm.ExecuteNonQuery()
        comm.Dispose()
    End Sub

    Private Sub updateStaffs()
        Dim comm As OleDbCommand = New OleDbCommand()
        Dim strSQL As String
        ' The list is built by generate_Json_Staffs; for example, "3,7" gives WHERE StaffID IN
        ' (3,7).
        strSQL = "UPDATE Staffs SET IsInsertedTELVILIOOnline = 'Y' WHERE StaffID IN (" & strStaffId & ")"
        comm = New OleDbCommand(strSQL, conSchool)
        comm.ExecuteNonQuery()
        comm.Dispose()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Try
            ' The cursor is reset on both the normal and the error path, so a failed refresh does
            ' not leave the wait cursor showing.
            Me.Cursor = Cursors.WaitCursor
            refreshForm()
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

    Private Sub rbtStudents_Click(sender As Object, e As EventArgs) Handles rbtStudents.Click
        Try
            'no need to put call-back during initil loading
            If IsNothing(ActiveControl) = False Then
                ' The ActiveControl name check limits the work to a real user click on this
                ' button, not to a programmatic change of Checked.
                If ActiveControl.Name = "rbtStudents" Then
                    Me.Cursor = Cursors.WaitCursor
                    rbtNewUpload.Checked = True
                    refreshGrid()
                    initGrid()
                    ' The custom section, course and division selections are cleared whenever the
                    ' data type changes.
                    contentDelete(clscustomarray.Section)
                    contentDelete(clscustomarray.Course)
                    contentDelete(clscustomarray.Division)
                    setCombo()
                    Me.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub rbtStaffs_Click(sender As Object, e As EventArgs) Handles rbtStaffs.Click
        Try
            If IsNothing(ActiveControl) = False Then
                If ActiveControl.Name = "rbtStaffs" Then
                    Me.Cursor = Cursors.WaitCursor
                    refreshGrid()
                    initGrid()
                    contentDelete(clscustomarray.Section)
                    contentDelete(clscustomarray.Course)
                    contentDelete(clscustomarray.Division)
                    ' setCombo runs when the section is not Custom. It also runs under Custom when
                    ' selectedIndex is still 0, that is, when the user has not picked a section
                    ' since the last type switch.
                    If ActiveControl.Name = "rbtStaffs" And cboSection.SelectedValue <> gCnstCustom Then
                        setCombo()
                    End If
                    If ActiveControl.Name = "rbtStaffs" And cboSection.SelectedValue = gCnstCustom And selectedIndex = 0 Then
                        setCombo()
                    End If
                    controlChange()
                    ' New upload is forced unless Reupload is checked with a specific section. If
                    ' Reupload is checked and the section is All, New upload is checked instead.
                    If rbtReupload.Checked = False Then
                        rbtNewUpload.Checked = True
                    ElseIf cboSection.SelectedValue = gCnstAll Then
                        rbtNewUpload.Checked = True
                    Else
                        rbtNewUpload.Checked = False

                    End If
                    ' Resets the marker that cboSection_SelectedIndexChanged sets to 1.
                    selectedIndex = 0
                    Me.Cursor = Cursors.Default
                End If

            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub rbtSiblings_Click(sender As Object, e As EventArgs) Handles rbtSiblings.Click
        Try
            If IsNothing(ActiveControl) = False Then
                If ActiveControl.Name = "rbtSiblings" Then
                    Me.Cursor = Cursors.WaitCursor
                    rbtNewUpload.Checked = True
                    refreshGrid()
                    initGrid()
                    contentDelete(clscustomarray.Section)
                    contentDelete(clscustomarray.Course)
                    contentDelete(clscustomarray.Division)
                    ' controlChange runs before setCombo here, whereas rbtStaffs_Click runs it
                    ' afterwards.
                    controlChange()
                    If ActiveControl.Name = "rbtSiblings" And cboSection.SelectedValue <> gCnstCustom Then
                        setCombo()
                    End If
                    If ActiveControl.Name = "rbtSiblings" And cboSection.SelectedValue = gCnstCustom And selectedIndex = 0 Then
                        setCombo()
                    End If
                    selectedIndex = 0
                    Me.Cursor = Cursors.Default
                End If

            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when the user changes the section; the Select entry and a Nothing value are
    ''' ignored. Setting selectedIndex to 1 stops a later staff or sibling click from rebuilding the
    ''' combos while Custom is chosen.
    ''' </summary>
    Private Sub cboSection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSection.SelectedIndexChanged
        Try
            If IsNothing(ActiveControl) = False Then
                If ActiveControl.Name = "cboSection" Then
                    chkCustomSelectAll.Checked = False
                    selectedIndex = 1
                    If cboSection.SelectedValue <> gCnstSelect And cboSection.SelectedValue <> Nothing Then
                        ctrl = cboSection
                        ' Custom opens the check-list panel under the combo and disables the other
                        ' controls until the panel is done.
                        If cboSection.SelectedValue = gCnstCustom Then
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
                            uEnableControls(True, dgvToeSSOnlineData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, rbtStudents, btnUpload, rbtStaffs, rbtSiblings, btnRefresh)
                            contentDelete(clscustomarray.Section)
                            contentDelete(clscustomarray.Course)
                            contentDelete(clscustomarray.Division)
                            ' The ids and lists are refreshed in order: section id, then course
                            ' list, course id, division list and division id.
                            getSectionId()
                            fillCourse()
                            getCourseId()
                            fillDivision()
                            getDivisionId()
                            controlChange()

                        End If
                        initGrid()
                        ' Emptying the form-level dt after initGrid leaves no earlier rows behind
                        ' for the new section.
                        dt.Clear()
                    End If
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when ctl is visible and is the active control. It stores the active control in
    ''' ctrl, which showSelectCustom reads, and opens the custom panel when isShowCustom is True.
    ''' </summary>
    Private Sub controlChange(ctl As Control, ctlName As String, Optional showMore As Boolean = False, Optional isShowCustom As Boolean = False,
                                  Optional strBoundColumn As String = "", Optional strlistField As String = "", Optional strTable As String = "")
        Try
            If ctl.Visible Then
                If Me.ActiveControl.Name = ctlName Then
                    Me.Cursor = Cursors.WaitCursor
                    initGrid()
                    ctrl = Me.ActiveControl
                    If isShowCustom = True Then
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
    ''' ctrl must be set before this call; it decides which controls are disabled. The panel is
    ''' placed just below the combo, offset by the group box: a combo at (10,20) with height 21
    ''' inside gbTop at (5,5) puts the panel at (15,46).
    ''' </summary>
    Private Sub showSelectCustom(cbo As ComboBox)
        pnlCustom.Visible = True
        checkCustomSelection()
        If ctrl.Name = "cboSection" Then
            uEnableControls(False, dgvToeSSOnlineData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, rbtStudents, btnUpload, rbtStaffs, rbtSiblings, btnRefresh, rbtNewUpload, rbtReupload)
        ElseIf ctrl.Name = "cboCourse" Then
            uEnableControls(False, dgvToeSSOnlineData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, rbtStudents, btnUpload, rbtStaffs, rbtSiblings, btnRefresh, rbtNewUpload, rbtReupload)
        ElseIf ctrl.Name = "cboDivision" Then
            uEnableControls(False, dgvToeSSOnlineData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, rbtStudents, btnUpload, rbtStaffs, rbtSiblings, btnRefresh, rbtNewUpload, rbtReupload)
        End If
        pnlCustom.Focus()
        pnlCustom.Location = New Point(cbo.Left + gbTop.Left, cbo.Top + cbo.Height + gbTop.Top)
        pnlCustom.BringToFront()
    End Sub

    Private Sub collectCheckedIds()
        ' After the loop, Index holds the number of checked items. checkedIds is first sized to the
        ' list, and a non-numeric second sub-item makes CInt throw.
        ReDim checkedIds(lstCustom.Items.Count - 1)
        Array.Clear(checkedIds, 0, checkedIds.Length)
        Index = 0
        For i As Integer = 0 To lstCustom.Items.Count - 1
            ' Checked ids are packed from slot 0 upward. If items 0 and 2 are checked, slots 0 and
            ' 1 are filled and the rest stay 0.
            If lstCustom.Items(i).Checked = True Then
                checkedIds(Index) = CInt(lstCustom.Items(i).SubItems(1).Text)
                Index = Index + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Places a checkbox over the header cell of the cxStdSelect column (row -1 is the header row),
    ''' shifted 42 pixels right and 2 down. Removing the handler before adding it keeps a single
    ''' subscription however often this runs, so one click toggles the rows once.
    ''' </summary>
    Private Sub addCheckBoxToGrid()
        Dim rect As Rectangle = dgvToeSSOnlineData.GetCellDisplayRectangle(cxStdSelect, -1, True)
        headerchkBox.Size = New Size(18, 18)
        rect.Offset(42, 2)
        headerchkBox.Location = rect.Location
        dgvToeSSOnlineData.Controls.Add(headerchkBox)
        RemoveHandler headerchkBox.Click, AddressOf HeaderCheckBox_Clicked
        AddHandler headerchkBox.Click, AddressOf HeaderCheckBox_Clicked

    End Sub

    Private Sub HeaderCheckBox_Clicked(sender As Object, e As EventArgs)
        ' EndEdit commits any checkbox edit in progress before the loop sets the values.
        dgvToeSSOnlineData.EndEdit()
        For Each dr As DataGridViewRow In dgvToeSSOnlineData.Rows
            ' Only rows whose second column has a value are changed, so empty trailing rows stay
            ' unchecked.
            If CStr(dr.Cells(1).Value) <> "" Then
                TryCast(dr.Cells("checkBoxColumn"), DataGridViewCheckBoxCell).Value = headerchkBox.Checked
            End If
        Next
    End Sub

    Private Sub dgvToeSSOnlineData_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvToeSSOnlineData.CellClick

    End Sub
End Class
