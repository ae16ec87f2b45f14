' Lists school data in the upload grid and sends it to the telviLio online service: either the fee
' and bus installment masters, or the student list behind a fee or bus schedule upload. view
' dispatches on the option buttons to viewMasters or viewStudents, which both refill
' dgvUploadData. upload reads that grid indirectly through the generate_Json_* helpers, calls the
' online API, and on success records the upload locally. It shares form-level state with the other
' members: strFeesId and strBusId are built by viewMasters, strOnlineResponse holds the last
' service reply, and uploadFolder is set before any JSON is generated.
Imports System.Data.OleDb
Imports System.IO
Imports Newtonsoft.Json

Partial Public Class frmFeesUploadData
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Checks the four settings in a fixed order and reports only the first one that is empty, so
    ''' the user fixes them one at a time.
    ''' </summary>
    Private Function isViewable() As Boolean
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
            uMsgE("Set telviLio Bucket Name")
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' If none of the three option buttons is checked, the grid is left unchanged.
    ''' </summary>
    Private Sub view()
        If rbtMasters.Checked = True Then
            viewMasters()
        ElseIf rbtFeesSchedule.Checked = True Or rbtBusSchedule.Checked = True Then
            viewStudents()
        End If
    End Sub


    ''' <summary>
    ''' Fills the grid with a bold "Fees" header row followed by one row per fee installment, then a
    ''' bold "Bus" header row followed by one row per bus month. Header rows carry "*" as their
    ''' master id so they can be told apart from data rows. A group with no matching records gets no
    ''' header at all.
    ''' </summary>
    Private Sub viewMasters()
        Dim strQry As String
        Dim dtTemp As New DataTable
        Dim dtTemp2 As New DataTable
        Dim i As Integer
        Dim j As Integer

        ' 1=1 lets the insert or update filter below be appended with AND in either case.
        strQry = "SELECT InstallmentId,InstallmentName,InstallmentOrder,ColStartDate,DueDate FROM unInstallmentMaster where 1=1"

        ' New Upload lists only records not yet sent online (flag Null). The other option lists
        ' records already sent, so they can be sent again as updates.
        If rbtNewUpload.Checked = True Then
            strQry = strQry & " AND IsInsertedTELVILIOOnline Is Null"
        Else
            strQry = strQry & " AND IsInsertedTELVILIOOnline Is Not Null"
        End If

        dtTemp = getDataTable(strQry, conSchool, Nothing)
        With dgvUploadData

            .Rows.Clear()

            ' i and j start at 0 as unassigned Integer locals. i is the grid row and runs on
            ' across both groups, while j restarts for each group's serial numbers.
            If dtTemp.Rows.Count > 0 Then
                ' strFeesId is rebuilt as a comma-joined list of the listed installment ids. For
                ' ids 3 and 7 it ends as "3,7". It is reset only when fee rows exist, so with none
                ' it keeps its earlier value.
                strFeesId = ""
                ' Rows are added only when needed, because the grid was just cleared and may hold
                ' fewer rows than i.
                If i >= .Rows.Count Then .Rows.Add()
                .Rows(i).Cells(cxMasterId).Value = "*"
                .Rows(i).Cells(cxInstallmentName).Value = "Fees"

                .Rows(i).Cells(cxInstallmentName).Style.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
                i = i + 1
                j = 0
                Do While j < dtTemp.Rows.Count
                    If i >= .Rows.Count Then .Rows.Add()
                    .Rows(i).Cells(cxMasterSlNo).Value = j + 1
                    .Rows(i).Cells(cxInstallmentName).Value = dtTemp.Rows(j).Item("InstallmentName").ToString
                    .Rows(i).Cells(cxInstallmentOrder).Value = uNullStr(dtTemp.Rows(j).Item("InstallmentOrder")).ToString
                    .Rows(i).Cells(cxMasterId).Value = dtTemp.Rows(j).Item("InstallmentId")
                    .Rows(i).Cells(cxStartDate).Value = dtTemp.Rows(j).Item("ColStartDate")
                    .Rows(i).Cells(cxDueDate).Value = dtTemp.Rows(j).Item("DueDate")
                    .Rows(i).Cells(cxMasterKey).Value = "FeesInstallments"
                    If strFeesId <> "" Then strFeesId &= ","
                    strFeesId &= .Rows(i).Cells(cxMasterId).Value
                    i = i + 1
                    j = j + 1
                Loop
            End If


            strQry = "SELECT MonthId,BusMonthName,BusMonthOrder,ColStartDate,DueDate FROM unBusMonths  Where 1=1"

            If rbtNewUpload.Checked = True Then
                strQry = strQry & " AND IsInsertedTELVILIOOnline Is Null"
            Else
                strQry = strQry & " AND IsInsertedTELVILIOOnline Is Not Null"
            End If
            ' The bus query runs even when no fee rows were found. In that case the Bus header
            ' lands in row 0.
            dtTemp2 = getDataTable(strQry, conSchool, Nothing)
            If dtTemp2.Rows.Count > 0 Then
                ' strBusId is built the same way as strFeesId from the bus month ids, which are
                ' stored as text here.
                strBusId = ""
                If i >= .Rows.Count Then .Rows.Add()
                .Rows(i).Cells(cxMasterId).Value = "*"
                .Rows(i).Cells(cxInstallmentName).Value = "Bus"
                .Rows(i).Cells(cxInstallmentName).Style.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
                i = i + 1
                j = 0
                Do While j < dtTemp2.Rows.Count
                    If i >= .Rows.Count Then .Rows.Add()
                    .Rows(i).Cells(cxMasterSlNo).Value = j + 1
                    .Rows(i).Cells(cxInstallmentName).Value = dtTemp2.Rows(j).Item("BusMonthName").ToString
                    .Rows(i).Cells(cxInstallmentOrder).Value = uNullStr(dtTemp2.Rows(j).Item("BusMonthOrder")).ToString
                    .Rows(i).Cells(cxMasterId).Value = dtTemp2.Rows(j).Item("MonthId").ToString
                    .Rows(i).Cells(cxStartDate).Value = dtTemp2.Rows(j).Item("ColStartDate")
                    .Rows(i).Cells(cxDueDate).Value = dtTemp2.Rows(j).Item("DueDate")
                    .Rows(i).Cells(cxMasterKey).Value = "BusInstallments"
                    If strBusId <> "" Then strBusId &= ","
                    strBusId &= .Rows(i).Cells(cxMasterId).Value
                    i = i + 1
                    j = j + 1
                Loop
            End If
        End With
    End Sub

    ''' <summary>
    ''' Lists the students to include in a fee or bus schedule upload. Only students already flagged
    ''' as sent online qualify, narrowed by the section, course and division selectors.
    ''' </summary>
    Private Sub viewStudents()
        Dim strQry As String
        Dim dtTemp As New DataTable
        Dim i As Integer


        strQry = "SELECT Students.AdmissionNo, Students.Name, Students.AdmissionNoActual, " & _
                        " Divisions.Description, Divisions.DivisionId,Students.ClassNo,Students.CourseID " & _
                        " FROM (Students " & _
                        " INNER JOIN Courses ON Students.CourseId = Courses.CourseId)" & _
                        " LEFT JOIN Divisions ON Students.DivisionId = Divisions.DivisionId " & _
                        " WHERE Students.isInsertedTELVILIOOnline Is NOT NULL"

        ' When a selector is set to Multiple, its Tag supplies the comma list used inside IN
        ' (...). Any other value that is not All is used as a single id.
        If cboSection.SelectedValue <> SelectionType.All Then
            If cboSection.SelectedValue = SelectionType.Multiple Then
                strQry &= " AND Courses.SectionID IN (" & cboSection.Tag & ")"
            Else
                strQry &= " AND Courses.SectionID = " & cboSection.SelectedValue
            End If
        End If

        If cboCourse.SelectedValue <> SelectionType.All Then
            If cboCourse.SelectedValue = SelectionType.Multiple Then
                strQry &= " AND Students.CourseID IN (" & cboCourse.Tag & ")"
            Else
                strQry &= " AND Students.CourseID = " & cboCourse.SelectedValue
            End If
        End If

        If cboDivision.SelectedValue <> SelectionType.All Then
            If cboDivision.SelectedValue = SelectionType.Multiple Then
                strQry &= " AND Students.DivisionId IN (" & cboDivision.Tag & ")"
            ElseIf CStr(cboDivision.SelectedValue) = CStr(SelectionType.NULL) Then
                strQry &= " AND (Students.DivisionId is Null OR Students.DivisionId = 0)"
            ElseIf CStr(cboDivision.SelectedValue) = CStr(SelectionType.NNULL) Then
                strQry &= " AND (Students.DivisionId is not Null AND Students.DivisionId <> 0)"
            Else
                strQry &= " AND Students.DivisionId = " & cboDivision.SelectedValue
            End If
        End If

        ' The order is course, then division, then class number, then name. The LEFT JOIN keeps
        ' students without a division, whose SlOrder is Null.
        strQry &= " ORDER BY Courses.CourseOrder, Divisions.SlOrder, Students.ClassNo, Students.Name"

        dtTemp = getDataTable(strQry, Nothing, Nothing)
        With dgvUploadData
            .Rows.Clear()
            If dtTemp.Rows.Count > 0 Then
                For i = 0 To dtTemp.Rows.Count - 1
                    If i >= .Rows.Count Then .Rows.Add()
                    ' The serial number is i + 1, so the first student shows as 1.
                    .Rows(i).Cells(cxstdSlNo).Value = i + 1
                    .Rows(i).Cells(cxStdAdmissionNo).Value = dtTemp.Rows(i).Item("AdmissionNo")
                    .Rows(i).Cells(cxStdActualAdmissionNo).Value = uNullStr(dtTemp.Rows(i).Item("AdmissionNoActual"))
                    .Rows(i).Cells(cxstdClassNo).Value = uNullStr(dtTemp.Rows(i).Item("ClassNo"), "")
                    .Rows(i).Cells(cxStdName).Value = uNullStr(dtTemp.Rows(i).Item("Name"))
                    .Rows(i).Cells(cxStdDivision).Value = uNullStr(dtTemp.Rows(i).Item("Description"))
                    .Rows(i).Cells(cxstdCourseId).Value = uNullStr(dtTemp.Rows(i).Item("CourseID"))
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Strips every single quote and then drops the last character. For example, "'1','2'," becomes
    ''' "1,2," and then "1,2".
    ''' </summary>
    Private Function removeQuo(ByVal strTag As String) As String
        Dim strQry As String
        Dim strQry1 As String
        strQry = Replace(strTag, "'", "")
        strQry1 = Strings.Left(strQry, Len(strQry) - 1)
        Return strQry1
    End Function

    ''' <summary>
    ''' If the stored parameter equals the same literal that upload writes through UpdateParams,
    ''' upload runs at once. Otherwise the login form is shown modally, tagged with this form's
    ''' name.
    ''' </summary>
    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Try
            If isUploadable() = True Then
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
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Public, so it can also be started from outside this form. It checks the grid again before
    ''' sending anything.
    ''' </summary>
    Public Sub upload()
        Dim strAPI As String
        Dim strUploadFunc As String
        Dim blnResult As Boolean
        Dim blnValid As Boolean
        Try
            strFileName = ""
            strOnlineResponse = ""
            ' The per-installation upload folder is created before uploadFolder is set. The
            ' generate_Json_* calls below run after both steps.
            My.Computer.FileSystem.CreateDirectory("C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\")
            uploadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\"
            If isUploadable() = True Then
                If CheckForInternetConnection() Then
                    ' Masters, fee schedules and bus schedules are sent only when both the
                    ' split-payment and BBPS checks pass. If either fails, nothing is reported
                    ' here.
                    If isValidSplitPatmentUploadable() AndAlso isValidBBPSUploadable() Then
                        If rbtMasters.Checked = True Then
                            Me.Cursor = Cursors.WaitCursor
                            ' New upload inserts and the other option updates. This matches the
                            ' IsInsertedTELVILIOOnline Null / Not Null filter that viewMasters used to
                            ' fill the grid.
                            If rbtNewUpload.Checked = True Then
                                strAPI = "FEES_MASTER_INSERT"
                            Else
                                strAPI = "FEES_MASTER_UPDATE"
                            End If
                            generate_Json_Masters()

                            blnResult = uploadtoeSSOnline(strAPI)
                            If blnResult Then
                                ' Local records are marked as sent only after the service accepts
                                ' the upload. The grid is then refreshed, so with New Upload the
                                ' sent rows drop out of the list.
                                updateMasters()
                                Me.Cursor = Cursors.Default
                                UpdateParams("z†‰‰|z‹")
                                uMsgI("Uploaded Successfully")
                                startTimer()

                                viewMasters()
                            Else
                                Me.Cursor = Cursors.Default
                                showFailedMessage(strOnlineResponse)

                            End If
                        ElseIf rbtFeesSchedule.Checked = True Then
                            ' Schedules are sent in two calls: a validation call first and the
                            ' real upload only if validation passes.
                            Me.Cursor = Cursors.WaitCursor
                            strAPI = "FEES_SCHEDULE"
                            strUploadFunc = "VALID_FEES_SCHEDULE"
                            generate_Json_feeschedule()
                            If validUploadtoeSSOnline(strUploadFunc) Then
                                UpdateParams("z†‰‰|z‹")
                                startTimer()
                                blnResult = uploadtoeSSOnline(strAPI)
                                ' blnValid records that validation passed. A later failure message
                                ' then comes from the upload call only, and a rejected validation
                                ' is not reported twice.
                                blnValid = True
                            ElseIf strOnlineResponse.Contains("fail") Then
                                uMsgE("Cannot upload, Online Payment exist")
                            Else
                                showFailedMessage(strOnlineResponse)
                            End If
                            Me.Cursor = Cursors.Default
                            If blnResult Then
                                ' A successful fee schedule sets the fee upload flag, while the
                                ' bus branch below sets its own bus flag.
                                UpdateParamsFeesUpload("TRUE")
                                uMsgI("Uploaded Successfully")
                            ElseIf blnValid Then
                                showFailedMessage(strOnlineResponse)
                            End If

                        ElseIf rbtBusSchedule.Checked = True Then
                            Me.Cursor = Cursors.WaitCursor
                            strAPI = "BUS_SCHEDULE"
                            strUploadFunc = "VALID_BUS_SCHEDULE"
                            generate_Json_busschedule()
                            If validUploadtoeSSOnline(strUploadFunc) Then
                                UpdateParams("z†‰‰|z‹")
                                startTimer()
                                blnResult = uploadtoeSSOnline(strAPI)
                                blnValid = True
                            ElseIf strOnlineResponse.Contains("fail") Then
                                uMsgE("Cannot upload, Online Payment exist")

                            Else
                                showFailedMessage(strOnlineResponse)
                            End If
                            Me.Cursor = Cursors.Default
                            If blnResult Then
                                UpdateParamsBusFeesUpload("TRUE")
                                uMsgI("Uploaded Successfully")
                            ElseIf blnValid Then
                                showFailedMessage(strOnlineResponse)
                            End If
                        End If
                    End If
                Else
                    uMsgE("Internet Connection not properly set")
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The first two message branches return nothing and so fall through to the function's default
    ''' of False. True is returned only when the first cell of row 0 has text and isSelected agrees.
    ''' </summary>
    Private Function isUploadable() As Boolean
        With dgvUploadData
            If dgvUploadData.Rows.Count > 0 Then
                If dgvUploadData.Rows(0).Cells(0).Value.ToString() = "" Then
                    uMsgE("No data to upload")
                ElseIf isSelected() = False Then
                    uMsgE("Select any one of the data")
                Else
                    Return True
                End If
            Else
                uMsgE("No data to upload")
                Return False
            End If
        End With
    End Function

    ''' <summary>
    ''' Returns the distinct section ids of students matching the selectors, joined with commas, or
    ''' "" when none match. The where clause built below always feeds the final query, so dtSection
    ''' ends with that result.
    ''' </summary>
    Private Function SectionIds() As String
        Dim strQry As String
        Dim i As Integer
        Dim strWhere As String = " WHERE 1 = 1"


        If cboSection.SelectedValue = SelectionType.All And cboCourse.SelectedValue = SelectionType.All And cboDivision.SelectedValue = SelectionType.All Then

            strQry = "SELECT DISTINCT Sections.SectionID" & vbCrLf &
                "                FROM (Sections INNER JOIN Courses ON (Sections.SectionID = Courses.SectionID) AND (Sections.SectionID = Courses.SectionID)) INNER JOIN Students ON Courses.CourseID = Students.CourseID "
            dtSection = getDataTable(strQry, conSchool, Nothing)
        Else
            ' Only one filter is applied: section first, else course Multiple, else division
            ' Multiple, else a single course, else a single division. For example, section All,
            ' course 5 and division Multiple adds only the division IN list.
            If cboSection.SelectedValue <> SelectionType.All Then

                If cboSection.SelectedValue = SelectionType.Multiple Then
                    strWhere &= " And Sections.SectionId IN (" & cboSection.Tag & ")"

                Else

                    strWhere &= " And Sections.SectionId = " & cboSection.SelectedValue

                End If

            ElseIf cboCourse.SelectedValue <> SelectionType.All Or cboDivision.SelectedValue <> SelectionType.All Then

                If cboCourse.SelectedValue = SelectionType.Multiple Then
                    strWhere &= " And Courses.CourseID IN (" & cboCourse.Tag & ")"

                ElseIf cboDivision.SelectedValue = SelectionType.Multiple Then
                    strWhere &= " And Students.DivisionID IN (" & cboDivision.Tag & ")"

                Else
                    If cboCourse.SelectedValue <> SelectionType.All And cboCourse.SelectedValue <> SelectionType.Multiple Then
                        strWhere &= " And Students.CourseID=" & cboCourse.SelectedValue
                    ElseIf cboDivision.SelectedValue <> SelectionType.All And cboDivision.SelectedValue <> SelectionType.Multiple Then
                        strWhere &= " And Students.DivisionID =" & cboDivision.SelectedValue
                    End If

                End If

            End If
        End If


            strQry = "SELECT DISTINCT Sections.SectionID" & vbCrLf &
                      "                      FROM (Sections INNER JOIN Courses ON (Sections.SectionID = Courses.SectionID) AND (Sections.SectionId = Courses.SectionId)) INNER JOIN Students ON Courses.CourseID = Students.CourseID" & strWhere
            dtSection = getDataTable(strQry, conSchool, Nothing)
            Dim strTemp As String
            strTemp = ""
            ' Joins the ids without a trailing comma. For sections 1 and 4 the result is "1,4".
            If dtSection.Rows.Count > 0 Then
                For i = 0 To dtSection.Rows.Count - 1
                    If strTemp = "" Then
                        strTemp = dtSection.Rows(i).Item(0).ToString
                    Else
                        strTemp = strTemp & "," & dtSection.Rows(i).Item(0).ToString
                    End If
                Next
            End If
            Return strTemp

    End Function

End Class
