' Lets the user pick several sections, courses or divisions from a checked list in place of a
' single combo value. The OK handler replaces the rows in dsCustom for the category named by
' cmbString with the checked ids, refreshes the ids and refills the next combo down. Cancel drops
' a custom choice that was never saved and resets the combo. The select-all box and the list's
' ItemCheck event keep each other in step through the shared chkLod flag, so a change made by
' ItemCheck does not check or clear the whole list.
Imports telviLioOnline
Partial Public Class frmFeesUploadData
    Inherits System.Windows.Forms.Form


    Private Sub btnCustomOK_Click(sender As Object, e As EventArgs) Handles btnCustomOK.Click
        Try
            'PURPOSE: To save items
            collectCheckedIds() 'call collectCheckedIds
            ' A positive Index means a save. The category's old rows are removed before the
            ' checked ids are added, so repeated OKs do not pile up duplicates. The combo one
            ' level down (course after section, division after course) is then refilled.
            If Index > 0 Then ''Which means if its not from View
                If cmbString = clscustomarray.Section Then
                    contentDelete(clscustomarray.Section) 'call contentDelete
                    customAdd(clscustomarray.Section, checkedIds) 'call customAdd
                    getSectionId() 'call getSectionId
                    fillCourse()
                ElseIf cmbString = clscustomarray.Course Then
                    contentDelete(clscustomarray.Course) 'call contentDelete
                    customAdd(clscustomarray.Course, checkedIds) 'call customAdd
                    getCourseId() 'call getcourseId
                    fillDivision()
                ElseIf cmbString = clscustomarray.Division Then
                    contentDelete(clscustomarray.Division) 'call contentDelete
                    customAdd(clscustomarray.Division, checkedIds) 'call customAdd
                    getDivisionId() 'call getDivisionId
                End If
            Else
                ' Otherwise nothing is saved: the combo falls back to the all value and stored
                ' rows for the category are dropped, while ids and child combos are still
                ' refreshed.
                ctrl.SelectedValue = gCnstAll
                If cmbString = clscustomarray.Section Then
                    contentDelete(clscustomarray.Section) 'call contentDelete
                    getSectionId() 'call getSectionId
                    fillCourse()
                ElseIf cmbString = clscustomarray.Course Then
                    contentDelete(clscustomarray.Course) 'call contentDelete
                    getCourseId() 'call getCourseId
                    fillDivision()
                ElseIf cmbString = clscustomarray.Division Then
                    contentDelete(clscustomarray.Division) 'call contentDelete
                    getDivisionId() 'call getDivisionId
                End If
            End If
            ' With every item checked, the combo is set to the custom value and the ids and child
            ' list are refreshed again for that value.
            If chkCustomSelectAll.Checked = True Then
                ctrl.SelectedValue = gCnstCustom
                If cmbString = clscustomarray.Section Then
                    getCourseId() 'call getCourseId
                    fillCourse()
                ElseIf cmbString = clscustomarray.Course Then
                    getCourseId() 'call getCourseId
                    fillDivision()
                ElseIf cmbString = clscustomarray.Division Then
                    getDivisionId() 'call getDivisionId
                End If
            End If

            ' Focus returns to the combo that opened the panel before the panel is hidden; each of
            ' the three combo names re-enables the same controls.
            ctrl.Focus()
            pnlCustom.Visible = False
            If ctrl.Name = "cboSection" Then
                uEnableControls(True, dgvUploadData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, btnUpload, rbtFeesSchedule, rbtBusSchedule, btnRefresh)
            ElseIf ctrl.Name = "cboCourse" Then
                uEnableControls(True, dgvUploadData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, btnUpload, rbtFeesSchedule, rbtBusSchedule, btnRefresh)
            ElseIf ctrl.Name = "cboDivision" Then
                uEnableControls(True, dgvUploadData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, btnUpload, rbtFeesSchedule, rbtBusSchedule, btnRefresh)
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub chkCustomSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkCustomSelectAll.CheckedChanged
        'PURPOSE: To check and uncheck the selectAll checkbox.
        Try
            ' chkLod is 1 only while lstCustom_ItemCheck changes this box. In that case the list
            ' is left alone, so unchecking one item does not clear all the others. The flag goes
            ' back to 0 afterwards either way.
            If chkLod = 0 Then
                If chkCustomSelectAll.Checked = True Then
                    For i As Integer = 0 To lstCustom.Items.Count - 1
                        lstCustom.Items(i).Checked = True
                    Next
                Else
                    For i As Integer = 0 To lstCustom.Items.Count - 1
                        lstCustom.Items(i).Checked = False
                    Next
                End If
            End If
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub lstCustom_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lstCustom.ItemCheck
        'PURPOSE: To check whether all values in list are checked or not.
        Try
            ' ItemCheck is raised before the item's Checked state changes, so the item at e.Index
            ' is judged by e.NewValue and the others by their current state. Example: three items
            ' with two checked, and the user checks the third; no item is found unchecked, so
            ' select-all turns on.
            For i As Integer = 0 To lstCustom.Items.Count - 1
                If i = e.Index Then
                    If e.NewValue = CheckState.Unchecked Then
                        ' Raising chkLod around this change stops the CheckedChanged handler from
                        ' unchecking every item.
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
            ' chkLod stays 0 here, so CheckedChanged checks every item, which matches the state
            ' the list is reaching.
            chkCustomSelectAll.Checked = True
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub btnCustomCancel_Click(sender As Object, e As EventArgs) Handles btnCustomCancel.Click
        pnlCustom.Visible = False
        uEnableControls(True, dgvUploadData, cboCourse, cboDivision, cboSection, btnView, rbtMasters, btnUpload, rbtFeesSchedule, rbtBusSchedule, btnRefresh)

        Dim sflag As Integer
        ' sflag becomes 1 when any row's first column equals cmbString, meaning a custom choice
        ' for this category already exists; that choice is then kept.
        If dsCustom.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To dsCustom.Tables(0).Rows.Count - 1
                If dsCustom.Tables(0).Rows(i).Item(0) = cmbString Then
                    sflag = 1
                End If
            Next
        End If


        ' With no stored choice, the category's rows are removed only when the combo has no
        ' selection, and the combo is reset to the all value.
        If sflag = 0 Then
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
        ' If select-all was on, unchecking it also clears every item in the list, since chkLod is
        ' 0 here.
        chkCustomSelectAll.Checked = False
    End Sub

    ''' <summary>
    ''' Deletes each row of dsCustom's first table whose Name column matches, then calls
    ''' AcceptChanges to commit the deletions; an empty table is skipped.
    ''' </summary>
    Private Sub contentDelete(ByVal Name As String)
        'PURPOSE: To Delete the rows from the dataset(dsCustom).
        If dsCustom.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To dsCustom.Tables(0).Rows.Count - 1
                If dsCustom.Tables(0).Rows(i)("Name") = Name Then
                    dsCustom.Tables(0).Rows(i).Delete()
                End If
            Next
            dsCustom.AcceptChanges()
        End If
    End Sub
End Class
