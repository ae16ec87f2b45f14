' Drives a marks-download screen: cascading part, assessment, term and trial combo boxes, a
' checklist panel for choosing custom staff or course sets, and the download itself. The custom
' panel shares form-level state. collectCheckedIds fills checkedIds and Index, customAdd turns
' them into a stored IN condition in clscustomarray.dsCustom, and cmbString and ctrl say which
' kind of list and which combo box the panel serves. A download runs in order: validate the
' settings and selections, gather pending upload ids from the local tables, fetch marks online
' through UploadData, read them inside a transaction, and commit only when the online confirmation
' reports synchronisation.
Imports telviLioOnline
Imports System.Data.OleDb
Imports System.IO

Partial Public Class frmUASDownloadMarks
    Inherits System.Windows.Forms.Form

#Region "Class Level variables"

#End Region

#Region "Form Control"


#End Region


#Region "Class Level Functions"
    ''' <summary>
    ''' [Event] Handle Part Change
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cboPart_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPart.SelectedIndexChanged

        ' The work runs only while cboPart is the active control, so changes that reach the combo
        ' while focus is elsewhere do not cascade. Any exception is shown through errorTrap and
        ' not rethrown.
        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboPart" Then
                    If Not cboPart.SelectedValue = Nothing Then
                        ' The dependent lists are refilled from the top down, so each child list
                        ' is rebuilt after its parent has changed.
                        fillAssessment()
                        fillTerm()
                        fillTrial()
                        cboPart.Focus()
                    Else

                    End If
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try

    End Sub

    ''' <summary>
    ''' [Event] Handle Assessment Change
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cboAssessment_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboAssessment.SelectedIndexChanged

        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboAssessment" Then
                    If Not cboAssessment.SelectedValue = Nothing Then
                        ' existTerm checks the new assessment against the stored term and trial
                        ' rows, and refills the term list when they do not match.
                        existTerm()
                        cboAssessment.Focus()
                    Else

                    End If
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Reloads every course-subject assessment and trial row, then filters in memory. If no row has
    ''' the selected assessment and term, or none also has the selected trial, the term list is
    ''' refilled. Example: assessment 3, term 2 and trial 5, against stored rows with only (3,2,4).
    ''' The first filter finds a row, the second finds none, so fillTerm runs. The selected values
    ''' are pasted into the filter text, so they must be numeric. A Nothing value concatenates as
    ''' empty text, which leaves an invalid expression and an exception for the calling handler to
    ''' catch.
    ''' </summary>
    Private Sub existTerm()

        Dim dttable As New DataTable

        dttable = getSubjectDetails()
        Dim empRows() As DataRow

        'Fetch the table with selected subjecct
        empRows = dttable.Select(" AssessmentId=" & cboAssessment.SelectedValue & " AND TermId=" & cboTerm.SelectedValue)

        'if term is alredy entered
        If empRows.Count > 0 Then
            ' Narrows the same filter by trial. A match here leaves the term list as it is.
            empRows = dttable.Select(" AssessmentId=" & cboAssessment.SelectedValue & " AND TermId=" & cboTerm.SelectedValue & " AND TrialId=" & cboTrial.SelectedValue)
            If empRows.Count > 0 Then

            Else
                'Fill Terms
                Call fillTerm()
            End If

        Else
            'If there is no terms fill the termss
            Call fillTerm()

        End If

    End Sub


    ''' <summary>
    ''' Uses the same active-control guard as the other combo handlers, then lets existTrial decide
    ''' how to refresh the trial list.
    ''' </summary>
    Private Sub cboTerm_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTerm.SelectedIndexChanged

        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboTerm" Then
                    If Not cboTerm.SelectedValue = Nothing Then
                        existTrial()
                        cboTerm.Focus()
                    Else

                    End If
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try

    End Sub


    ''' <summary>
    ''' The join gives one row per trial of each course-subject assessment. There is no WHERE
    ''' clause, so callers filter the full table themselves. The result is also stored in the
    ''' form-level dt before it is returned.
    ''' </summary>
    Private Function getSubjectDetails() As DataTable

        Dim strSQL As String = ""

        strSQL = "SELECT USACourseSubjectAssessment.CourseSubjectAssessmentId, CourseSubjectId, AssessmentId, TermId, TrialId, MaxMark, CourseSubjectTrialId FROM  USACourseSubjectAssessment" &
        " INNER JOIN USACourseSubjectTrial ON USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId "

        dt = getDataTable(strSQL, conSchool, Nothing)
        Return dt

    End Function


    ''' <summary>
    ''' Filters the stored rows by assessment, term and trial. Every path reaches the fillTrial call
    ''' at the end, so the trial list is refreshed whether or not a matching row exists.
    ''' </summary>
    Private Sub existTrial()
        Dim dttable As New DataTable
        dttable = getSubjectDetails()
        Dim empRows() As DataRow

        'Fetch the table with selected subjecct
        empRows = dttable.Select(" AssessmentId=" & cboAssessment.SelectedValue & " AND TermId=" & cboTerm.SelectedValue & " AND TrialId=" & cboTrial.SelectedValue)

        'If trial already select
        If empRows.Count <= 0 Then
            Call fillTrial()
        Else

        End If

        Call fillTrial()
    End Sub

    ''' <summary>
    ''' [Event] Item Lod OK Button Click Function
    ''' </summary>
    ''' <remarks></remarks> 
    Private Sub btnCustomOK_Click(sender As Object, e As EventArgs) Handles btnCustomOK.Click

        ' collectCheckedIds must run first, because Index and checkedIds decide which branch
        ' follows. cmbString picks the staff or course entry to change.
        Try
            Call collectCheckedIds()
            ' With at least one item ticked, the stored entry for this kind is cleared before the
            ' new IN condition is added. The id getter then rereads it for filtering.
            If Index > 0 Then

                'Get Values From Item Lod
                If cmbString = clscustomarray.Staff Then
                    'Clear Staff Details from Custom Class
                    Call clscustomarray.contentDelete(clscustomarray.Staff)

                    'Add Staff Details from Custom Class
                    Call customAdd(clscustomarray.Staff, checkedIds)

                    'Get Class Details for PassValue and Filter
                    Call getStaffId()
                ElseIf cmbString = clscustomarray.Course Then

                    ' Course mirrors the staff branch: clear the stored entry, store the new list,
                    ' then refresh the course ids.
                    Call clscustomarray.contentDelete(clscustomarray.Course)

                    Call customAdd(clscustomarray.Course, checkedIds)

                    Call getCourseId()

                End If
            Else
                'Clear combobox
                ctrl.SelectedValue = gCnstAll

                'Check Values From Item Lod
                If cmbString = clscustomarray.Staff Then

                    ' Nothing was ticked, so the combo box has already been reset to the "all"
                    ' value and the stored entry is dropped before the ids are reread.
                    Call clscustomarray.contentDelete(clscustomarray.Staff)

                    'Get Class Details for PassValue and Filter
                    Call getStaffId()

                ElseIf cmbString = clscustomarray.Course Then
                    Call clscustomarray.contentDelete(clscustomarray.Course)

                    'Get Class Details for PassValue and Filter
                    Call getCourseId()

                End If
            End If

            ' Select-all overrides the above. It records status 1, shows the custom value in the
            ' combo box, and rereads the ids for that value.
            If chkCustomSelectAll.Checked Then
                chkCustomSelectAllStatus = 1
                ctrl.SelectedValue = gCnstCustom

                If cmbString = clscustomarray.Staff Then
                    'Get Class Details for PassValue and Filter
                    getStaffId()
                ElseIf cmbString = clscustomarray.Course Then

                    'Get Course Details for PassValue and Filter
                    Call getCourseId()
                End If
            Else
                chkCustomSelectAllStatus = 0
            End If

            ' The panel is closed and the main controls are re-enabled. Both combo-box names lead
            ' to the same uEnableControls call.
            ctrl.Focus()
            pnlCustom.Visible = False
            If ctrl.Name = "cboUser" Then
                Call uEnableControls(True, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnDownload, btnRefresh)
            ElseIf ctrl.Name = "cboCourse" Then
                Call uEnableControls(True, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnDownload, btnRefresh)

            End If

        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try

    End Sub

    ''' <summary>
    ''' Custom OK Button Function Contents
    ''' </summary>
    ''' <remarks></remarks>

    Private Sub collectCheckedIds()

        ' checkedIds is first sized to hold as many slots as lstCustom has items.
        ReDim checkedIds(lstCustom.Items.Count - 1)
        ' Unused slots stay zero. Only the first Index entries are meaningful to customAdd.
        Array.Clear(checkedIds, 0, checkedIds.Length)

        ' Index counts the ticked items and packs their ids at the front. Example: five items with
        ' the second and fourth ticked give checkedIds = {id2, id4, 0, 0, 0} and Index = 2.
        Index = 0

        'Check User Value
        For i = 0 To lstCustom.Items.Count - 1
            If lstCustom.Items(i).Checked = True Then
                ' The second column of each list item holds the id that is stored.
                checkedIds(Index) = lstCustom.Items(i).SubItems(1).Text
                Index = Index + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Item Lod Add Function
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub customAdd(Name As String, value() As Integer)

        ' Joins the first Index values with commas and builds a condition of the form "<Name>
        ' IN(4,9) ". It appends one row to the first table of dsCustom holding Name, Condition and
        ' the joined Id list. When cmbString is neither staff nor course, no condition text or Id
        ' is built, and the added row gets only its Name.
        Dim SelectSTRING As String
        Dim cNewRow As Integer
        clscustomarray.dsCustom.AcceptChanges()
        ''''SQl Id
        If cmbString = clscustomarray.Staff Then
            For i = 0 To Index - 1
                If i = 0 Then
                    ' The first id starts the list, and each later id is appended after a comma.
                    customUserId = value(i)
                Else
                    customUserId = customUserId & "," & value(i)
                End If
            Next
            SelectSTRING = Name & " IN" & "(" & customUserId & ") "


        ElseIf cmbString = clscustomarray.Course Then

            For i = 0 To Index - 1
                If i = 0 Then
                    customCourseId = value(i)
                Else
                    customCourseId = customCourseId & "," & value(i)
                End If
            Next
            SelectSTRING = Name & " IN" & "(" & customCourseId & ") "

        End If

        ''''SQL Condition
        cNewRow = clscustomarray.dsCustom.Tables(0).Rows.Count
        ' cNewRow was read before the add, so it is the index of the new, empty row that the next
        ' lines fill.
        clscustomarray.dsCustom.Tables(0).Rows.Add()
        clscustomarray.dsCustom.Tables(0).Rows(cNewRow).Item("Name") = Name
        clscustomarray.dsCustom.Tables(0).Rows(cNewRow).Item("Condition") = SelectSTRING
        If cmbString = clscustomarray.Staff Then
            clscustomarray.dsCustom.Tables(0).Rows(cNewRow).Item("Id") = customUserId
        ElseIf cmbString = clscustomarray.Course Then
            clscustomarray.dsCustom.Tables(0).Rows(cNewRow).Item("Id") = customCourseId
        End If
    End Sub

    ''' <summary>
    ''' Cancel Button Click Event
    ''' </summary>
    ''' <remarks></remarks>

    Private Sub btnCustomCancel_Click(sender As Object, e As EventArgs) Handles btnCustomCancel.Click
        ' chkFlag stays 0 unless some stored row's first column equals cmbString, which means a
        ' custom selection already exists for this kind.
        Dim chkFlag As Integer
        pnlCustom.Visible = False
        Call uEnableControls(True, cboUser, cboCourse, cboPart, cboAssessment, cboTerm, cboTrial, btnDownload, btnRefresh)

        If clscustomarray.dsCustom.Tables(0).Rows.Count > 0 Then
            For i = 0 To clscustomarray.dsCustom.Tables(0).Rows.Count - 1
                If clscustomarray.dsCustom.Tables(0).Rows(i).Item(0) = cmbString Then
                    chkFlag = 1
                End If
            Next
        End If

        ' With no stored selection, the combo box goes back to the "all" value. A stale entry is
        ' removed only if the combo box has no selected index.
        If chkFlag = 0 Then
            ctrl.Focus()

            If cmbString = clscustomarray.Staff Then

                If ctrl.SelectedIndex = -1 Then
                    Call clscustomarray.contentDelete(clscustomarray.Staff)
                End If
            ElseIf cmbString = clscustomarray.Course Then

                If ctrl.SelectedIndex = -1 Then
                    Call clscustomarray.contentDelete(clscustomarray.Course)

                End If
            End If
            ctrl.SelectedValue = gCnstAll
        End If
        ' Select-all is cleared on every cancel, so the next open of the panel starts unticked.
        chkCustomSelectAll.Checked = False
    End Sub

    ''' <summary>
    ''' Item Lod chkSelectAll Click Event
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub chkCustomSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkCustomSelectAll.CheckedChanged
        ' chkLod works as a one-shot suppressor. When it is nonzero, this change leaves the list
        ' items alone. It is reset to 0 afterwards, so only one change is skipped.
        Try
            Dim i As Integer
            If chkLod = 0 Then
                If chkCustomSelectAll.Checked Then


                    For i = 0 To lstCustom.Items.Count - 1
                        lstCustom.Items(i).Checked = True
                    Next

                Else

                    For i = 0 To lstCustom.Items.Count - 1

                        lstCustom.Items(i).Checked = False
                    Next
                End If

            End If
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub


#End Region

#Region "Control Events"
    ''' <summary>
    ''' [Event] Form Close Using Close Button
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click

        Try
            Cursor = Cursors.WaitCursor
            Me.Close()
            cboUser.Focus()
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try

    End Sub

    ''' <summary>
    ''' [Event] Form Refresh Using Refresh Button
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click

        Try
            Cursor = Cursors.WaitCursor
            refreshForm()
            Cursor = Cursors.Default

        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try

    End Sub

    ''' <summary>
    ''' After validation, the download runs at once when the stored authentication parameter equals
    ''' the expected value. Otherwise the login dialog is shown with this form's name. downLoad is
    ''' Public, so code outside this form can also start it.
    ''' </summary>
    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        Try
            Cursor = Cursors.WaitCursor
            If isValidDownload() Then
                strAction = "D"
                If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
                    frmUserLogin.strFormName = Me.Name
                    downLoad()
                Else

                    frmUserLogin.strFormName = Me.Name
                    frmUserLogin.BringToFront()
                    frmUserLogin.ShowDialog()
                End If

            End If
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try

    End Sub

    Public Sub downLoad()

        ' The folder path depends on the installation id. CreateDirectory does not fail when the
        ' folder already exists.
        downloadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\MARKS\"
        My.Computer.FileSystem.CreateDirectory(downloadFolder)
        ' Response fields are cleared so a message from an earlier run cannot be shown or tested
        ' again.
        strFileName = ""
        strOnlineResponse = ""
        Dim trn As OleDbTransaction = Nothing
        Try

            ' Validation is repeated because this public method can be reached without going
            ' through the button handler.
            If isValidDownload() = True Then
                Cursor = Cursors.WaitCursor

                If getUploadedIds() = True Then

                    btnDownload.Enabled = False

                    ' The transaction starts only after the online fetch succeeds. readMarks then
                    ' writes under it, so a failed read or confirmation can be undone as a whole.
                    If downloadMarks() = True Then

                        trn = conSchool.BeginTransaction
                        If readMarks(conSchool, trn) Then


                            ' A commit needs both a successful confirmDownload and "Synchronized"
                            ' in the online response. In any other case the transaction is rolled
                            ' back and the response text is shown.
                            If confirmDownload() = True Then
                                If strOnlineResponse.Contains("Synchronized") Then
                                    trn.Commit()
                                    updateMarkEntry(trn)
                                    uMsgI("Marks saved successfully")

                                Else
                                    trn.Rollback()
                                    uMsgI("Download Failed" & vbCrLf & strOnlineResponse)
                                End If
                            Else
                                trn.Rollback()
                                uMsgI("Download Failed" & vbCrLf & strOnlineResponse)
                            End If

                        Else
                            trn.Rollback()
                            uMsgI("No data to download")
                        End If
                        ' The parameter update and the timer start follow every outcome of
                        ' reading, but are skipped when the online fetch itself fails.
                        UpdateParams("z†‰‰|z‹")
                        startTimer()
                    Else

                        showFailedMessage(strOnlineResponse)

                    End If
                    pgBarMarks.Visible = False
                    btnDownload.Enabled = True
                Else
                    uMsgE("Exams or Marks Not Uploaded with Specific Criteria / Already Downloaded")
                    ' With nothing pending, the login form is closed and the button is re-enabled.
                    frmUserLogin.Close()
                    btnDownload.Enabled = True
                End If

                Cursor = Cursors.Default
                btnDownload.Enabled = True
            End If

        Catch ex As Exception
            ' The rollback sits in its own empty Try, so an error while rolling back is swallowed
            ' and the original message still reaches errorTrap.
            Cursor = Cursors.Default
            If trn IsNot Nothing Then
                Try
                    trn.Rollback()
                Catch
                End Try
            End If
            btnDownload.Enabled = True
            errorTrap(ex.Message, "Item")
        End Try

    End Sub

    ''' <summary>
    ''' Method for Valid condition to download marks
    ''' </summary>
    ''' <returns></returns>
    Private Function isValidDownload() As Boolean

        ' Checks run in a fixed order, from installation and online settings to part, assessment,
        ' term and trial. The first failure shows a message, focuses the offending combo box where
        ' there is one, and returns False.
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
            uMsgE("Set telviLio Bucket Name ")
            Return False
        ElseIf cboPart.SelectedValue = gCnstSelect Then
            uMsgE(" Select Part")
            cboPart.Focus()
            Return False
        ElseIf cboAssessment.SelectedValue = gCnstSelect Then
            uMsgE(" Select Assessment Type")
            cboAssessment.Focus()
            Return False
        ElseIf cboTerm.SelectedValue = gCnstSelect Then
            uMsgE(" Select Term")
            cboTerm.Focus()
            Return False
        ElseIf cboTrial.SelectedValue = gCnstSelect Then
            uMsgE(" Select Assessment")
            cboTrial.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Get Uploaded data based on User id and Course Id
    ''' </summary>
    ''' <returns></returns>
    Private Function getUploadedIds() As Boolean
        ' Builds the WHERE clause step by step. The staff ids from getStaffIds are always applied.
        ' The course filter is skipped for "all", uses the Tag list for "custom", and otherwise
        ' matches one id. Part, term and trial are added when they are not the select placeholder.
        ' Only rows that are not yet downloaded and whose upload is completed qualify.
        Dim strSQL, strWhere As String

        Dim dtTemp As New DataTable
        strWhere = ""
        gDataPath = getPath()


        getStaffIds()
        strWhere = " WHERE USAUploadMarkEntryeSSOnline.StaffId IN (" & strStaffIds & ")"

        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then
                strWhere = strWhere & " AND USACoursePart.CourseID IN (" & cboCourse.Tag & ")"
            Else
                strWhere = strWhere & " AND USACoursePart.CourseID =" & cboCourse.SelectedValue
            End If
        End If

        If cboPart.SelectedValue <> gCnstSelect Then
            strWhere = strWhere & " AND ((USACoursePart.PartId)= " & cboPart.SelectedValue & " )"
        End If

        If cboTerm.SelectedValue <> gCnstSelect Then
            strWhere = strWhere & " AND ((USAUploadMarkEntryeSSOnline.TermId)= " & cboTerm.SelectedValue & " )"
        End If

        If cboTrial.SelectedValue <> gCnstSelect Then
            strWhere = strWhere & " AND ((USAUploadMarkEntryeSSOnline.TrialId)= " & cboTrial.SelectedValue & " )"
        End If

        strWhere = strWhere & " AND  ((USAUploadMarkEntryeSSOnline.DownloadStatus)='N') AND ((USAUploadMarkEntryeSSOnline.UploadStatus)='COMPLETED')"


        strSQL =
            "SELECT USAUploadMarkEntryeSSOnline.UploadId 
                  FROM USACoursePart INNER JOIN (USACourseSubject INNER JOIN USAUploadMarkEntryeSSOnline ON USACourseSubject.CourseSubjectId = USAUploadMarkEntryeSSOnline.CourseSubjectId) ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId" & strWhere

        ' Each UploadId is prefixed with the installation id text and the results are joined by
        ' commas. Example: installation "X1" and UploadIds 5 and 12 give "X15,X112". An empty
        ' result returns False.
        dtTemp = getDataTable(strSQL, Nothing, Nothing)
        Dim i As Integer
        strUploadedIds = ""
        If dtTemp.Rows.Count > 0 Then
            For i = 0 To dtTemp.Rows.Count - 1
                If strUploadedIds = "" Then
                    strUploadedIds = txtInstllationId.Text & dtTemp.Rows(i).Item("UploadId").ToString
                Else
                    strUploadedIds = strUploadedIds & "," & txtInstllationId.Text & dtTemp.Rows(i).Item("UploadId").ToString
                End If
            Next
            Return True
        Else

            Return False
        End If
    End Function

    ''' <summary>
    ''' Fills UploadData with the school id read from the registry parameters, the installation,
    ''' academic year, storage settings, the marks action key, the "UAS" tabulation code and the
    ''' joined upload ids. The online response is copied into both strFileName and
    ''' strOnlineResponse.
    ''' </summary>
    Private Function downloadMarks() As Boolean
        Dim iResult As Integer
        Dim objUploadData As New UploadData
        objUploadData.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        objUploadData.installationId = txtInstllationId.Text
        objUploadData.academicYear = gAcademicYearDesc
        objUploadData.baseAddress = strBaseAddress
        objUploadData.bucketName = strBucketName
        objUploadData.fileActionKey = "DOWNLOAD_MARKS"
        objUploadData.tabulationTypeCode = "UAS"
        objUploadData.markUploadedId = strUploadedIds
        objUploadData.password = isAuthenticatedUser
        iResult = objUploadData.DownloadMarks()
        strFileName = objUploadData.onlineResponse
        strOnlineResponse = objUploadData.onlineResponse
        strResponseStatus = objUploadData.responseStatus
        objUploadData = Nothing
        ' A zero result from DownloadMarks means failure, and any other value means success.
        Return IIf(iResult = 0, False, True)

    End Function

#End Region



End Class
