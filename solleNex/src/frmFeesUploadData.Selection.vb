' Drives the selection side of the fee upload form: the mode radio buttons and the section, course
' and division combo boxes decide what the grid shows, and most changes rebuild it through
' initGrid. Each combo turns its choice into an id list in its Tag: one value, every listed id, or
' a custom set. A custom choice opens pnlCustom with a checklist. collectCheckedIds gathers the
' ticked ids and Index, customAdd stores them as a row in dsCustom, and listCheck reads that row
' back to restore the ticks. validUploadtoeSSOnline checks an upload through
' telviLioOnline.UploadData, and updateMasters flags the rows named in strFeesId and strBusId.
Imports System.Data.OleDb
Imports System.Math
Imports Newtonsoft.Json
Partial Public Class frmFeesUploadData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills an UploadData request from the school parameter, the installation box, the current
    ''' academic year and strBaseAddress, then runs the check. The result is True for any nonzero
    ''' status. The server's reply text is kept in strOnlineResponse so the caller can show it after
    ''' this returns.
    ''' </summary>
    Private Function validUploadtoeSSOnline(fileActionKey As String) As Boolean
        Dim oUploadData As New telviLioOnline.UploadData
        Dim intStatus As Integer
        Dim bolSuccess As Boolean
        oUploadData.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        ' CInt throws if the installation box does not hold a number, so the failure reaches the
        ' caller's handler.
        oUploadData.installationId = CInt(txtInstllationId.Text)
        oUploadData.academicYear = gAcademicYearDesc
        oUploadData.baseAddress = strBaseAddress
        oUploadData.fileActionKey = fileActionKey
        oUploadData.password = isAuthenticatedUser
        intStatus = oUploadData.ValidFeesUploadToTelvilioOnline
        strOnlineResponse = oUploadData.onlineResponse
        oUploadData = Nothing
        ' Only a status of exactly 0 counts as failure; 1, -1 or any other value returns True.
        bolSuccess = IIf(intStatus = 0, False, True)
        Return bolSuccess
    End Function
    ''' <summary>
    ''' Sets IsInsertedTELVILIOOnline to 'Y' for the installment and bus month rows whose ids are
    ''' listed. Each list is put straight into an IN clause, so it must already be a comma-separated
    ''' list of ids. For example, strFeesId "3, 5" gives "WHERE InstallmentId IN (3, 5)". An empty
    ''' list skips its update.
    ''' </summary>
    Private Sub updateMasters()
        Dim insCmd2 As New System.Data.OleDb.OleDbCommand
        Dim strQuery As String
        If strFeesId <> "" Then
            strQuery = "UPDATE unInstallmentMaster SET IsInsertedTELVILIOOnline = 'Y' WHERE  InstallmentId IN (" & strFeesId & ")"
            insCmd2 = New System.Data.OleDb.OleDbCommand(strQuery, conSchool)
            insCmd2.ExecuteNonQuery()
            insCmd2.Dispose()
        End If
        If strBusId <> "" Then
            strQuery = "UPDATE unBusMonths  SET IsInsertedTELVILIOOnline = 'Y' WHERE  MonthId IN (" & strBusId & ")"
            insCmd2 = New System.Data.OleDb.OleDbCommand(strQuery, conSchool)
            insCmd2.ExecuteNonQuery()
            insCmd2.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Escapes text for a JSON string value. Backslashes are doubled before quotes are escaped,
    ''' because in the other order the backslash added before each quote would then be doubled too.
    ''' Example: a"b\c becomes a\"b\\c.
    ''' </summary>
    Private Function replaceJson(strInput As String) As String
        Dim strReturn As String
        strReturn = Replace(strInput, "\", "\\")
        strReturn = Replace(strReturn, """", "\""")
        Return strReturn
    End Function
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
        Me.Dispose()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Masters mode enables the new-upload and re-upload choices, resets the grid and reloads the
    ''' combos through setCombo.
    ''' </summary>
    Private Sub rbtMasters_Click(sender As Object, e As EventArgs) Handles rbtMasters.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            uEnableControls(rbtMasters.Checked, New Control() {rbtNewUpload, rbtReupload})
            uVisibleControls(Not rbtMasters.Checked, New Control() {})
            initGrid()
            setCombo()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Fee schedule mode disables the new-upload and re-upload choices. chkFine is forced hidden
    ''' after uVisibleControls has set it. The section, course and division filters are enabled only
    ''' while a fee or bus schedule is chosen.
    ''' </summary>
    Private Sub rbtFeesSchedule_Click(sender As Object, e As EventArgs) Handles rbtFeesSchedule.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            uEnableControls(Not rbtFeesSchedule.Checked, New Control() {rbtNewUpload, rbtReupload})
            uVisibleControls(rbtFeesSchedule.Checked, New Control() {chkFine})
            initGrid()
            chkFine.Visible = False
            If rbtBusSchedule.Checked = True Or rbtFeesSchedule.Checked = True Then
                uEnableControls(True, New Control() {cboSection, cboCourse, cboDivision, chkFine})
            Else
                uEnableControls(False, New Control() {cboSection, cboCourse, cboDivision, chkFine})
            End If
            If rbtMasters.Checked = True Then
                headerchkBox.Visible = False
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as the fee schedule handler, keyed on the bus schedule button.
    ''' </summary>
    Private Sub rbtBusSchedule_Click(sender As Object, e As EventArgs) Handles rbtBusSchedule.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            uEnableControls(Not rbtBusSchedule.Checked, New Control() {rbtNewUpload, rbtReupload})
            uVisibleControls(rbtBusSchedule.Checked, New Control() {chkFine})
            initGrid()
            chkFine.Visible = False
            If rbtBusSchedule.Checked = True Or rbtFeesSchedule.Checked = True Then
                uEnableControls(True, New Control() {cboSection, cboCourse, cboDivision, chkFine})
            Else
                uEnableControls(False, New Control() {cboSection, cboCourse, cboDivision, chkFine})
            End If
            If rbtMasters.Checked = True Then
                headerchkBox.Visible = False
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Switching between new upload and re-upload only clears and rebuilds the grid.
    ''' </summary>
    Private Sub rbtNewUpload_Click(sender As Object, e As EventArgs) Handles rbtNewUpload.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            initGrid()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub rbtReupload_Click(sender As Object, e As EventArgs) Handles rbtReupload.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            initGrid()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the grid only when ctl is visible, so hidden controls changing cause no reload.
    ''' </summary>
    Private Sub controlChange(ctl As Control, ctlName As String, Optional showMore As Boolean = False, Optional isShowCustom As Boolean = False, Optional strBoundColumn As String = "", Optional strlistField As String = "", Optional strTable As String = "")
        Try
            If ctl.Visible = True Then
                Me.Cursor = Cursors.WaitCursor
                initGrid()
                Me.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when cboSection itself has focus, so changes made in code while lists are filled
    ''' do not start this cascade. The Select entry and an empty value are ignored. Custom opens the
    ''' checklist for sections. Any other choice closes the panel, drops all three custom sets, and
    ''' refills course and division in order: section ids, course list, course ids, division list,
    ''' division ids. The grid and dt are cleared either way.
    ''' </summary>
    Private Sub cboSection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSection.SelectedIndexChanged
        Try
            If IsNothing(Me.ActiveControl) = False Then
                If Me.ActiveControl.Name = "cboSection" AndAlso (cboSection.SelectedValue <> gCnstSelect And cboSection.SelectedValue <> Nothing) Then
                    ctrl = cboSection
                    If cboSection.SelectedValue = gCnstCustom Then
                        chkCustomSelectAll.Checked = False
                        listCheck(clscustomarray.Section, cboSection)
                        showSelectCustom(cboSection)
                        cmbString = clscustomarray.Section
                        ' Choosing custom sections also drops stored custom course and division
                        ' sets.
                        contentDelete(clscustomarray.Section)
                        contentDelete(clscustomarray.Course)
                        contentDelete(clscustomarray.Division)
                        cboSection.Focus()
                    Else
                        If IsNothing(arrayId) = False Then
                            Array.Clear(arrayId, 0, arrayId.Length)
                        End If
                        pnlCustom.Visible = False
                        uEnableControls(True, New Control() {dgvUploadData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, btnUpload, rbtFeesSchedule, rbtBusSchedule, btnRefresh})
                        contentDelete(clscustomarray.Section)
                        contentDelete(clscustomarray.Course)
                        contentDelete(clscustomarray.Division)
                        getSectionId()
                        fillCourse()
                        getCourseId()
                        fillDivision()
                        getDivisionId()
                    End If
                    initGrid()
                    dt.Clear()
                End If
                ' The header tick box is reset whenever a control has focus, even if the selection
                ' was ignored.
                headerchkBox.Checked = False
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Same focus guard and custom handling as the section handler. A plain division choice drops
    ''' only the custom division set and rebuilds all three Tags, without refilling any list.
    ''' </summary>
    Private Sub cboDivision_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDivision.SelectedIndexChanged
        Try
            If IsNothing(Me.ActiveControl) = False Then
                If Me.ActiveControl.Name = "cboDivision" AndAlso (cboDivision.SelectedValue <> gCnstSelect And cboDivision.SelectedValue <> Nothing) Then
                    ctrl = cboDivision
                    If cboDivision.SelectedValue = gCnstCustom Then
                        chkCustomSelectAll.Checked = False
                        listCheck(clscustomarray.Division, cboDivision)
                        showSelectCustom(cboDivision)
                        cmbString = clscustomarray.Division
                        cboDivision.Focus()
                    Else
                        If IsNothing(arrayId) = False Then
                            Array.Clear(arrayId, 0, arrayId.Length)
                        End If
                        pnlCustom.Visible = False
                        uEnableControls(True, New Control() {dgvUploadData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, btnUpload, rbtFeesSchedule, rbtBusSchedule, btnRefresh})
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

    ''' <summary>
    ''' Shows the checklist panel just below the combo and disables the grid, combos, mode buttons
    ''' and action buttons until the panel is closed. The combo's position is relative to gbTop, so
    ''' gbTop's offset is added. Example: cbo.Left 10 inside gbTop.Left 5 gives x = 15, and y is the
    ''' combo's bottom edge plus gbTop.Top.
    ''' </summary>
    Private Sub showSelectCustom(cbo As ComboBox)
        pnlCustom.Visible = True
        checkCustomSelection()
        uEnableControls(False, New Control() {dgvUploadData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, btnUpload, rbtFeesSchedule, rbtBusSchedule, btnRefresh})
        pnlCustom.Location = New Point(cbo.Left + gbTop.Left, cbo.Top + cbo.Height + gbTop.Top)
        pnlCustom.BringToFront()
    End Sub
    ''' <summary>
    ''' Select-all is ticked only when the list has items and every one is ticked. An empty list
    ''' hides it and leaves it unticked.
    ''' </summary>
    Private Sub checkCustomSelection()
        Dim blnAllChecked As Boolean = True
        Dim i As Integer
        For i = 0 To lstCustom.Items.Count - 1 Step 1
            If lstCustom.Items(i).Checked = False Then
                blnAllChecked = False
                Exit For
            End If
        Next
        chkCustomSelectAll.Visible = True
        If lstCustom.Items.Count = 0 Then
            blnAllChecked = False
            chkCustomSelectAll.Visible = False
        End If
        chkCustomSelectAll.Checked = blnAllChecked
    End Sub

    ''' <summary>
    ''' Same cascade as the section handler, one level down. A plain course choice drops only the
    ''' custom course set, refills the division list, and rebuilds the Tags.
    ''' </summary>
    Private Sub cboCourse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCourse.SelectedIndexChanged
        Try
            If IsNothing(Me.ActiveControl) = False Then
                If Me.ActiveControl.Name = "cboCourse" Then
                    If cboCourse.SelectedValue <> gCnstSelect And cboCourse.SelectedValue <> Nothing Then
                        ctrl = cboCourse
                        If cboCourse.SelectedValue = gCnstCustom Then
                            chkCustomSelectAll.Checked = False
                            listCheck(clscustomarray.Course, cboCourse)
                            showSelectCustom(cboCourse)
                            cmbString = clscustomarray.Course
                            cboCourse.Focus()
                        Else
                            If IsNothing(arrayId) = False Then
                                Array.Clear(arrayId, 0, arrayId.Length)
                            End If
                            pnlCustom.Visible = False
                            uEnableControls(True, New Control() {dgvUploadData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, btnUpload, rbtFeesSchedule, rbtBusSchedule, btnRefresh})
                            contentDelete(clscustomarray.Course)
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
    ''' Stores the selected courses in cboCourse.Tag as text. All joins the Id of items 1 onward
    ''' with ", ", skipping item 0. Example: ids 4, 6 and 9 give "4, 6, 9". Custom uses
    ''' customCourseId as built by customAdd. Any other choice stores just the selected value. If
    ''' the list has only item 0, the Tag stays empty.
    ''' </summary>
    Private Sub getCourseId()
        Dim drv As DataRowView
        Dim i As Integer
        cboCourse.Tag = ""
        If cboCourse.SelectedValue = gCnstAll Then
            For i = 1 To cboCourse.Items.Count - 1
                If i = 1 Then
                    drv = cboCourse.Items(i)
                    cboCourse.Tag = drv("Id").ToString
                Else
                    drv = cboCourse.Items(i)
                    cboCourse.Tag += ", " & drv("Id").ToString
                End If
            Next
        ElseIf cboCourse.SelectedValue = gCnstCustom Then
            cboCourse.Tag = customCourseId
        Else
            cboCourse.Tag = cboCourse.SelectedValue
        End If
    End Sub
    ''' <summary>
    ''' Builds cboSection.Tag in the same three ways as getCourseId, using customSectionId for a
    ''' custom choice.
    ''' </summary>
    Private Sub getSectionId()
        Dim drv As DataRowView
        Dim i As Integer
        cboSection.Tag = ""
        If cboSection.SelectedValue = gCnstAll Then
            For i = 1 To cboSection.Items.Count - 1
                If i = 1 Then
                    drv = cboSection.Items(i)
                    cboSection.Tag = drv("Id").ToString
                Else
                    drv = cboSection.Items(i)
                    cboSection.Tag += ", " & drv("Id").ToString
                End If
            Next
        ElseIf cboSection.SelectedValue = gCnstCustom Then
            cboSection.Tag = customSectionId
        Else
            cboSection.Tag = cboSection.SelectedValue
        End If
    End Sub
    ''' <summary>
    ''' Builds cboDivision.Tag in the same three ways, using customDivisionId for a custom choice.
    ''' </summary>
    Private Sub getDivisionId()
        Dim drv As DataRowView
        Dim i As Integer
        cboDivision.Tag = ""
        If cboDivision.SelectedValue = gCnstAll Then
            For i = 1 To cboDivision.Items.Count - 1
                If i = 1 Then
                    drv = cboDivision.Items(i)
                    cboDivision.Tag = drv("Id").ToString
                Else
                    drv = cboDivision.Items(i)
                    cboDivision.Tag += ", " & drv("Id").ToString
                End If
            Next
        ElseIf cboDivision.SelectedValue = gCnstCustom Then
            cboDivision.Tag = customDivisionId
        Else
            cboDivision.Tag = cboDivision.SelectedValue
        End If
    End Sub
    ''' <summary>
    ''' Fills the checklist from the combo's items, starting at item 2. Then it ticks the ids saved
    ''' in dsCustom for Name. A new ListViewItem already holds one subitem, so the row's first
    ''' column lands at SubItems(1), which is the value compared with the saved ids.
    ''' </summary>
    Private Sub listCheck(Name As String, cbo As ComboBox)
        If IsNothing(arrayId) = False Then
            ' Array.Clear empties the old ids but keeps the array, so if no saved row matches
            ' below, the loop that ticks items finds nothing to tick.
            Array.Clear(arrayId, 0, arrayId.Length)
        End If
        lstCustom.Items.Clear()
        If cbo.Name = cboSection.Name Then
            Dim i As Integer
            For i = 2 To cbo.Items.Count - 1 Step 1
                Dim itmX As New ListViewItem
                itmX.SubItems.Add(cbo.Items(i)(0))
                itmX.SubItems.Add(cbo.Items(i)(1))
                lstCustom.Items.Add(itmX)
            Next
        ElseIf cbo.Name = cboCourse.Name Then
            Dim i As Integer
            For i = 2 To cbo.Items.Count - 1 Step 1
                Dim itmX As New ListViewItem
                itmX.SubItems.Add(cbo.Items(i)(0))
                itmX.SubItems.Add(cbo.Items(i)(1))
                lstCustom.Items.Add(itmX)
            Next
        ElseIf cbo.Name = cboDivision.Name Then
            Dim i As Integer
            For i = 2 To cbo.Items.Count - 1 Step 1
                Dim itmX As New ListViewItem
                itmX.SubItems.Add(cbo.Items(i)(0))
                itmX.SubItems.Add(cbo.Items(i)(1))
                lstCustom.Items.Add(itmX)
            Next
        End If

        Dim n As Integer
        ' Every matching row overwrites arrayId, so the last row added for Name wins. customAdd
        ' appends rather than replaces, so a later custom pick overrides earlier ones.
        For n = 0 To dsCustom.Tables(0).Rows.Count - 1
            If dsCustom.Tables(0).Rows(n)("Name") = Name Then
                ' The ids were joined with "," and no spaces in customAdd, so splitting on ","
                ' gives entries that compare exactly with the list text.
                arrayId = Split(dsCustom.Tables(0).Rows(n)("Id"), ",")
            End If
        Next

        If IsNothing(arrayId) = False Then
            For n = 0 To arrayId.Length - 1
                For y = 0 To lstCustom.Items.Count - 1
                    If arrayId(n) = lstCustom.Items(y).SubItems(1).Text Then
                        lstCustom.Items(y).Checked = True
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Joins the first Index entries of value into the custom id string for the level named by
    ''' cmbString. It then appends a dsCustom row holding Name, an IN condition and that id string.
    ''' If cmbString matches none of the three levels, the row gets Name and a Nothing condition,
    ''' and no Id.
    ''' </summary>
    Private Sub customAdd(Name As String, value As Integer())
        ' AcceptChanges runs first, so the row added below is the only pending change in dsCustom.
        dsCustom.AcceptChanges()
        Dim strCondition As String
        Dim intCount As Integer
        If cmbString = clscustomarray.Division Then
            ' Index comes from collectCheckedIds. If it is 0 these loops do not run and the previous
            ' custom id string is reused. Example: value {4,7,9} with Index 3 gives "4,7,9" and a
            ' condition of "Name IN(4,7,9) ".
            For i = 0 To Index - 1 Step 1
                If i = 0 Then
                    customDivisionId = value(i)
                Else
                    customDivisionId = customDivisionId & "," & value(i)
                End If
            Next
            strCondition = Name & " IN(" & customDivisionId & ") "
        ElseIf cmbString = clscustomarray.Course Then
            For i = 0 To Index - 1 Step 1
                If i = 0 Then
                    customCourseId = value(i)
                Else
                    customCourseId = customCourseId & "," & value(i)
                End If
            Next
            strCondition = Name & " IN(" & customCourseId & ") "
        ElseIf cmbString = clscustomarray.Section Then
            For i = 0 To Index - 1 Step 1
                If i = 0 Then
                    customSectionId = value(i)
                Else
                    customSectionId = customSectionId & "," & value(i)
                End If
            Next
            strCondition = Name & " IN(" & customSectionId & ") "
        End If
        ' The new row's index equals the count before the add, so intCount addresses it directly.
        intCount = dsCustom.Tables(0).Rows.Count
        dsCustom.Tables(0).Rows.Add()
        dsCustom.Tables(0).Rows(intCount)("Name") = Name
        dsCustom.Tables(0).Rows(intCount)("Condition") = strCondition
        If cmbString = clscustomarray.Course Then
            dsCustom.Tables(0).Rows(intCount)("Id") = customCourseId
        ElseIf cmbString = clscustomarray.Division Then
            dsCustom.Tables(0).Rows(intCount)("Id") = customDivisionId
        ElseIf cmbString = clscustomarray.Section Then
            dsCustom.Tables(0).Rows(intCount)("Id") = customSectionId
        End If
    End Sub

    Private Sub InitializeComponents()
        Me.SuspendLayout()
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Name = "frmUploadDatatoeSSOnline"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Reads the ticked checklist rows into checkedIds and counts them in Index. That array and
    ''' count are what customAdd consumes.
    ''' </summary>
    Private Sub collectCheckedIds()
        ' checkedIds is first sized to the list, so every ticked row has a slot. Index ends as the
        ' count of ticked rows, and customAdd reads it.
        ReDim checkedIds(lstCustom.Items.Count - 1)
        Array.Clear(checkedIds, 0, checkedIds.Length)
        Index = 0
        Dim i As Integer
        For i = 0 To lstCustom.Items.Count - 1
            If lstCustom.Items(i).Checked = True Then
                ' Ticked ids are packed to the front and later slots stay Nothing. Example: with
                ' five rows and rows 1 and 3 ticked, checkedIds(0) and checkedIds(1) get their ids
                ' and Index ends at 2.
                checkedIds(Index) = lstCustom.Items(i).SubItems(1).Text
                Index = Index + 1
            End If
        Next
    End Sub
End Class
