' Fills and links the filter combo boxes of this form: the user choice and the course choice
' narrow the parts listed in cboPart, and the chosen part then decides which evaluations cboTerm
' lists. Each of cboUser and cboCourse has an all, a custom and a single-value state, and
' getStaffId and getCourseId turn that state into Tag text that fillPart splices into its SQL
' filters. That text is either one id or a comma-separated list. Choosing custom on cboUser loads
' the combo's entries into lstCustom, ticks the ids saved under a name in clscustomarray.dsCustom,
' and shows pnlCustom below the combo while the other inputs are disabled. collectCheckedIds later
' gathers the ticked ids into checkedIds.
Partial Public Class FrmStateUploadExams
    Inherits System.Windows.Forms.Form

#Region "Data Member"
#End Region

#Region "Data Filling"
    ''' <summary>
    ''' Rebuilds cboPart by choosing one of nine WHERE clauses from the three states of cboUser and
    ''' cboCourse. Custom states splice the combo's Tag into IN (...) and single states splice
    ''' SelectedValue, so both Tags must already be set by getStaffId and getCourseId. Every clause
    ''' keeps only parts whose IsInsertedeSSOnline is not null. Because TabUserPowerSettings is
    ''' inner-joined, a part appears only if it is reachable through at least one power-setting row,
    ''' even when all users are chosen.
    ''' </summary>
    Private Sub fillPart()
        ' The combo is unbound first so that Items.Clear can run, since the items of a data-bound
        ' ComboBox can't be modified directly.
        cboPart.DataSource = Nothing
        cboPart.Items.Clear()
        If cboUser.SelectedValue = gCnstAll Then

            ' With all users and all courses chosen, the only filter left is the online flag.
            If cboCourse.SelectedValue = gCnstAll Then
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description",
                               " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                             Where Part.IsInsertedeSSOnline Is Not Null",
                               cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            ElseIf cboCourse.SelectedValue = gCnstCustom Then
                ' For example, a cboCourse.Tag of "3, 7" gives the filter CourseId IN (3, 7).
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description",
                               " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                            WHERE Part.IsInsertedeSSOnline Is Not Null AND TabCourseSubject.CourseId IN (" & cboCourse.Tag & ")",
                               cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            Else
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description",
                               " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                            WHERE Part.IsInsertedeSSOnline Is Not Null AND TabCourseSubject.CourseId=" & cboCourse.SelectedValue & "",
                               cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            End If

        ElseIf cboUser.SelectedValue = gCnstCustom Then

            ' For custom users, TabUserPowerSettings.UserId is limited to the id list held in
            ' cboUser.Tag, and the course part follows the same three cases as above.
            If cboCourse.SelectedValue = gCnstAll Then
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description",
                               " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                             Where Part.IsInsertedeSSOnline Is Not Null and TabUserPowerSettings.UserId In (" & cboUser.Tag & ")",
                               cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            ElseIf cboCourse.SelectedValue = gCnstCustom Then
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description",
                               " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                            WHERE Part.IsInsertedeSSOnline Is Not Null AND TabUserPowerSettings.UserId In (" & cboUser.Tag & ") And TabCourseSubject.CourseId IN (" & cboCourse.Tag & ")",
                               cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            Else
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description",
                               " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                            WHERE Part.IsInsertedeSSOnline Is Not Null AND TabUserPowerSettings.UserId In (" & cboUser.Tag & ") And TabCourseSubject.CourseId=" & cboCourse.SelectedValue & "",
                               cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            End If

        Else
            ' For a single user, UserId is compared with cboUser.SelectedValue, and the course
            ' part again follows the all, custom and single cases.
            If cboCourse.SelectedValue = gCnstAll Then
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description",
                               " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                             Where TabUserPowerSettings.UserId= " & cboUser.SelectedValue & " And Part.IsInsertedeSSOnline Is Not Null ",
                               cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            ElseIf cboCourse.SelectedValue = gCnstCustom Then
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description",
                               " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                            WHERE Part.IsInsertedeSSOnline Is Not Null  AND TabUserPowerSettings.UserId= " & cboUser.SelectedValue & " And TabUserPowerSettings.UserId In (" & cboUser.Tag & ") And TabCourseSubject.CourseId IN (" & cboCourse.Tag & ")",
                               cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            Else
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description",
                               " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                            WHERE Part.IsInsertedeSSOnline Is Not Null AND TabUserPowerSettings.UserId= " & cboUser.SelectedValue & " And TabUserPowerSettings.UserId In (" & cboUser.Tag & ") And TabCourseSubject.CourseId=" & cboCourse.SelectedValue & "",
                               cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            End If

        End If

        ' The term list depends on the part, so it is rebuilt after every part refresh from
        ' whatever value the new binding left selected in cboPart.
        fillTerm()
    End Sub

    ''' <summary>
    ''' Rebuilds cboTerm for the part in cboPart, narrowed by the course choice only, since the user
    ''' choice isn't read here. Part 1 lists evaluations linked through EvalutionMehtod,
    ''' TabScoreSettings and TabUserPowerSettings. Part 2 lists evaluations that have
    ''' TabScoreSettings rows for that part. Any other part lists every Evaluation row.
    ''' </summary>
    Private Sub fillTerm()
        cboTerm.DataSource = Nothing
        cboTerm.Items.Clear()
        ' PartId is kept as form state and drives the part 1, part 2 and other branches below.
        PartId = cboPart.SelectedValue

        ' While the placeholder is selected, WHERE 1=2 matches no rows, so no evaluations load
        ' from the table, and the method returns before the course branches run.
        If cboPart.SelectedValue = gCnstSelect Then
            ucboFillBySort(" EvaluationID", "Description",
                           "Evaluation WHERE 1=2",
                                       cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            Exit Sub
        End If

        If cboCourse.SelectedValue <> gCnstAll Then

            ' For custom courses, the filter uses IN over cboCourse.Tag. For example, a Tag of "4,
            ' 9" with part 1 keeps evaluations whose course subject has CourseId 4 or 9 and PartId
            ' 1.
            If cboCourse.SelectedValue = gCnstCustom Then
                If PartId = 1 Then
                    ucboFillBySort("DISTINCT Evaluation.EvaluationID", "Evaluation.Description",
                           "TabUserPowerSettings INNER JOIN ((Evaluation INNER JOIN (TabCourseSubject INNER JOIN EvalutionMehtod ON TabCourseSubject.CourseID = EvalutionMehtod.CourseId) ON Evaluation.EvaluationID = EvalutionMehtod.EvaluationID) INNER JOIN TabScoreSettings ON (TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId) AND (Evaluation.EvaluationId = TabScoreSettings.EvaluationId)) ON TabUserPowerSettings.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId
                                    WHERE (((TabCourseSubject.CourseId)In ( " & cboCourse.Tag & ")) AND ((TabCourseSubject.PartId)=1))",
                               cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

                ElseIf PartId = 2 Then
                    ' Part 2 needs only a score-setting row for the course subject, so
                    ' EvalutionMehtod and the power settings are not joined here.
                    ucboFillBySort("DISTINCT Evaluation.EvaluationID", "Evaluation.Description",
                           "TabCourseSubject INNER JOIN (Evaluation INNER JOIN TabScoreSettings ON Evaluation.EvaluationId = TabScoreSettings.EvaluationId) ON TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId Where  TabCourseSubject.CourseId IN (" & cboCourse.Tag & ") AND TabCourseSubject.PartId=" & cboPart.SelectedValue,
                               cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
                Else
                    ' Any other part lists the whole Evaluation table with no course filter.
                    ucboFillBySort("EvaluationID", "Description",
                       "Evaluation",
                               cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
                End If

            Else
                ' A single course puts SelectedValue in place of the Tag list.
                If PartId = 1 Then
                    ucboFillBySort("DISTINCT Evaluation.EvaluationID", "Evaluation.Description",
                       "TabUserPowerSettings INNER JOIN ((Evaluation INNER JOIN (TabCourseSubject INNER JOIN EvalutionMehtod ON TabCourseSubject.CourseID = EvalutionMehtod.CourseId) ON Evaluation.EvaluationID = EvalutionMehtod.EvaluationID) INNER JOIN TabScoreSettings ON (TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId) AND (Evaluation.EvaluationId = TabScoreSettings.EvaluationId)) ON TabUserPowerSettings.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId
                                    WHERE (((TabCourseSubject.CourseId)=" & cboCourse.SelectedValue & ") AND ((TabCourseSubject.PartId)=1))",
                               cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

                ElseIf PartId = 2 Then
                    ucboFillBySort("DISTINCT Evaluation.EvaluationID", "Evaluation.Description",
                           "TabCourseSubject INNER JOIN (Evaluation INNER JOIN TabScoreSettings ON Evaluation.EvaluationId = TabScoreSettings.EvaluationId) ON TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId Where  TabCourseSubject.CourseId=" & cboCourse.SelectedValue & " AND TabCourseSubject.PartId=" & cboPart.SelectedValue,
                               cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
                Else
                    ucboFillBySort("EvaluationID", "Description",
                       "Evaluation",
                               cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
                End If

            End If

        Else
            ' With all courses chosen, only the part filter remains.
            If PartId = 1 Then
                ucboFillBySort("DISTINCT Evaluation.EvaluationID", "Evaluation.Description",
                           "TabUserPowerSettings INNER JOIN ((Evaluation INNER JOIN (TabCourseSubject INNER JOIN EvalutionMehtod ON TabCourseSubject.CourseID = EvalutionMehtod.CourseId) ON Evaluation.EvaluationID = EvalutionMehtod.EvaluationID) INNER JOIN TabScoreSettings ON (TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId) AND (Evaluation.EvaluationId = TabScoreSettings.EvaluationId)) ON TabUserPowerSettings.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId
                                WHERE (((TabCourseSubject.PartId)=1)) ",
                               cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

            ElseIf PartId = 2 Then
                ucboFillBySort("DISTINCT Evaluation.EvaluationID", "Evaluation.Description",
                           "TabCourseSubject INNER JOIN (Evaluation INNER JOIN TabScoreSettings ON Evaluation.EvaluationId = TabScoreSettings.EvaluationId) ON TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId Where  TabCourseSubject.PartId=" & cboPart.SelectedValue,
                               cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            Else
                ucboFillBySort("EvaluationID", "Description",
                       "Evaluation",
                               cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Refills lstCustom with the entries of cbo from index 2 onward, then ticks those whose id is
    ''' saved under Name in clscustomarray.dsCustom. Each ListViewItem starts with an empty first
    ''' subitem, then takes column 0 of the row as SubItems(1) and column 1 as SubItems(2).
    ''' SubItems(1) is therefore the value matched here and later read by collectCheckedIds.
    ''' </summary>
    Private Sub listCheck(ByVal Name As String, ByVal cbo As ComboBox)
        ' Array.Clear keeps the array's length but sets each element to Nothing, which drops the
        ' ids left from an earlier call.
        If IsNothing(arrayId) = False Then
            Array.Clear(arrayId, 0, arrayId.Length)
        End If

        Dim lst As ListViewItem
        lstCustom.Items.Clear()

        If cbo.Name = cboUser.Name Then
            ' The loop starts at index 2, so the combo's first two entries never appear in the
            ' list.
            For a As Integer = 2 To cbo.Items.Count - 1
                lst = New ListViewItem
                lst.SubItems.Add(cbo.Items(a)(0))
                lst.SubItems.Add(cbo.Items(a)(1))
                lstCustom.Items.Add(lst)
            Next
        ElseIf cbo.Name = cboCourse.Name Then
            For a As Integer = 2 To cbo.Items.Count - 1
                lst = New ListViewItem
                lst.SubItems.Add(cbo.Items(a)(0))
                lst.SubItems.Add(cbo.Items(a)(1))
                lstCustom.Items.Add(lst)
            Next
        End If

        ' Every row is scanned, and a later row with the same Name overwrites arrayId, so the last
        ' match wins. For example, an Id of "14,27" splits into "14" and "27".
        For a As Integer = 0 To clscustomarray.dsCustom.Tables(0).Rows.Count - 1
            If clscustomarray.dsCustom.Tables(0).Rows(a)("Name") = Name Then
                arrayId = Split(clscustomarray.dsCustom.Tables(0).Rows(a)("Id"), ",")
            End If
        Next

        If IsNothing(arrayId) = False Then

            ' The text comparison means a saved id must be written exactly as SubItems(1) shows
            ' it, so " 27" with a leading space would not tick "27".
            For b As Integer = 0 To arrayId.Length - 1
                For a As Integer = 0 To lstCustom.Items.Count - 1
                    If arrayId(b) = lstCustom.Items.Item(a).SubItems(1).Text Then
                        lstCustom.Items.Item(a).Checked = True
                    End If
                Next
            Next
        End If
    End Sub

#End Region

#Region "Showing"

    ''' <summary>
    ''' Shows pnlCustom as a drop-down under cbo. It reads the form's ctrl field rather than the cbo
    ''' argument to decide whether to disable the main inputs, so callers set ctrl first, as
    ''' cboUser_SelectedIndexChanged does.
    ''' </summary>
    Private Sub showSelectCustom(ByVal cbo As ComboBox)
        pnlCustom.Visible = True
        ' In the shown caller, listCheck has already ticked the saved ids at this point, so the
        ' select-all box reflects them.
        checkCustomSelection()

        If ctrl.Name = "cboUser" Then
            uEnableControls(False, cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnUpload, btnClose)
        ElseIf ctrl.Name = "cboCourse" Then
            uEnableControls(False, cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnUpload, btnClose)
        End If

        pnlCustom.Focus()
        ' The combo's coordinates are offset by gbTop's position to place the panel just under the
        ' combo. For example, a cbo at (10, 20) with height 21 inside a gbTop at (12, 5) puts the
        ' panel at (22, 46).
        pnlCustom.Location = New Point(cbo.Left + gbTop.Left, cbo.Top + cbo.Height + gbTop.Top)
        pnlCustom.BringToFront()
    End Sub

    ''' <summary>
    ''' chkCustomSelectAll ends up checked only when the list has items and every item is ticked.
    ''' With an empty list the box is hidden and unchecked.
    ''' </summary>
    Private Sub checkCustomSelection()
        Dim check As Boolean = True

        For a As Integer = 0 To lstCustom.Items.Count - 1
            If lstCustom.Items.Item(a).Checked = False Then
                check = False
                Exit For
            End If
        Next

        chkCustomSelectAll.Visible = True
        If lstCustom.Items.Count = 0 Then
            check = False
            chkCustomSelectAll.Visible = False
        End If

        chkCustomSelectAll.Checked = check
    End Sub

#End Region

#Region "GetId"

    ''' <summary>
    ''' Reacts only when cboUser itself is the active control and a real choice is made, so index
    ''' changes from rebinding while another control is active do nothing. Any exception goes to
    ''' errorTrap instead of leaving the event handler.
    ''' </summary>
    Private Sub cboUser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboUser.SelectedIndexChanged
        Try
            If IsNothing(ActiveControl) = False Then
                If Me.ActiveControl.Name = "cboUser" AndAlso (cboUser.SelectedValue <> gCnstSelect And cboUser.SelectedValue <> Nothing) Then

                    ctrl = cboUser
                    If cboUser.SelectedValue = gCnstCustom Then
                        chkCustomSelectAll.Checked = False
                        ' listCheck runs before contentDelete is called with Staff, so it can
                        ' still read the saved Staff row to pre-tick the list.
                        listCheck(clscustomarray.Staff, cboUser)
                        showSelectCustom(cboUser)
                        cmbString = clscustomarray.Staff
                        clscustomarray.contentDelete(clscustomarray.Staff)
                        clscustomarray.contentDelete(clscustomarray.Course)
                        cboUser.Focus()
                    Else
                        ' On leaving custom mode, the old ticked ids are dropped, the panel is
                        ' hidden and the main inputs are enabled again.
                        If IsNothing(arrayId) = False Then
                            Array.Clear(arrayId, 0, arrayId.Length)
                        End If
                        pnlCustom.Visible = False
                        uEnableControls(False, btnCancel)
                        uEnableControls(True, cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnUpload, btnClose)

                        clscustomarray.contentDelete(clscustomarray.Staff)
                        clscustomarray.contentDelete(clscustomarray.Course)

                        ' getStaffId sets cboUser.Tag before the course list is refilled.
                        ' getCourseId runs after fillCourse so that it reads the refreshed course
                        ' items.
                        getStaffId()
                        fillCourse()
                        getCourseId()
                    End If

                End If
            End If

        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Turns the cboUser choice into Tag text for the SQL filters. For all users it joins the Id
    ''' column of items 1 to the end with ", ", so Ids 5, 8 and 12 give "5, 8, 12". If there are no
    ''' items after index 0, the Tag stays "". Custom mode uses customUserId as it stands, and a
    ''' single user stores its SelectedValue.
    ''' </summary>
    Private Sub getStaffId()
        cboUser.Tag = ""
        If cboUser.SelectedValue = gCnstAll Then
            For a As Integer = 1 To cboUser.Items.Count - 1
                If a = 1 Then
                    Dim cboItem As DataRowView = cboUser.Items(a)
                    cboUser.Tag = cboItem("Id").ToString
                Else
                    Dim cboItem As DataRowView = cboUser.Items(a)
                    cboUser.Tag += ", " & cboItem("Id").ToString
                End If

            Next
        ElseIf cboUser.SelectedValue = gCnstCustom Then
            cboUser.Tag = customUserId
        Else
            cboUser.Tag = cboUser.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' Works like getStaffId but for cboCourse, and in the custom case it reads customCourseId.
    ''' </summary>
    Private Sub getCourseId()
        cboCourse.Tag = ""
        If cboCourse.SelectedValue = gCnstAll Then
            For a As Integer = 1 To cboCourse.Items.Count - 1
                If a = 1 Then
                    Dim cboItem As DataRowView = cboCourse.Items(a)
                    cboCourse.Tag = cboItem("Id").ToString
                Else
                    Dim cboItem As DataRowView = cboCourse.Items(a)
                    cboCourse.Tag += ", " & cboItem("Id").ToString
                End If
            Next
        ElseIf cboCourse.SelectedValue = gCnstCustom Then
            cboCourse.Tag = customCourseId

        Else
            cboCourse.Tag = cboCourse.SelectedValue
        End If
    End Sub

#End Region

#Region "Custom"


    ''' <summary>
    ''' Gathers the ids of ticked lstCustom items into checkedIds, in list order. Index ends as the
    ''' count of ticked items, and the slots from Index to the end stay zero, so readers should use
    ''' only 0 to Index-1. With an empty list, ReDim with an upper bound of -1 gives a zero-length
    ''' array.
    ''' </summary>
    Private Sub collectCheckedIds()
        ' checkedIds is first sized to the list, so every checked item has a slot.
        ReDim checkedIds(lstCustom.Items.Count - 1)
        Array.Clear(checkedIds, 0, checkedIds.Length)
        Index = 0
        For a As Integer = 0 To lstCustom.Items.Count - 1
            If lstCustom.Items.Item(a).Checked = True Then
                ' The text is converted to Integer on assignment, so non-numeric text throws. For
                ' example, checked items "14" and "27" give checkedIds(0)=14, checkedIds(1)=27 and
                ' Index=2.
                checkedIds(Index) = lstCustom.Items.Item(a).SubItems(1).Text
                Index += 1
            End If
        Next
    End Sub


#End Region

End Class
