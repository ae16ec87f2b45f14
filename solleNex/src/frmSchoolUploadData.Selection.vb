' Manages the custom multi-selection for the section, course and division combos, and keeps each
' combo's Tag set to the comma-separated Ids of its current choice. Picking the custom value in a
' combo fills lstCustom from that combo's rows and pre-checks Ids saved earlier. OK stores the
' checked Ids as a row in the first table of dsCustom, while Cancel keeps an earlier custom row or
' drops back to gCnstAll. The shared fields ctrl and cmbString record which combo the open panel
' serves, and the combo handlers set them before the panel is shown. After a change, the next
' combo down the cascade (section, then course, then division) is refilled and its Id recomputed.
Partial Public Class frmSchoolUploadData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index counts the entries of checkedIds to store. Above zero, the checked Ids become the custom
    ''' entry for cmbString. At zero nothing is stored and the combo drops back to -9999.
    ''' </summary>
    Private Sub btnCustomOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCustomOK.Click
        Try
            collectCheckedIds()
            If Index > 0 Then
                selectedIndex = 0
                If cmbString = clscustomarray.Section Then
                    ' The old row for this name is removed before the new one is added, so
                    ' dsCustom keeps at most one row per combo; listCheck would otherwise pick up
                    ' whichever matching row comes last.
                    contentDelete(clscustomarray.Section)
                    customAdd(clscustomarray.Section, checkedIds)
                    ' The Tag is recomputed before the dependent combo is refilled, so fillCourse
                    ' sees the new section Ids.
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
                ' With nothing checked, the combo falls back to All and its saved custom row is
                ' discarded.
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
            ' When select-all is ticked, the combo is put back on the custom value after the
            ' branches above, so its Tag is rebuilt from the custom Id string just stored.
            If chkCustomSelectAll.Checked = True Then
                ctrl.SelectedValue = gCnstCustom
                If cmbString = clscustomarray.Section Then
                    getSectionId()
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
            ' Each of the three branches re-enables the same set of controls. Any other control
            ' name leaves them as they are.
            If ctrl.Name = "cboSection" Then
                uEnableControls(True, dgvToeSSOnlineData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, rbtStudents, btnUpload, rbtStaffs, rbtSiblings, btnRefresh, rbtNewUpload, rbtReupload)
            ElseIf ctrl.Name = "cboCourse" Then
                uEnableControls(True, dgvToeSSOnlineData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, rbtStudents, btnUpload, rbtStaffs, rbtSiblings, btnRefresh, rbtNewUpload, rbtReupload)
            ElseIf ctrl.Name = "cboDivision" Then
                uEnableControls(True, dgvToeSSOnlineData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, rbtStudents, btnUpload, rbtStaffs, rbtSiblings, btnRefresh, rbtNewUpload, rbtReupload)
            End If
            ' Reapplies the enable rules that depend on the record-type radio buttons, since the
            ' line above may have enabled combos that the current type keeps disabled.
            controlChange()
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub cboCourse_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCourse.SelectedIndexChanged
        Try
            ' Only a change made while cboCourse has focus is handled, so selection changes made
            ' in code while another control is active run none of this logic.
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboCourse" Then
                    If cboCourse.SelectedValue <> gCnstSelect And cboCourse.SelectedValue <> Nothing Then
                        ctrl = cboCourse
                        If cboCourse.SelectedValue = gCnstCustom Then
                            chkCustomSelectAll.Checked = False
                            listCheck(clscustomarray.Course, cboCourse)
                            showSelectCustom(cboCourse)
                            cmbString = clscustomarray.Course
                            ' The division row is dropped along with the course row, because
                            ' division choices depend on the chosen courses.
                            contentDelete(clscustomarray.Course)
                            contentDelete(clscustomarray.Division)
                            cboCourse.Focus()
                        Else
                            ' Array.Clear empties the elements but keeps the array, so later
                            ' IsNothing checks on arrayId still see an array.
                            If Not IsNothing(arrayId) Then
                                Array.Clear(arrayId, 0, arrayId.Length)
                            End If
                            pnlCustom.Visible = False
                            uEnableControls(True, dgvToeSSOnlineData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, rbtStudents, btnUpload, rbtStaffs, rbtSiblings, btnRefresh)
                            contentDelete(clscustomarray.Course)
                            contentDelete(clscustomarray.Division)
                            ' Ids are rebuilt top-down (section, course), then divisions are
                            ' refilled for the new course, and only then is the division Id read.
                            getSectionId()
                            getCourseId()
                            fillDivision()
                            getDivisionId()
                        End If
                        ' Whichever branch ran, the grid and its data table are reset, so rows
                        ' loaded for the old filter are not shown.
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

    Private Sub cboDivision_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDivision.SelectedIndexChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboDivision" Then
                    If cboDivision.SelectedValue <> gCnstSelect And cboDivision.SelectedValue <> Nothing Then
                        ctrl = cboDivision
                        ' The custom branch for division clears only its own saved row, since
                        ' nothing below division depends on it.
                        If cboDivision.SelectedValue = gCnstCustom Then
                            chkCustomSelectAll.Checked = False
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
                            uEnableControls(True, dgvToeSSOnlineData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, rbtStudents, btnUpload, rbtStaffs, rbtSiblings, btnRefresh)
                            contentDelete(clscustomarray.Division)
                            getSectionId()
                            getCourseId()
                            getDivisionId()
                        End If
                        initGrid()
                        dt.Clear()
                    End If
                End If
                ' This reset sits outside the name check, so the header checkbox is cleared
                ' whenever any control has focus, even when the focused control is not
                ' cboDivision.
                headerchkBox.Checked = False
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub rbtMasters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtMasters.Click
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "rbtMasters" Then
                    Me.Cursor = Cursors.WaitCursor
                    ' Switching to masters forces the new-upload mode before the grid and combos
                    ' are reset.
                    rbtNewUpload.Checked = True
                    initGrid()
                    setCombo()
                    Me.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            ' The cursor is restored here as well, so an exception does not leave the wait cursor
            ' showing.
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds lstCustom from the rows of cbo and checks the rows whose Ids are already saved in
    ''' dsCustom under Name.
    ''' </summary>
    Private Sub listCheck(ByVal Name As String, ByVal cbo As ComboBox)
        If Not IsNothing(arrayId) Then
            Array.Clear(arrayId, 0, arrayId.Length)
        End If
        lstCustom.Items.Clear()
        If cbo.Name = cboSection.Name Then
            ' Rows start at index 2, so the first two combo entries are never offered in the list.
            For i = 2 To cbo.Items.Count - 1
                ' A new ListViewItem already holds SubItems(0), its own text, so the two values
                ' added below land at SubItems(1) and SubItems(2).
                Dim LstVwItm As New ListViewItem()
                LstVwItm.SubItems.Add(cbo.Items(i)(0))
                LstVwItm.SubItems.Add(cbo.Items(i)(1))
                lstCustom.Items.Add(LstVwItm)
            Next
        ElseIf cbo.Name = cboCourse.Name Then
            For i = 2 To cbo.Items.Count - 1
                Dim LstVwItm As New ListViewItem()
                LstVwItm.SubItems.Add(cbo.Items(i)(0))
                LstVwItm.SubItems.Add(cbo.Items(i)(1))
                lstCustom.Items.Add(LstVwItm)
            Next
        ElseIf cbo.Name = cboDivision.Name Then
            For i = 2 To cbo.Items.Count - 1
                Dim LstVwItm As New ListViewItem()
                LstVwItm.SubItems.Add(cbo.Items(i)(0))
                LstVwItm.SubItems.Add(cbo.Items(i)(1))
                lstCustom.Items.Add(LstVwItm)
            Next
        End If
        ' When several rows share Name, the last one wins. When none matches, arrayId keeps the
        ' elements cleared above.
        For ii = 0 To dsCustom.Tables(0).Rows.Count - 1
            If dsCustom.Tables(0).Rows(ii)("Name") = Name Then
                ' customAdd joins Ids with a bare comma, so splitting on "," gives back the exact
                ' strings; for example "3,7" gives {"3","7"}.
                arrayId = Split(dsCustom.Tables(0).Rows(ii)("Id"), ",")
            End If
        Next
        If Not IsNothing(arrayId) Then
            For i = 0 To arrayId.Length - 1
                For j = 0 To lstCustom.Items.Count - 1
                    ' This is a string comparison against the first data column of each combo row.
                    If arrayId(i) = lstCustom.Items(j).SubItems(1).Text Then
                        lstCustom.Items(j).Checked = True
                    End If
                Next
            Next
        End If
    End Sub

    Private Sub getCourseId()
        ' The Tag is cleared first so that no earlier Id list survives if a branch below fails.
        cboCourse.Tag = ""
        If cboCourse.SelectedValue = gCnstAll Then
            ' For All, the Ids of every item from index 1 onward are joined with ", "; items with
            ' Ids 4, 5 and 9 give "4, 5, 9".
            For i = 1 To cboCourse.Items.Count - 1
                If i = 1 Then
                    Dim rowView As System.Data.DataRowView
                    rowView = cboCourse.Items(i)
                    cboCourse.Tag = rowView.Item("Id").ToString
                Else
                    Dim rowView As System.Data.DataRowView
                    rowView = cboCourse.Items(i)
                    cboCourse.Tag += ", " & rowView.Item("Id").ToString
                End If
            Next
        ElseIf cboCourse.SelectedValue = gCnstCustom Then
            ' The custom string set by customAdd is separated by a bare ","; for example "4,9".
            cboCourse.Tag = customCourseId
        Else
            cboCourse.Tag = cboCourse.SelectedValue
        End If
    End Sub

    Private Sub getSectionId()
        ' Same scheme as getCourseId, applied to cboSection.
        cboSection.Tag = ""
        If cboSection.SelectedValue = gCnstAll Then
            For i = 1 To cboSection.Items.Count - 1
                If i = 1 Then
                    Dim rowView As System.Data.DataRowView
                    rowView = cboSection.Items(i)
                    cboSection.Tag = rowView.Item("Id").ToString
                Else
                    Dim rowView As System.Data.DataRowView
                    rowView = cboSection.Items(i)
                    cboSection.Tag += ", " & rowView.Item("Id").ToString
                End If
            Next
        ElseIf cboSection.SelectedValue = gCnstCustom Then
            cboSection.Tag = customSectionId
        Else
            cboSection.Tag = cboSection.SelectedValue
        End If
    End Sub

    Private Sub btnCustomCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCustomCancel.Click
        pnlCustom.Visible = False
        uEnableControls(True, dgvToeSSOnlineData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, rbtStudents, btnUpload, rbtStaffs, rbtSiblings, btnRefresh, rbtNewUpload, rbtReupload)
        Dim flag As Integer
        ' flag becomes 1 when a saved row's first column equals cmbString, that is, when this
        ' combo already had a custom selection before the panel opened.
        If dsCustom.Tables(0).Rows.Count > 0 Then
            For i = 0 To dsCustom.Tables(0).Rows.Count - 1
                If dsCustom.Tables(0).Rows(i)(0) = cmbString Then
                    flag = 1
                End If
            Next
        Else
            ' With no saved rows at all, the combo goes straight back to All; flag stays 0, so the
            ' block below also runs.
            ctrl.SelectedValue = gCnstAll
        End If
        ' With no earlier custom selection to restore, cancelling leaves the combo on All. If one
        ' exists, the combo keeps its custom value and the saved Ids.
        If flag = 0 Then
            ctrl.Focus()
            If cmbString = clscustomarray.Section Then
                If ctrl.SelectedValue = gCnstAll Then
                    contentDelete(clscustomarray.Section)
                End If
            ElseIf cmbString = clscustomarray.Course Then
                If ctrl.SelectedValue = gCnstAll Then
                    contentDelete(clscustomarray.Course)
                End If

            ElseIf cmbString = clscustomarray.Division Then
                If ctrl.SelectedValue = gCnstAll Then
                    contentDelete(clscustomarray.Division)
                End If
            End If
            ctrl.SelectedValue = gCnstAll
        End If
        controlChange()
        ' Unticking select-all after the panel closes leaves it cleared for the next time the
        ' panel opens.
        chkCustomSelectAll.Checked = False
    End Sub

    Private Sub getDivisionId()
        ' Same scheme as getCourseId, applied to cboDivision.
        cboDivision.Tag = ""
        If cboDivision.SelectedValue = gCnstAll Then
            For i = 1 To cboDivision.Items.Count - 1
                If i = 1 Then
                    Dim rowView As System.Data.DataRowView
                    rowView = cboDivision.Items(i)
                    cboDivision.Tag = rowView.Item("Id").ToString
                Else
                    Dim rowView As System.Data.DataRowView
                    rowView = cboDivision.Items(i)
                    cboDivision.Tag += ", " & rowView.Item("Id").ToString
                End If
            Next
        ElseIf cboDivision.SelectedValue = gCnstCustom Then
            cboDivision.Tag = customDivisionId
        Else
            cboDivision.Tag = cboDivision.SelectedValue
        End If
    End Sub

    Private Sub customAdd(ByVal Name As String, ByVal value() As Integer)
        Dim condition As String
        Dim ctr As Integer
        ' Accepting changes removes any rows marked deleted and commits pending edits, so the row
        ' appended below is a fresh Added row at index ctr.
        dsCustom.AcceptChanges()

        ' The branch is chosen by cmbString, not Name, and only the first Index entries of value
        ' are used. For example, Index 3 and value {12, 15, 20, 31} give "12,15,20".
        If cmbString = clscustomarray.Division Then
            For i = 0 To Index - 1
                If i = 0 Then
                    customDivisionId = value(i)
                Else
                    customDivisionId &= "," & value(i)
                End If
            Next
            ' The condition takes the form "<Name> IN(12,15,20) " and is stored with the row next
            ' to the raw Id string.
            condition = Name & " IN(" & customDivisionId & ") "
        ElseIf cmbString = clscustomarray.Course Then
            For i = 0 To Index - 1
                If i = 0 Then
                    customCourseId = value(i)
                Else
                    customCourseId &= "," & value(i)
                End If
            Next
            condition = Name & " IN(" & customCourseId & ") "
        ElseIf cmbString = clscustomarray.Section Then
            For i = 0 To Index - 1
                If i = 0 Then
                    customSectionId = value(i)
                Else
                    customSectionId &= "," & value(i)
                End If
            Next
            condition = Name & " IN(" & customSectionId & ") "
        End If
        ' The count is taken before Rows.Add, so it is the index of the row about to be appended.
        ctr = dsCustom.Tables(0).Rows.Count
        dsCustom.Tables(0).Rows.Add()
        dsCustom.Tables(0).Rows(ctr)("Name") = Name
        dsCustom.Tables(0).Rows(ctr)("Condition") = condition
        If cmbString = clscustomarray.Course Then
            dsCustom.Tables(0).Rows(ctr)("Id") = customCourseId
        ElseIf cmbString = clscustomarray.Division Then
            dsCustom.Tables(0).Rows(ctr)("Id") = customDivisionId
        ElseIf cmbString = clscustomarray.Section Then
            dsCustom.Tables(0).Rows(ctr)("Id") = customSectionId
        End If
    End Sub

    Private Sub chkCustomSelectAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCustomSelectAll.CheckedChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "chkCustomSelectAll" Then
                    ' The bulk check only runs when the user toggles the box with chkLod at 0.
                    ' Since chkLod is reset to 0 after every event, a nonzero value skips exactly
                    ' one toggle.
                    If chkLod = 0 Then
                        If chkCustomSelectAll.Checked = True Then
                            For i = 0 To lstCustom.Items.Count - 1
                                lstCustom.Items(i).Checked = True
                            Next
                        Else
                            For i = 0 To lstCustom.Items.Count - 1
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
    Private Sub refreshGrid()
        ' Rows and columns are cleared only when rows exist, so an empty grid keeps its column
        ' layout. The header checkbox is hidden either way.
        If dgvToeSSOnlineData.Rows.Count > 0 Then
            dgvToeSSOnlineData.Rows.Clear()
            dgvToeSSOnlineData.Columns.Clear()
        End If
        headerchkBox.Visible = False
    End Sub

    Private Sub rbtNewUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtNewUpload.Click
        Try
            If Not IsNothing(Me.ActiveControl) Then
                ' Both upload-mode radios reset the grid only on a user click, so previously
                ' loaded rows are not carried across modes.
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

    Private Sub rbtReupload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtReupload.Click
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
    Private Sub enableContols()
        ' Course and division are enabled only for students or siblings, section is disabled for
        ' masters, and the new-upload and re-upload radios are disabled for siblings.
        If rbtStudents.Checked = True Or rbtSiblings.Checked = True Then
            uEnableControls(True, cboCourse, cboDivision)
        Else
            uEnableControls(False, cboCourse, cboDivision)
        End If
        uEnableControls(Not rbtMasters.Checked, cboSection)
        uEnableControls(Not rbtSiblings.Checked, rbtNewUpload, rbtReupload)
        ' Unlike controlChange, this also forces the new-upload mode.
        rbtNewUpload.Checked = True
    End Sub

    Private Sub checkCustomSelection()
        ' The select-all box is checked only when every list item is checked. For an empty list,
        ' it is hidden and unchecked.
        Dim checkItms As Boolean = True
        For i = 0 To lstCustom.Items.Count - 1
            If lstCustom.Items(i).Checked = False Then
                checkItms = False
                Exit For
            End If
        Next
        chkCustomSelectAll.Visible = True
        If lstCustom.Items.Count = 0 Then
            checkItms = False
            chkCustomSelectAll.Visible = False
        End If

        chkCustomSelectAll.Checked = checkItms
    End Sub
    ''' <summary>
    ''' Applies the same enable rules as enableContols but leaves the upload-mode radio alone, so
    ''' closing the custom panel keeps the mode the user chose.
    ''' </summary>
    Private Sub controlChange()
        If rbtStudents.Checked = True Or rbtSiblings.Checked = True Then
            uEnableControls(True, cboCourse, cboDivision)
        Else
            uEnableControls(False, cboCourse, cboDivision)
        End If
        uEnableControls(Not rbtMasters.Checked, cboSection)
        uEnableControls(Not rbtSiblings.Checked, rbtNewUpload, rbtReupload)
    End Sub
End Class
