' Fills a cascade of filter combo boxes (part, assessment, term, trial), each narrowed by the
' selections above it, by building SQL FROM/WHERE fragments and passing them to ucboFillBySort
' against conSchool. Each fill method unbinds and clears its own combo and then calls the next
' one, so calling fillPart rebuilds the whole chain down to fillTrial. Selections are compared
' against the sentinel values gCnstAll, gCnstCustom and gCnstSelect; for All and Custom, the ID
' set is read from the combo's Tag and spliced into an IN (...) list. Changing the course either
' opens a custom checklist, which listCheck builds and pre-checks from stored IDs in
' clscustomarray, or refreshes the ID lists and reruns the chain.
Partial Public Class frmUASUploadExams
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a user filter fragment first, then adds a course condition to it, and fills cboPart
    ''' with distinct parts sorted on PartOrder before cascading to fillAssessment.
    ''' </summary>
    Private Sub fillPart()
        ' The DataSource must be detached before Items.Clear, because WinForms throws if the Items
        ' collection of a data-bound ComboBox is modified.
        cboPart.DataSource = Nothing
        cboPart.Items.Clear()
        Dim LJoinString As String = ""
        ' For All users, getStaffId runs before cboUser.Tag is read, so whatever ID list it leaves
        ' in Tag is what feeds the IN clause.
        If cboUser.SelectedValue = gCnstAll Then
            getStaffId()
            ' Parts are reached through course parts and course subjects, with left joins to both
            ' user power tables. A part qualifies only if IsInsertedeSSOnline is set and the user
            ' appears in either power table. For example, a Tag of "3,7" produces "IN (3,7)" on
            ' both sides of the OR.
            LJoinString = "(USAPartMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) LEFT JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) ON USAPartMaster.PartId = USACoursePart.PartId) LEFT JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId  WHERE USAPartMaster.IsInsertedeSSOnline Is Not Null AND (((USAUserPower.UserId) IN (" & Me.cboUser.Tag & ")) OR ((USAUserPowerSubSubject.UserId) IN (" & Me.cboUser.Tag & ")))"
        ElseIf cboUser.SelectedValue = gCnstCustom Then
            ' Custom uses the same text as All but does not call getStaffId, so cboUser.Tag must
            ' already hold the custom user list.
            LJoinString = "(USAPartMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) LEFT JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) ON USAPartMaster.PartId = USACoursePart.PartId) LEFT JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId  WHERE USAPartMaster.IsInsertedeSSOnline Is Not Null AND (((USAUserPower.UserId) IN (" & Me.cboUser.Tag & ")) OR ((USAUserPowerSubSubject.UserId) IN (" & Me.cboUser.Tag & ")))"
        Else
            ' For a single user, the selected value is compared with = instead of IN.
            LJoinString = "(USAPartMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) LEFT JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) ON USAPartMaster.PartId = USACoursePart.PartId) LEFT JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId  WHERE USAPartMaster.IsInsertedeSSOnline Is Not Null AND (((USAUserPower.UserId) =" & Me.cboUser.SelectedValue & ") OR ((USAUserPowerSubSubject.UserId) =" & Me.cboUser.SelectedValue & "))"
        End If
        If cboCourse.SelectedValue = gCnstAll Then 'ALL
            ' listCheck also starts at index 2, which treats the first two items as non-course
            ' entries. A count above 2 therefore means at least one real course is listed.
            If Me.cboCourse.Items.Count > 2 Then
                getCourseId()
                ucboFillBySort("DISTINCT USAPartMaster.PartId", "USAPartMaster.PartName", LJoinString + " AND USACoursePart.CourseId IN (" & Me.cboCourse.Tag & ")", Me.cboPart, conSchool, False, False, True, False, False, "2", "Asc", "PartOrder", Nothing)
            Else
                ' With no real courses, the query falls back to the three fixed part IDs and does
                ' not use LJoinString, so no user filter applies on this path.
                ucboFillBySort("DISTINCT USAPartMaster.PartId", "USAPartMaster.PartName", "USAPartMaster INNER JOIN USACoursePart ON USAPartMaster.PartId = USACoursePart.PartId WHERE USAPartMaster.PartId In (" & gcnstPart1Id & "," & gcnstPart2Id & "," & gcnstPart3Id & ") AND USAPartMaster.IsInsertedeSSOnline Is Not Null", Me.cboPart, conSchool, False, False, True, False, False, "2", "Asc", "PartOrder", Nothing)
            End If

        ElseIf cboCourse.SelectedValue = gCnstCustom Then 'SELECTED
            ' For Custom courses, the Tag list is appended to the user fragment with AND.
            ucboFillBySort("DISTINCT USAPartMaster.PartId", "USAPartMaster.PartName", LJoinString + " AND USACoursePart.CourseId IN (" & Me.cboCourse.Tag & ")", Me.cboPart, conSchool, False, False, True, False, False, "2", "Asc", "PartOrder", Nothing)
        Else
            ' For a single course, an equality test on CourseId is appended to the user fragment.
            ucboFillBySort("DISTINCT USAPartMaster.PartId", "USAPartMaster.PartName", LJoinString + " AND USACoursePart.CourseId=" & Me.cboCourse.SelectedValue & "", Me.cboPart, conSchool, False, False, True, False, False, "2", "Asc", "PartOrder", Nothing)
        End If
        ' The assessment list depends on the part that was just chosen, so it is rebuilt here.
        fillAssessment()
    End Sub


    ''' <summary>
    ''' Lists assessments attached to course subjects under the chosen part, restricted by course in
    ''' the same three ways as fillPart.
    ''' </summary>
    Private Sub fillAssessment()
        cboAssessment.DataSource = Nothing
        cboAssessment.Items.Clear()
        ' WHERE 1=2 returns no rows, so cboAssessment is rebound with no assessments while no part
        ' is chosen.
        If cboPart.SelectedValue = gCnstSelect Then 'None
            ucboFillBySort("USAAssessmentMaster.AssessmentId", "AssessmentShort", "USAAssessmentMaster WHERE 1=2", Me.cboAssessment, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
        Else
            ' Apart from the single-course case, the course filter comes from cboCourse.Tag as an
            ' IN list.
            If Me.cboCourse.SelectedValue <> gCnstAll Then
                If Me.cboCourse.SelectedValue = gCnstCustom Then 'SELECTED
                    ucboFillBySort("DISTINCT USAAssessmentMaster.AssessmentId", "AssessmentShort", " USAAssessmentMaster INNER JOIN (USACoursePart INNER JOIN (USACourseSubject INNER JOIN USACourseSubjectAssessment On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) On USAAssessmentMaster.AssessmentId = USACourseSubjectAssessment.AssessmentId where USACoursePart.CourseId IN (" & Me.cboCourse.Tag & ") AND USACoursePart.PartId=" & Me.cboPart.SelectedValue, cboAssessment, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
                Else
                    ucboFillBySort("DISTINCT USAAssessmentMaster.AssessmentId", "AssessmentShort", " USAAssessmentMaster INNER JOIN (USACoursePart INNER JOIN (USACourseSubject INNER JOIN USACourseSubjectAssessment On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) On USAAssessmentMaster.AssessmentId = USACourseSubjectAssessment.AssessmentId where USACoursePart.CourseId=" & Me.cboCourse.SelectedValue & " AND USACoursePart.PartId=" & Me.cboPart.SelectedValue, cboAssessment, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
                End If
            Else
                ' The All case reads the same Tag list as Custom but has no Items.Count check, so
                ' it uses whatever getCourseId last left in the Tag.
                ucboFillBySort("DISTINCT USAAssessmentMaster.AssessmentId", "AssessmentShort", " USAAssessmentMaster INNER JOIN (USACoursePart INNER JOIN (USACourseSubject INNER JOIN USACourseSubjectAssessment On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) On USAAssessmentMaster.AssessmentId = USACourseSubjectAssessment.AssessmentId where USACoursePart.CourseId IN (" & Me.cboCourse.Tag & ") AND USACoursePart.PartId=" & Me.cboPart.SelectedValue, cboAssessment, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            End If
        End If
        ' Terms depend on the assessment, so the chain continues here.
        fillTerm()
    End Sub
    'If You want to get exams that exists IN Trial Result 'Select just Term That Exists IN Trial Result
    Private Sub fillTerm()
        cboTerm.DataSource = Nothing
        cboTerm.Items.Clear()
        ' Terms are only listed when a row exists in USACourseSubjectTrial for them, through the
        ' inner join. The query filters on assessment and course, while the part selection only
        ' decides whether this branch runs.
        If Me.cboCourse.SelectedValue <> gCnstAll And Me.cboAssessment.SelectedValue <> gCnstSelect And cboPart.SelectedValue <> gCnstSelect Then
            If Me.cboCourse.SelectedValue = gCnstCustom Then 'SELECTED
                ' The IN list from cboCourse.Tag covers several custom courses at once. DISTINCT
                ' collapses terms shared by them into one row.
                ucboFillBySort("DISTINCT USATermMaster.TermId", "USATermMaster.TermName", "USACoursePart INNER JOIN (USACourseSubject INNER JOIN (USACourseSubjectAssessment INNER JOIN (USATermMaster INNER JOIN USACourseSubjectTrial ON USATermMaster.TermId = USACourseSubjectTrial.TermId) ON USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) ON USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId Where  USACourseSubjectAssessment.AssessmentId=" & Me.cboAssessment.SelectedValue & " and " + "USACoursePart.CourseId IN (" & Me.cboCourse.Tag & ")", cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            Else
                ucboFillBySort("DISTINCT USATermMaster.TermId", "USATermMaster.TermName", "USACoursePart INNER JOIN (USACourseSubject INNER JOIN (USACourseSubjectAssessment INNER JOIN (USATermMaster INNER JOIN USACourseSubjectTrial ON USATermMaster.TermId = USACourseSubjectTrial.TermId) ON USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) ON USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId Where  USACourseSubjectAssessment.AssessmentId=" & Me.cboAssessment.SelectedValue & " and " + "USACoursePart.CourseId=" & Me.cboCourse.SelectedValue, cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            End If
        ElseIf Me.cboCourse.SelectedValue = gCnstAll Then
            ' When all courses are chosen, only the assessment restricts the terms, and no part or
            ' course condition is added.
            ucboFillBySort("DISTINCT USATermMaster.TermId", "USATermMaster.TermName", "USACoursePart INNER JOIN (USACourseSubject INNER JOIN (USACourseSubjectAssessment INNER JOIN (USATermMaster INNER JOIN USACourseSubjectTrial ON USATermMaster.TermId = USACourseSubjectTrial.TermId) ON USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) ON USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId Where  USACourseSubjectAssessment.AssessmentId=" & Me.cboAssessment.SelectedValue & "", cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
        Else
            ' This is an empty fallback using WHERE 1=2, and it is the only term query here that
            ' sorts on TermOrder.
            ucboFillBySort("DISTINCT USATermMaster.TermId", "USATermMaster.TermName", "USATermMaster INNER JOIN USACourseSubjectTrial On USATermMaster.TermId = USACourseSubjectTrial.TermId Where 1=2", cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "USATermMaster.TermOrder", Nothing)
        End If
        ' Trials are rebuilt last, because they depend on course, part, assessment and term
        ' together.
        fillTrial()
    End Sub

    Private Sub fillTrial()
        cboTrial.DataSource = Nothing
        cboTrial.Items.Clear()
        ' A trial list needs a specific or custom course, a chosen assessment and a chosen term.
        ' The part value is then added as a further condition.
        If Me.cboCourse.SelectedValue <> gCnstAll And Me.cboAssessment.SelectedValue <> gCnstSelect And Me.cboTerm.SelectedValue <> gCnstSelect Then
            If Me.cboCourse.SelectedValue = gCnstCustom Then 'SELECTED
                ' A trial is included when it has a USACourseSubjectTrial row matching the
                ' assessment, term and part within any of the Tag courses.
                ucboFillBySort("DISTINCT USACourseSubjectTrial.TrialId", "USATrialMaster.TrialName", "USATrialMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) INNER JOIN (USACourseSubjectAssessment INNER JOIN USACourseSubjectTrial On USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USATrialMaster.TrialId = USACourseSubjectTrial.TrialId WHERE USACoursePart.CourseId IN (" & Me.cboCourse.Tag & ")  And USACourseSubjectAssessment.AssessmentId=" & Me.cboAssessment.SelectedValue & " And USACourseSubjectTrial.TermId=" & Me.cboTerm.SelectedValue & " AND USACoursePart.PartId=" & Me.cboPart.SelectedValue, cboTrial, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            Else
                ucboFillBySort("DISTINCT USACourseSubjectTrial.TrialId", "USATrialMaster.TrialName", "USATrialMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) INNER JOIN (USACourseSubjectAssessment INNER JOIN USACourseSubjectTrial On USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USATrialMaster.TrialId = USACourseSubjectTrial.TrialId WHERE USACoursePart.CourseId=" & Me.cboCourse.SelectedValue & " And USACourseSubjectAssessment.AssessmentId=" & Me.cboAssessment.SelectedValue & " And USACourseSubjectTrial.TermId=" & Me.cboTerm.SelectedValue & " AND USACoursePart.PartId=" & Me.cboPart.SelectedValue, cboTrial, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            End If
        ElseIf Me.cboCourse.SelectedValue = gCnstAll And Me.cboPart.SelectedValue <> gCnstAll Then
            ucboFillBySort("DISTINCT USACourseSubjectTrial.TrialId", "USATrialMaster.TrialName", "USATrialMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) INNER JOIN (USACourseSubjectAssessment INNER JOIN USACourseSubjectTrial On USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USATrialMaster.TrialId = USACourseSubjectTrial.TrialId WHERE USACourseSubjectAssessment.AssessmentId=" & Me.cboAssessment.SelectedValue & " And USACourseSubjectTrial.TermId=" & Me.cboTerm.SelectedValue & " AND USACoursePart.PartId=" & Me.cboPart.SelectedValue, cboTrial, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
        Else
            ' Any other combination leaves cboTrial with no rows, through WHERE 1=2.
            ucboFillBySort("DISTINCT USACourseSubjectTrial.TrialId", "USATrialMaster.TrialName", "USATrialMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject On USACoursePart.CoursePartId = USACourseSubject.CoursePartId) INNER JOIN (USACourseSubjectAssessment INNER JOIN USACourseSubjectTrial On USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) On USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) On USATrialMaster.TrialId = USACourseSubjectTrial.TrialId WHERE 1=2", cboTrial, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
        End If

    End Sub


    ''' <summary>
    ''' The handler only acts when cboCourse is the ActiveControl. Rebinding or changing the
    ''' selection from code while another control has focus therefore does not re-enter it.
    ''' </summary>
    Private Sub cboCourse_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCourse.SelectedIndexChanged
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboCourse" Then
                    ' The Select sentinel and an empty selection are ignored.
                    If cboCourse.SelectedValue <> gCnstSelect And cboCourse.SelectedValue <> Nothing Then
                        ' ctrl holds the combo that the custom panel is working on, so later panel
                        ' handling knows which list it belongs to.
                        ctrl = Me.cboCourse
                        If cboCourse.SelectedValue = gCnstCustom Then
                            Me.chkCustomSelectAll.Checked = False
                            ' listCheck reads the stored Course IDs from dsCustom to pre-check
                            ' items. It must run before contentDelete removes those IDs, or
                            ' nothing would be checked.
                            listCheck(clscustomarray.Course, Me.cboCourse)
                            showSelectCustom(Me.cboCourse)
                            ' cmbString keeps the clscustomarray key for Course after the stored
                            ' content is deleted.
                            cmbString = clscustomarray.Course
                            clscustomarray.contentDelete(clscustomarray.Course)
                            Me.cboCourse.Focus()
                        Else
                            ' A normal course choice drops any pending custom IDs and hides the
                            ' custom panel.
                            If Not IsNothing(arrayId) Then Array.Clear(arrayId, 0, arrayId.Length)
                            pnlCustom.Visible = False
                            ' This re-enables the filter combos and the refresh, upload and close
                            ' buttons.
                            uEnableControls(True, Me.cboUser, Me.cboCourse, Me.cboPart, Me.cboAssessment, Me.cboTerm, Me.cboTrial, Me.btnRefresh, Me.btnUpload, Me.btnClose)
                            clscustomarray.contentDelete(clscustomarray.Course)
                            ' Staff and course ID lists are refreshed before filling, because the
                            ' All and Custom queries read them from the combos' Tag.
                            getStaffId()
                            getCourseId()
                            ' fillPart already cascades through fillAssessment, fillTerm and
                            ' fillTrial. The calls after it rebuild those combos again from the
                            ' selections the first pass produced.
                            fillPart()
                            fillAssessment()
                            fillTerm()
                            fillTrial()
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            ' Any exception in this handler is reported through errorTrap with the tag "Item"
            ' instead of being propagated.
            errorTrap(ex.Message, "Item")
        End Try
    End Sub


    ''' <summary>
    ''' Fills lstCustom with the rows of cboUser or cboCourse and checks those whose ID appears in
    ''' the comma-separated list stored under Name in dsCustom. Any other combo leaves the list
    ''' empty, but the stored IDs are still loaded into arrayId.
    ''' </summary>
    Private Sub listCheck(ByVal Name As String, ByVal cbo As ComboBox)
        ' Array.Clear blanks the elements but keeps the array's length. The array is only replaced
        ' if a matching row is found below.
        If Not IsNothing(arrayId) Then Array.Clear(arrayId, 0, arrayId.Length)
        lstCustom.Items.Clear()
        If cbo.Name = cboUser.Name Then
            ' Rows start at index 2, skipping the first two items. Columns 0 and 1 of each row go
            ' into SubItems 1 and 2, leaving SubItems 0, the item's own text, empty.
            For iRow = 2 To cbo.Items.Count - 1
                Dim item As New ListViewItem
                item.SubItems.Add(cbo.Items(iRow)(0))
                item.SubItems.Add(cbo.Items(iRow)(1))
                lstCustom.Items.Add(item)
            Next
        ElseIf cbo.Name = cboCourse.Name Then
            For iRow = 2 To cbo.Items.Count - 1
                Dim item As New ListViewItem
                item.SubItems.Add(cbo.Items(iRow)(0))
                item.SubItems.Add(cbo.Items(iRow)(1))
                lstCustom.Items.Add(item)
            Next
        End If

        ' If several rows carry the same Name, the last one wins, because each match overwrites
        ' arrayId.
        For i As Integer = 0 To clscustomarray.dsCustom.Tables(0).Rows.Count - 1
            If clscustomarray.dsCustom.Tables(0).Rows(i).Item("Name") = Name Then
                ' For example, an Id value of "4,9" becomes {"4","9"}.
                arrayId = Split(clscustomarray.dsCustom.Tables(0).Rows(i).Item("Id"), ",")
            End If
        Next
        If Not IsNothing(arrayId) Then
            For k As Integer = 0 To arrayId.Length - 1
                For h As Integer = 0 To lstCustom.Items.Count - 1
                    ' The comparison is on SubItems(1), which holds column 0 of the combo row.
                    ' Using the example above, the rows whose first column is 4 or 9 end up
                    ' checked.
                    If arrayId(k) = lstCustom.Items(h).SubItems(1).Text Then
                        lstCustom.Items(h).Checked = True

                    End If
                Next h
            Next k
        End If
    End Sub

End Class
