' Fills the grid dgvToeSSOnlineData with staff or sibling records and sends the chosen data set
' online. Filters come from the section, course and division combo boxes and the new-or-update
' radio buttons. btnUpload_Click first checks with isUploadable that the grid holds data and a
' ticked row. It then calls upload either directly or after showing frmUserLogin, depending on a
' stored parameter. upload picks an upload type from the radio buttons, generates JSON, calls
' uploadtoeSSOnline and, on success, marks the records, updates parameters, restarts the timer and
' reloads the grid. The grid is read by fixed column positions, so the view methods and the
' selection check must agree on the column layout.
Partial Public Class frmSchoolUploadData
    Inherits System.Windows.Forms.Form

    Private Sub viewStaffs()
        Dim strQry As String
        Dim tbl = New DataTable

        ' Builds an Access external-database reference: the bracketed path to Register.mdb under
        ' gDataPath, with the password returned by Decrypt. This lets the query below join
        ' StaffRegister from a separate file without a linked table.
        Dim regStaffColumns As String = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].StaffRegister"

        ' The trailing "where 1=1" lets every later filter be appended as " AND ..." without
        ' checking whether it is the first condition.
        strQry = "Select Staffs.StaffId, Staffs.Name, Staffs.ShortName, StaffRegister.Gender, " &
                        " StaffRegister.DOB, Staffs.MobileNo, Staffs.Email, Staffs.SectionId, " &
                        "  Staffs.DesignationId, Staffs.TeachingStaff, Staffs.Address, StaffRegister.DateOfLeaving " &
                        " FROM Staffs " &
                        " INNER JOIN (Select * FROM " & regStaffColumns & ") As " &
                        " StaffRegister On Staffs.StaffID =StaffRegister.StaffID where 1=1"

        ' gCnstAll adds no filter. gCnstCustom uses the comma-separated id list kept in
        ' cboSection.Tag inside an IN clause. Any other value filters on that single SectionID.
        If cboSection.SelectedValue <> gCnstAll Then
            If cboSection.SelectedValue = gCnstCustom Then
                strQry &= " AND Staffs.SectionID IN (" & cboSection.Tag & ")"

            Else
                strQry &= " AND Staffs.SectionID = " & cboSection.SelectedValue
            End If
        End If
        ' New-upload mode lists only staff whose IsInsertedTELVILIOOnline is Null. Update mode lists
        ' only staff where it is set.
        If rbtNewUpload.Checked Then
            strQry &= " And Staffs.IsInsertedTELVILIOOnline Is Null"

        Else
            strQry &= " And Staffs.IsInsertedTELVILIOOnline Is Not Null"

        End If
        strQry &= " ORDER BY Staffs.Name"
        tbl = getDataTable(strQry, Nothing, Nothing)
        With dgvToeSSOnlineData
            ' After clearing, a grid row is added only when i reaches the current row count, so
            ' grid row i always holds table record i.
            .Rows.Clear()
            Dim i As Long
            While i < tbl.Rows.Count
                If i >= .Rows.Count Then .Rows.Add()
                .Rows(i).Cells(cxStaffId).Value = tbl.Rows(i)("StaffId")
                ' The serial number is 1-based: record 0 shows 1, record 1 shows 2.
                .Rows(i).Cells(cxStaffSlNo).Value = i + 1
                .Rows(i).Cells(cxStaffName).Value = tbl.Rows(i)("Name").ToString
                .Rows(i).Cells(cxStaffShortName).Value = uNullStr(tbl.Rows(i)("ShortName"))
                ' Any Gender other than a trimmed "M", including a null value whose ToString is
                ' empty, is shown as Female.
                If tbl.Rows(i)("Gender").ToString.Trim = "M" Then
                    .Rows(i).Cells(cxStaffGender).Value = "Male"

                Else
                    .Rows(i).Cells(cxStaffGender).Value = "Female"

                End If
                .Rows(i).Cells(cxStaffDOB).Value = Format(tbl.Rows(i)("DOB"), "dd-MM-yyyy")
                ' Both contact columns pass through uNullStr before getFirstOne, so a null column
                ' reaches getFirstOne as a string rather than DBNull.
                .Rows(i).Cells(cxStaffMobile).Value = getFirstOne(uNullStr(tbl.Rows(i)("MobileNo")))
                .Rows(i).Cells(cxStaffEmail).Value = getFirstOne(uNullStr(tbl.Rows(i)("Email")))
                .Rows(i).Cells(cxStaffSectionId).Value = tbl.Rows(i)("SectionId")
                .Rows(i).Cells(cxStaffDesignationId).Value = tbl.Rows(i)("DesignationId")
                ' The role is written as the literal text "Teacher" or "NonTeachingStaff", which
                ' the upload depends on.
                If tbl.Rows(i)("TeachingStaff") = True Then
                    .Rows(i).Cells(cxStaffRole).Value = "Teacher"

                Else
                    .Rows(i).Cells(cxStaffRole).Value = "NonTeachingStaff"

                End If
                .Rows(i).Cells(cxStaffAddress).Value = uNullStr(tbl.Rows(i)("Address"))
                ' The termination status is lowercase text: any DateOfLeaving at all gives "true",
                ' and only a null date gives "false".
                If IsDBNull(tbl.Rows(i)("DateOfLeaving")) = True Then
                    .Rows(i).Cells(cxStaffTerminationStatus).Value = "false"

                Else
                    .Rows(i).Cells(cxStaffTerminationStatus).Value = "true"

                End If
                i += 1
            End While
        End With
    End Sub

    Private Sub viewSiblings()
        Dim strQry As String

        ' Lists a pair only when both the student and the relative have IsInsertedTELVILIOOnline set.
        ' The LEFT JOIN keeps students who have no division.
        strQry = "Select StudentRelatives.StudentAdmissionNo, Students.AdmissionNoActual, Students.Gender, " &
                        " Students.Name, Divisions.Description, StudentRelatives.RelativeAdmissionNo, " &
                        " Students_1.AdmissionNoActual As SibAdmissionNO, Students_1.Name As SibName, Students_1.Gender As SibGender " &
                        " FROM Courses " &
                        " INNER JOIN (((Students INNER JOIN StudentRelatives On Students.AdmissionNo = StudentRelatives.StudentAdmissionNo) " &
                        " INNER JOIN Students As Students_1 On StudentRelatives.RelativeAdmissionNo = Students_1.AdmissionNo) " &
                        " LEFT JOIN Divisions On Students.DivisionID = Divisions.DivisionID) On Courses.CourseID = Students.CourseID where StudentRelatives.relationID = " & gCnstsiblingId & " And Students.IsInsertedTELVILIOOnline Is Not Null And " & " Students_1.IsInsertedTELVILIOOnline Is Not Null"

        ' The section filter goes on Courses.SectionID because Students is reached through Courses
        ' in this join.
        If cboSection.SelectedValue <> gCnstAll Then
            If cboSection.SelectedValue = gCnstCustom Then
                strQry &= " And Courses.SectionID In (" & cboSection.Tag & ")"

            Else
                strQry &= " And Courses.SectionID = " & cboSection.SelectedValue
            End If
        End If
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then
                strQry &= " And Students.CourseID In (" & cboCourse.Tag & ")"

            Else
                strQry &= " And Students.CourseID = " & cboCourse.SelectedValue
            End If
        End If
        If cboDivision.SelectedValue <> gCnstAll Then
            If cboDivision.SelectedValue = gCnstCustom Then
                strQry &= " And Students.DivisionId In (" & cboDivision.Tag & ")"

            ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstBlank) Then
                strQry &= " And (Students.DivisionId Is Null Or Students.DivisionId = 0)"

            ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstNonBlank) Then
                strQry &= " And (Students.DivisionId Is Not Null And Students.DivisionId <> 0)"

            Else
                strQry &= " And Students.DivisionId = " & cboDivision.SelectedValue
            End If
        End If
        ' Ending the sort with StudentAdmissionNo keeps all relatives of one student in
        ' consecutive rows. The grouping loop below relies on this to detect when a new student
        ' starts.
        strQry &= " ORDER BY Courses.CourseOrder, Divisions.SlOrder, Students.ClassNo, StudentRelatives.StudentAdmissionNo"
        Dim tbl = getDataTable(strQry, Nothing, Nothing)
        With dgvToeSSOnlineData
            .Rows.Clear()
            Dim i As Long
            Dim cnt As Long

            ' strStdAdmNo starts as Nothing, so the first record never matches it and always opens
            ' a new group.
            Dim strStdAdmNo As String

            While i < tbl.Rows.Count
                If i >= .Rows.Count Then .Rows.Add()
                ' The first row of each student gets the next serial number and the student
                ' details. Later rows for the same student show "*" and keep only the admission
                ' number. For example, records A/rel1, A/rel2, B/rel1 get serials 1, none and 2.
                If strStdAdmNo <> tbl.Rows(i)("StudentAdmissionNo").ToString Then
                    cnt += 1

                    strStdAdmNo = tbl.Rows(i)("StudentAdmissionNo")

                    .Rows(i).Cells(cxSibSlNo).Value = cnt
                    .Rows(i).Cells(cxSibStudentAdmissionNo).Value = strStdAdmNo
                    .Rows(i).Cells(cxSibAdmissionNo).Value = strStdAdmNo
                    .Rows(i).Cells(cxSibAdmissionNoActual).Value = tbl.Rows(i)("AdmissionNoActual")
                    .Rows(i).Cells(cxSibName).Value = tbl.Rows(i)("Name")
                    .Rows(i).Cells(cxSibGender).Value = IIf(tbl.Rows(i)("Gender") = "M", "Male", "Female")
                    .Rows(i).Cells(cxSibDescription).Value = uNullStr(tbl.Rows(i)("Description"))
                Else
                    .Rows(i).Cells(cxSibStudentAdmissionNo).Value = "*"
                    .Rows(i).Cells(cxSibAdmissionNo).Value = tbl.Rows(i)("StudentAdmissionNo")

                End If
                ' Rows without a serial number get a read-only check cell in column 2, so only one
                ' checkbox can be ticked per student. The cell is not replaced: Mono's cell
                ' collection inserts on assignment and would shift the later columns.
                .Rows(i).Cells(cxSibSelect).ReadOnly = .Rows(i).Cells(cxSibSlNo).Value Is Nothing

                ' Relative details are filled on every row, whether or not it opened a new group.
                .Rows(i).Cells(cxSibRelativeAdmissionNo).Value = tbl.Rows(i)("RelativeAdmissionNo")
                .Rows(i).Cells(cxSibSibAdmissionNO).Value = tbl.Rows(i)("SibAdmissionNO")
                .Rows(i).Cells(cxSibSibName).Value = tbl.Rows(i)("SibName")
                .Rows(i).Cells(cxSibSibGender).Value = IIf(tbl.Rows(i)("SibGender") = "M", "Male", "Female")

                i += 1
            End While
        End With
    End Sub

    ''' <summary>
    ''' Removes every single quote, then drops the last character. For example, "'1','2'," becomes
    ''' "1,2," and then "1,2". With empty input the length becomes -1, which Strings.Left rejects
    ''' with an exception.
    ''' </summary>
    Private Function removeQuo(strTag As String) As String
        Dim strResult As String = Replace(strTag, "'", "")
        Return Strings.Left(strResult, Len(strResult) - 1)
    End Function

    ''' <summary>
    ''' Each setting is checked in order. The first empty one shows its message and returns False,
    ''' so only one message appears per call.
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

    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click

        Try
            If isUploadable() = True Then
                ' Both branches record this form's name in frmUserLogin.strFormName. When the
                ' stored parameter equals the given value, upload runs at once; otherwise the
                ' login dialog is shown modally instead.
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

            ' The cursor is reset here because an exception can leave the wait cursor set.
            errorTrap(ex.Message, "Item")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' upload is Public and checks isUploadable again itself, so a call from elsewhere still gets
    ''' the grid checks.
    ''' </summary>
    Public Function upload()
        Try
            ' strFileName and strOnlineResponse are cleared first so that a response from an
            ' earlier run is never shown as this run's result.
            strFileName = ""
            strOnlineResponse = ""

            ' My.Computer.FileSystem.CreateDirectory creates any missing parent folders and does
            ' nothing if the folder already exists. uploadFolder then holds the same path with its
            ' trailing backslash.
            My.Computer.FileSystem.CreateDirectory("C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\")

            uploadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\"

            Me.Cursor = Cursors.WaitCursor
            If isNetwork() Then
                If isUploadable() Then
                    Dim uploadType As String

                    ' The data set comes from the radio buttons, and new versus update chooses the
                    ' _INSERT or _UPDATE suffix. Siblings always use "SIBLINGS".
                    If rbtMasters.Checked Then
                        Me.Cursor = Cursors.WaitCursor

                        If rbtNewUpload.Checked Then

                            uploadType = "MASTER_INSERT"
                        Else
                            uploadType = "MASTER_UPDATE"
                        End If
                        ' The JSON must be generated before uploadtoeSSOnline is called, since
                        ' that call sends the freshly generated data.
                        generate_Json_Masters()

                        If uploadtoeSSOnline(uploadType) = True Then

                            ' Records are marked as uploaded only after the online call reports
                            ' success. The grid is reloaded last so it reflects the new flags. For
                            ' staff, this removes uploaded rows from the new-upload view, which
                            ' lists only a null IsInsertedTELVILIOOnline.
                            updateMasters()

                            UpdateParams("z†‰‰|z‹")

                            Me.Cursor = Cursors.Default

                            uMsgI("Uploaded Successfully")
                            startTimer()
                            viewMasters()
                        Else
                            Me.Cursor = Cursors.Default

                            showFailedMessage(strOnlineResponse)
                        End If

                    ElseIf rbtStudents.Checked Then
                        Me.Cursor = Cursors.WaitCursor
                        If rbtNewUpload.Checked Then

                            uploadType = "STUDENT_INSERT"
                        Else
                            uploadType = "STUDENT_UPDATE"
                        End If
                        generate_Json_Students()
                        If uploadtoeSSOnline(uploadType) = True Then

                            updateStudents()

                            UpdateParams("z†‰‰|z‹")

                            Me.Cursor = Cursors.Default

                            uMsgI("Uploaded Successfully")
                            startTimer()
                            viewStudents()
                        Else
                            Me.Cursor = Cursors.Default

                            showFailedMessage(strOnlineResponse)
                        End If
                    ElseIf rbtStaffs.Checked Then
                        Me.Cursor = Cursors.WaitCursor
                        If rbtNewUpload.Checked Then

                            uploadType = "STAFF_INSERT"
                        Else
                            uploadType = "STAFF_UPDATE"
                        End If
                        generate_Json_Staffs()

                        If uploadtoeSSOnline(uploadType) = True Then

                            updateStaffs()

                            UpdateParams("z†‰‰|z‹")

                            Me.Cursor = Cursors.Default

                            uMsgI("Uploaded Successfully")

                            headerchkBox.Checked = False
                            startTimer()
                            viewStaffs()
                        Else
                            Me.Cursor = Cursors.Default

                            ' A staff failure whose response contains "Email already exists."
                            ' still calls UpdateParams and shows a dedicated message. Any other
                            ' failure goes to showFailedMessage.
                            If strOnlineResponse.Contains("Email already exists.") Then
                                UpdateParams("z†‰‰|z‹")

                                uMsgE("Upload failed. " & vbCrLf & " Email Already Exists.")
                            Else
                                showFailedMessage(strOnlineResponse)
                            End If
                        End If
                    ElseIf rbtSiblings.Checked Then
                        Me.Cursor = Cursors.WaitCursor

                        uploadType = "SIBLINGS"

                        generate_Json_Siblings()

                        ' A sibling upload has no record-marking step: success only updates the
                        ' parameter, shows the message, restarts the timer and reloads the grid.
                        If uploadtoeSSOnline(uploadType) = True Then
                            Me.Cursor = Cursors.Default

                            UpdateParams("z†‰‰|z‹")

                            uMsgI("Uploaded Successfully")

                            headerchkBox.Checked = False
                            startTimer()
                            viewSiblings()
                        Else
                            Me.Cursor = Cursors.Default

                            showFailedMessage(strOnlineResponse)
                        End If
                    End If
                End If

                ' When isNetwork returns False, nothing runs except this cursor reset.
                Me.Cursor = Cursors.Default

            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Makes the same ordered checks as isValidView, but is declared without a return type, so it
    ''' returns Object holding a Boolean.
    ''' </summary>
    Private Function isValidUpload()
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
            uMsgE("Set telviLio Bucket Name ")
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' The grid counts as uploadable only when it has rows, its first cell is not empty and
    ''' isSelected finds a tick. If the first cell is empty, "No Data" is shown and the function
    ''' ends without a Return, which gives the Boolean default False.
    ''' </summary>
    Private Function isUploadable() As Boolean
        With dgvToeSSOnlineData
            If .Rows.Count > 0 Then
                If .Rows(0).Cells(0).Value.ToString = "" Then
                    uMsgI("No Data")

                Else
                    If isSelected() = False Then
                        uMsgE("Select any one of the data")
                        Return False
                    Else


                        Return True
                    End If

                End If

            Else
                uMsgI("No Data")
                Return False
            End If
        End With
    End Function
    ''' <summary>
    ''' The Masters view always passes. For other views, rows are scanned until one with an empty
    ''' first cell. Rows with no value in cell 1 are skipped, and the first row whose cell 2 is True
    ''' returns True. If the scan finishes without a match, the function falls through to the
    ''' default False.
    ''' </summary>
    Private Function isSelected() As Boolean
        With dgvToeSSOnlineData

            If rbtMasters.Checked = False Then
                Dim i As Long
                Do While i < .Rows.Count
                    If .Rows(i).Cells(0).Value.ToString = "" Then
                        Exit Do

                    End If

                    If .Rows(i).Cells(1).Value Is Nothing = True Then
                        i = i + 1

                    Else
                        If .Rows(i).Cells(2).Value = True Then

                            Return True
                        End If
                        i = i + 1

                    End If
                Loop
            Else
                Return True
            End If
        End With
    End Function
End Class
