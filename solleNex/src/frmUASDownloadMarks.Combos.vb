' Fills the download form's selection combos as a cascade: user, course, part, assessment, term,
' then trial. Each fill method clears its combo, builds a FROM/WHERE string from the values chosen
' in the combos above it, and loads rows through ucboFillBySort. fillAssessment then calls
' fillTerm, which calls fillTrial. The user and course combos keep their chosen IDs in Tag as a
' comma-separated list, which the queries use in IN clauses. Picking the custom entry in either
' combo opens a checklist panel, prefilled from clscustomarray.dsCustom, and disables the other
' controls while the panel is open.
Imports solleNex.mdlGeneral

Partial Public Class frmUASDownloadMarks
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lists assessments reached through USACourseSubject and USACourseSubjectAssessment for the
    ''' chosen course or courses in the chosen part. It reads cboCourse.Tag, so getCourseId must run
    ''' before it.
    ''' </summary>
    Private Sub fillAssessment()
        ''Refresh datasource
        cboAssessment.DataSource = Nothing
        ' DataSource is cleared first because WinForms does not allow changes to Items while the
        ' combo is data-bound.
        cboAssessment.Items.Clear()

        ' No part chosen yet, so the query uses a condition that matches no rows and the combo
        ' gets no assessments.
        If cboPart.SelectedValue = gCnstSelect Then
            ucboFillBySort("USAAssessmentMaster.AssessmentId", "AssessmentShort", "USAAssessmentMaster WHERE 1=2", cboAssessment, conSchool, False, False, True, False, False, "2", "Asc", "")
        Else
            ' Both the All and the Custom course choices filter with the ID list in cboCourse.Tag.
            ' Only a single course uses SelectedValue directly.
            If cboCourse.SelectedValue <> gCnstAll Then
                If cboCourse.SelectedValue = gCnstCustom Then
                    ucboFillBySort("DISTINCT USAAssessmentMaster.AssessmentId", "AssessmentShort", " USAAssessmentMaster INNER JOIN (USACoursePart INNER JOIN (USACourseSubject INNER JOIN USACourseSubjectAssessment On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) On USAAssessmentMaster.AssessmentId = USACourseSubjectAssessment.AssessmentId where USACoursePart.CourseId IN (" & cboCourse.Tag & ")" & " AND USACoursePart.PartId=" & cboPart.SelectedValue, cboAssessment, conSchool, False, False, True, False, False, "2", "Asc", "")
                Else
                    ' A single course compares CourseId with the selected value. For example,
                    ' course 7 and part 2 give "CourseId=7 AND USACoursePart.PartId=2".
                    ucboFillBySort("DISTINCT USAAssessmentMaster.AssessmentId", "AssessmentShort", " USAAssessmentMaster INNER JOIN (USACoursePart INNER JOIN (USACourseSubject INNER JOIN USACourseSubjectAssessment On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) On USAAssessmentMaster.AssessmentId = USACourseSubjectAssessment.AssessmentId where USACoursePart.CourseId=" & cboCourse.SelectedValue & " AND USACoursePart.PartId=" & cboPart.SelectedValue, cboAssessment, conSchool, False, False, True, False, False, "2", "Asc", "")
                End If
            Else
                ucboFillBySort("DISTINCT USAAssessmentMaster.AssessmentId", "AssessmentShort", " USAAssessmentMaster INNER JOIN (USACoursePart INNER JOIN (USACourseSubject INNER JOIN USACourseSubjectAssessment On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) On USAAssessmentMaster.AssessmentId = USACourseSubjectAssessment.AssessmentId where USACoursePart.CourseId IN (" & cboCourse.Tag & ")" & " AND USACoursePart.PartId=" & cboPart.SelectedValue, cboAssessment, conSchool, False, False, True, False, False, "2", "Asc", "")
            End If
        End If

        ''Refersh term
        fillTerm()
    End Sub

    ''' <summary>
    ''' Lists terms that have trial rows for the selected assessment. Neither the custom-course
    ''' query nor the single-course query filters by part.
    ''' </summary>
    Private Sub fillTerm()
        ''Refresh datasource
        cboTerm.DataSource = Nothing
        cboTerm.Items.Clear()

        ''Display the term depend on assessment selected
        If (cboCourse.SelectedValue <> gCnstAll) And (cboAssessment.SelectedValue <> gCnstSelect) _
        And (cboPart.SelectedValue <> gCnstSelect) Then
            If cboCourse.SelectedValue = gCnstCustom Then
                ucboFillBySort("DISTINCT USATermMaster.TermId", "USATermMaster.TermName", "USACoursePart INNER JOIN (USACourseSubject INNER JOIN (USACourseSubjectAssessment INNER JOIN (USATermMaster INNER JOIN USACourseSubjectTrial ON USATermMaster.TermId = USACourseSubjectTrial.TermId) ON USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) ON USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId Where  USACourseSubjectAssessment.AssessmentId=" & cboAssessment.SelectedValue & " and USACoursePart.CourseId IN (" & cboCourse.Tag & ")", cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "")
            Else
                ucboFillBySort("DISTINCT USATermMaster.TermId", "USATermMaster.TermName", "USACoursePart INNER JOIN (USACourseSubject INNER JOIN (USACourseSubjectAssessment INNER JOIN (USATermMaster INNER JOIN USACourseSubjectTrial ON USATermMaster.TermId = USACourseSubjectTrial.TermId) ON USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) ON USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId Where  USACourseSubjectAssessment.AssessmentId=" & cboAssessment.SelectedValue & " and USACoursePart.CourseId=" & cboCourse.SelectedValue, cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "")
            End If
        Else
            ' With course All, the terms are filtered by assessment alone, whatever the part or
            ' course list is.
            If cboCourse.SelectedValue = gCnstAll Then
                ucboFillBySort("DISTINCT USATermMaster.TermId", "USATermMaster.TermName", "USACoursePart INNER JOIN (USACourseSubject INNER JOIN (USACourseSubjectAssessment INNER JOIN (USATermMaster INNER JOIN USACourseSubjectTrial ON USATermMaster.TermId = USACourseSubjectTrial.TermId) ON USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) ON USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId Where  USACourseSubjectAssessment.AssessmentId=" & cboAssessment.SelectedValue, cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "")
            Else
                ' This branch is reached when a specific course is chosen but the assessment or
                ' part is still the placeholder. It returns no rows, and it is the only call here
                ' that passes TermOrder as the last argument.
                ucboFillBySort("DISTINCT USATermMaster.TermId", "USATermMaster.TermName", "USATermMaster INNER JOIN USACourseSubjectTrial On USATermMaster.TermId = USACourseSubjectTrial.TermId Where 1=2", cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "USATermMaster.TermOrder")
            End If
        End If

        ''Refresh trial
        fillTrial()
    End Sub

    ''' <summary>
    ''' Lists the trials for the chosen course, assessment, term and part. It is the last step of
    ''' the cascade and calls nothing after it.
    ''' </summary>
    Private Sub fillTrial()
        ''Refresh datasource
        cboTrial.DataSource = Nothing
        cboTrial.Items.Clear()

        ' Course-specific trials need a course other than All, plus a real assessment and a real
        ' term.
        If (cboCourse.SelectedValue <> gCnstAll) And (cboAssessment.SelectedValue <> gCnstSelect) And (cboTerm.SelectedValue <> gCnstSelect) Then
            If cboCourse.SelectedValue = gCnstCustom Then
                ucboFillBySort("DISTINCT USACourseSubjectTrial.TrialId", "USATrialMaster.TrialName", "USATrialMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) INNER JOIN (USACourseSubjectAssessment INNER JOIN USACourseSubjectTrial On USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USATrialMaster.TrialId = USACourseSubjectTrial.TrialId " & _
                 "WHERE USACoursePart.CourseId IN (" & cboCourse.Tag & ")  And USACourseSubjectAssessment.AssessmentId=" & cboAssessment.SelectedValue & " And USACourseSubjectTrial.TermId=" & cboTerm.SelectedValue & " AND USACoursePart.PartId=" & cboPart.SelectedValue, cboTrial, conSchool, False, False, True, False, False, "2", "Asc", "")
            Else
                ucboFillBySort("DISTINCT USACourseSubjectTrial.TrialId", "USATrialMaster.TrialName", "USATrialMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) INNER JOIN (USACourseSubjectAssessment INNER JOIN USACourseSubjectTrial On USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USATrialMaster.TrialId = USACourseSubjectTrial.TrialId " & _
                             "WHERE USACoursePart.CourseId=" & cboCourse.SelectedValue & " And USACourseSubjectAssessment.AssessmentId=" & cboAssessment.SelectedValue & " And USACourseSubjectTrial.TermId=" & cboTerm.SelectedValue & " AND USACoursePart.PartId=" & cboPart.SelectedValue, cboTrial, conSchool, False, False, True, False, False, "2", "Asc", "")
            End If
        Else
            ' With course All, trials are filtered by assessment, term and part without any course
            ' condition. Here the part is compared with gCnstAll, not gCnstSelect.
            If (cboCourse.SelectedValue = gCnstAll) And (cboPart.SelectedValue <> gCnstAll) Then
                ucboFillBySort("DISTINCT USACourseSubjectTrial.TrialId", "USATrialMaster.TrialName", "USATrialMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) INNER JOIN (USACourseSubjectAssessment INNER JOIN USACourseSubjectTrial On USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USATrialMaster.TrialId = USACourseSubjectTrial.TrialId " & _
                    "WHERE USACourseSubjectAssessment.AssessmentId=" & cboAssessment.SelectedValue & " And USACourseSubjectTrial.TermId=" & cboTerm.SelectedValue & " AND USACoursePart.PartId=" & cboPart.SelectedValue, cboTrial, conSchool, False, False, True, False, False, "2", "Asc", "")
            Else
                ' Any other combination gets a condition that matches no rows, so the trial combo
                ' is left empty.
                ucboFillBySort("DISTINCT USACourseSubjectTrial.TrialId", "USATrialMaster.TrialName", "USATrialMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) INNER JOIN (USACourseSubjectAssessment INNER JOIN USACourseSubjectTrial On USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USATrialMaster.TrialId = USACourseSubjectTrial.TrialId " & _
                         "WHERE 1=2", cboTrial, conSchool, False, False, True, False, False, "2", "Asc", "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reacts only when cboUser has focus, so selection changes raised while the combo is refilled
    ''' from code are ignored.
    ''' </summary>
    Private Sub cboUser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboUser.SelectedIndexChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboUser" Then
                    ' Skips the placeholder entry and an empty selection.
                    If cboUser.SelectedValue <> gCnstSelect And cboUser.SelectedValue <> Nothing Then
                        ' ctrl records which combo opened the custom panel. showSelectCustom reads
                        ' it to decide which controls to disable.
                        ctrl = cboUser

                        ' The custom choice runs listCheck before contentDelete. The checklist is
                        ' therefore prefilled from the previously saved staff IDs before the saved
                        ' row is removed.
                        If cboUser.SelectedValue = gCnstCustom Then
                            chkCustomSelectAll.Checked = False

                            'Reset ListView lstItem and itemChecked array
                            listCheck(clscustomarray.Staff, cboUser)

                            'Display ListView panel
                            showSelectCustom(cboUser)

                            ' Remembers which custom category the open panel is editing.
                            cmbString = clscustomarray.Staff

                            'Delete customStaff in dataset
                            clscustomarray.contentDelete(clscustomarray.Staff)

                            cboUser.Focus()
                        Else
                            ' Array.Clear sets every element to Nothing but keeps the array's
                            ' length.
                            If Not IsNothing(arrayId) Then Array.Clear(arrayId, 0, arrayId.Length)
                            pnlCustom.Visible = False

                            'Enable the other combobox
                            uEnableControls(True, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnDownload, btnRefresh)

                            'Delete customStaff in dataset
                            clscustomarray.contentDelete(clscustomarray.Staff)

                            ' The order matters. Staff IDs go into cboUser.Tag first. The course
                            ' list is then refilled, and only after that does getCourseId read the
                            ' new course items. The part must be filled before fillAssessment
                            ' reads cboPart.
                            Call getStaffId()
                            fillCourse()
                            getCourseId()
                            fillPart()
                            fillAssessment()
                            ' fillAssessment already calls fillTerm and fillTrial, so these two
                            ' calls run those queries a second time.
                            fillTerm()
                            fillTrial()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception : errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds lstCustom from the combo's rows starting at index 2, then ticks the rows whose ID
    ''' appears in the saved custom entry named Name. Only cboUser and cboCourse produce list rows.
    ''' </summary>
    Private Sub listCheck(ByVal Name As String, ByVal cbo As ComboBox)
        'Reset ListView & itemChecked array
        If Not IsNothing(arrayId) Then Array.Clear(arrayId, 0, arrayId.Length)
        lstCustom.Items.Clear()

        ' Each new ListViewItem already has sub-item 0, its own empty text. The two added values
        ' therefore land at sub-items 1 (column 0 of the row) and 2 (column 1).
        If (cbo.Name = cboUser.Name) Then
            For index As Integer = 2 To cbo.Items.Count - 1
                Dim lvItem As New ListViewItem

                'Populate ListViewItem from cbo
                lvItem.SubItems.Add(cbo.Items(index)(0)) : lvItem.SubItems.Add(cbo.Items(index)(1))

                'Populate userListView
                lstCustom.Items.Add(lvItem)
            Next
        ElseIf (cbo.Name = cboCourse.Name) Then
            For index As Integer = 2 To cbo.Items.Count - 1
                Dim lvItem As New ListViewItem

                'Populate ListViewItem from cbo
                lvItem.SubItems.Add(cbo.Items(index)(0)) : lvItem.SubItems.Add(cbo.Items(index)(1))

                'Populate userListView
                lstCustom.Items.Add(lvItem)
            Next
        End If

        ' Scans every saved row with a matching Name. If several rows match, the last one wins.
        For index As Integer = 0 To clscustomarray.dsCustom.Tables(0).Rows.Count - 1
            If clscustomarray.dsCustom.Tables(0).Rows(index)("Name") = Name Then
                ' A saved Id of "4,7" splits into {"4","7"}.
                arrayId = Split(clscustomarray.dsCustom.Tables(0).Rows(index)("Id"), ",")
            End If
        Next

        ' If no saved row matched, arrayId still holds the array cleared at the start of this
        ' method.
        If Not IsNothing(arrayId) Then
            For index1 As Integer = 0 To arrayId.Length - 1
                For index2 As Integer = 0 To lstCustom.Items.Count - 1
                    Dim objValue1 = arrayId(index1)
                    Dim objValue2 = lstCustom.Items(index2).SubItems(1).Text

                    ' With arrayId {"4","7"}, every row whose sub-item 1 text is exactly "4" or
                    ' "7" gets ticked, and all other rows stay unticked.
                    If arrayId(index1) = lstCustom.Items(index2).SubItems(1).Text Then lstCustom.Items(index2).Checked = True
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows the checklist panel just under the combo that opened it and locks the other inputs
    ''' until the panel is closed.
    ''' </summary>
    Private Sub showSelectCustom(ByVal cbo As ComboBox)
        pnlCustom.Visible = True

        'Check Whether lstItem all checked. If Yes, then tick chkselectall
        checkCustomSelection()

        ' Both branches disable the same set of controls. If ctrl is any other control, nothing is
        ' disabled.
        If ctrl.Name = "cboUser" Then
            uEnableControls(False, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnDownload, btnRefresh)
        ElseIf ctrl.Name = "cboCourse" Then
            uEnableControls(False, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnDownload, btnRefresh)
        End If
        pnlCustom.Focus()

        ' The combo's coordinates are relative to gbTop, so gbTop's offset is added. For example,
        ' cbo at Left 10, Top 20, Height 21 inside gbTop at (5, 8) puts the panel at (15, 49).
        pnlCustom.Location = New Point(cbo.Left + gbTop.Left, cbo.Top + cbo.Height + gbTop.Top)
        pnlCustom.BringToFront()
    End Sub

    ''' <summary>
    ''' Ticks "select all" only when every row in lstCustom is checked. The loop stops at the first
    ''' unchecked row.
    ''' </summary>
    Private Sub checkCustomSelection()
        Dim allChecked As Boolean = True

        For index As Integer = 0 To lstCustom.Items.Count - 1
            If Not lstCustom.Items(index).Checked Then
                allChecked = False
                Exit For
            End If
        Next

        ' An empty list leaves "select all" unchecked and hidden.
        chkCustomSelectAll.Visible = True
        If lstCustom.Items.Count = 0 Then
            allChecked = False
            chkCustomSelectAll.Visible = False
        End If
        chkCustomSelectAll.Checked = allChecked
    End Sub

    ''' <summary>
    ''' Stores the staff filter in cboUser.Tag. The All choice joins the Id column of the items from
    ''' index 1 to the end. For example, Ids 4, 9 and 12 give "4, 9, 12", and a combo with no items
    ''' beyond index 0 gives "".
    ''' </summary>
    Private Sub getStaffId()
        cboUser.Tag = ""
        If cboUser.SelectedValue = gCnstAll Then
            For i = 1 To cboUser.Items.Count - 1
                If i = 1 Then
                    Dim row As DataRowView = cboUser.Items(i)
                    cboUser.Tag = row("Id").ToString
                Else
                    Dim row As DataRowView = cboUser.Items(i)
                    cboUser.Tag += ", " + row("Id").ToString
                End If
            Next
        ElseIf cboUser.SelectedValue = gCnstCustom Then
            ' Custom uses the ID list already held in customUserId. A single staff member uses the
            ' selected value itself.
            cboUser.Tag = customUserId
        Else
            cboUser.Tag = cboUser.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' Builds cboCourse.Tag in the same way as getStaffId. The fill methods insert this string into
    ''' "CourseId IN (...)", so the comma-space list must stay valid SQL.
    ''' </summary>
    Private Sub getCourseId()
        cboCourse.Tag = ""
        If cboCourse.SelectedValue = gCnstAll Then
            For i = 1 To cboCourse.Items.Count - 1
                If i = 1 Then
                    Dim row As DataRowView = cboCourse.Items(i)
                    cboCourse.Tag = row("Id").ToString
                Else
                    Dim row As DataRowView = cboCourse.Items(i)
                    cboCourse.Tag += ", " + row("Id").ToString
                End If
            Next
        ElseIf cboCourse.SelectedValue = gCnstCustom Then
            cboCourse.Tag = customCourseId
        Else
            cboCourse.Tag = cboCourse.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' Reacts only to user-driven changes to cboCourse. The course list itself is not refilled
    ''' here, only the combos below it.
    ''' </summary>
    Private Sub cboCourse_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCourse.SelectedIndexChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboCourse" Then
                    If cboCourse.SelectedValue <> gCnstSelect And cboCourse.SelectedValue <> Nothing Then
                        ctrl = cboCourse

                        ' Unlike the user branch, the custom course branch does not delete the
                        ' saved course row. The saved selection stays in dsCustom while the panel
                        ' is open.
                        If cboCourse.SelectedValue = gCnstCustom Then
                            chkCustomSelectAll.Checked = False

                            'Reset ListView lstItem and itemChecked array  
                            listCheck(clscustomarray.Course, cboCourse)

                            'Display ListView panel
                            showSelectCustom(cboCourse)

                            cmbString = clscustomarray.Course

                            cboCourse.Focus()
                        Else
                            If Not IsNothing(arrayId) Then Array.Clear(arrayId, 0, arrayId.Length)
                            pnlCustom.Visible = False

                            'Enable the other combobox
                            uEnableControls(True, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnDownload, btnRefresh)
                            'Delete customCourse in dataset
                            clscustomarray.contentDelete(clscustomarray.Course)

                            ' getStaffId runs again so cboUser.Tag is current. getCourseId must
                            ' run before the fill calls, which read cboCourse.Tag.
                            Call getStaffId()
                            getCourseId()
                            fillPart()
                            fillAssessment()
                            fillTerm()
                            fillTrial()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception : errorTrap(ex.Message, "Item")
        End Try
    End Sub
End Class
