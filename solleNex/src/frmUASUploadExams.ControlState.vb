' Supports the exam-upload form with filter building, keyboard shortcuts and upload-queue checks.
' getDivisionId turns the user and course combo selections into WHERE clauses and stores the
' matching division ids as a comma-separated list in strDivisionID. isEnableUpload reads queued
' rows whose JSON is generated and builds strUploadIds and strIdToUpdate, then calls getBatchId to
' set strBatchId. confirmUpload sends those values through UploadData.ConfirmMarkEntry. The key
' handlers set isKeyAll and then call isEnableRemove to set the cancel button's state.
Imports System.Data.OleDb
Imports System.IO.Compression
Imports System.Net
Imports telviLioOnline
Imports Newtonsoft.Json
Partial Public Class frmUASUploadExams
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds two parallel filters, one for USAUserPower and one for USAUserPowerSubSubject,
    ''' because the UNION query reads division ids from both tables and each branch needs its own
    ''' table-qualified UserId column. For gCnstAll or gCnstCustom the id list comes from the
    ''' combo's Tag; otherwise it comes from the single SelectedValue.
    ''' </summary>
    Private Sub getDivisionId()
        Dim tblAllDivision As New DataTable
        Dim intDivisionCount As Integer
        Dim strPowerFilter As String = ""
        Dim strSubSubjectPowerFilter As String = ""

        If cboUser.SelectedValue <> gCnstAll Then
            If cboUser.SelectedValue = gCnstCustom Then
                strPowerFilter = " USAUserPower.UserId IN (" & cboUser.Tag & ")"
            Else
                strPowerFilter = " USAUserPower.UserId = " & cboUser.SelectedValue & ""
            End If
        Else
            strPowerFilter = " USAUserPower.UserId IN (" & cboUser.Tag & ")"
        End If

        If cboUser.SelectedValue <> gCnstAll Then
            If cboUser.SelectedValue = gCnstCustom Then
                strSubSubjectPowerFilter = " USAUserPowerSubSubject.UserId IN (" & cboUser.Tag & ")"
            Else
                strSubSubjectPowerFilter = " USAUserPowerSubSubject.UserId = " & cboUser.SelectedValue & ""
            End If
        Else
            strSubSubjectPowerFilter = " USAUserPowerSubSubject.UserId IN (" & cboUser.Tag & ")"
        End If


        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then
                strPowerFilter = strPowerFilter & " AND USACoursePart.CourseID IN (" & cboCourse.Tag & ")"
            Else
                strPowerFilter = strPowerFilter & " AND USACoursePart.CourseID = " & cboCourse.SelectedValue & ""
            End If
        Else
            ' In the all-courses case getCourseId runs before cboCourse.Tag is read. Both this
            ' filter and the sub-subject filter below use whatever Tag holds after that call, so
            ' the second block depends on this call having already run.
            getCourseId()
            strPowerFilter = strPowerFilter & " AND USACoursePart.CourseID IN (" & cboCourse.Tag & ")"
        End If

        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then
                strSubSubjectPowerFilter = strSubSubjectPowerFilter & " AND USACoursePart.CourseID IN (" & cboCourse.Tag & ")"
            Else
                strSubSubjectPowerFilter = strSubSubjectPowerFilter & " AND USACoursePart.CourseID = " & cboCourse.SelectedValue & ""
            End If
        Else
            strSubSubjectPowerFilter = strSubSubjectPowerFilter & " AND USACoursePart.CourseID IN (" & cboCourse.Tag & ")"
        End If


        ' UNION without ALL merges the two DISTINCT result sets and drops ids found in both, so
        ' each division id appears once.
        Dim strQ As String = "(SELECT DISTINCT USAUserPower.DivisionId
                        FROM (USACoursePart INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId)
                        INNER JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId WHERE " & strPowerFilter & ")
                        UNION (SELECT DISTINCT USAUserPowerSubSubject.DivisionId
                        FROM (USACoursePart INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId)
                        INNER JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId WHERE " & strSubSubjectPowerFilter & ")"

        tblAllDivision = getDataTable(strQ, Nothing, Nothing)
        ' Reset before the loop so that an empty result leaves an empty string, not the list from
        ' a previous call.
        strDivisionID = ""
        If tblAllDivision.Rows.Count > 0 Then
            While (intDivisionCount < tblAllDivision.Rows.Count)
                ' Joins ids with a comma and a space, so rows holding 3 and 7 give "3, 7". This is
                ' the same form used inside the IN (...) filters above.
                If strDivisionID <> "" Then
                    strDivisionID = strDivisionID & ", " & tblAllDivision.Rows(intDivisionCount)("DivisionID").ToString()
                Else
                    strDivisionID = tblAllDivision.Rows(intDivisionCount)("DivisionID").ToString()
                End If
                intDivisionCount = intDivisionCount + 1
            End While
        End If
    End Sub

    Private Sub frmUASUploadExams_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            Select Case e.KeyData
                ' Keys values are bit flags, so adding the key and its modifiers gives the
                ' combined KeyData. Ctrl+Shift+F2 sets isKeyAll, Escape clears it, and both then
                ' recompute the cancel button's state.
                Case Keys.F2 + Keys.Shift + Keys.Control
                    isKeyAll = True
                    isEnableRemove()
                Case Keys.Escape
                    isKeyAll = False
                    isEnableRemove()
                ' Alt+E only enables chkUploadMark; this handler never disables it again.
                Case Keys.Alt + Keys.E
                    chkUploadMark.Enabled = True
            End Select

        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Cancel stays disabled while Confirm is enabled. Otherwise it follows isKeyAll, and it takes
    ''' focus when it is enabled.
    ''' </summary>
    Private Sub isEnableRemove()
        If btnConfirm.Enabled = True Then
            btnCancel.Enabled = False
        Else
            If isKeyAll = False Then
                btnCancel.Enabled = False
            Else
                btnCancel.Enabled = True
                btnCancel.Select()
                Exit Sub
            End If
        End If

    End Sub

    Private Sub Label4_Click(sender As Object, e As EventArgs) Handles Label4.Click

    End Sub

    Private Sub lblExpired_Click(sender As Object, e As EventArgs) Handles lblExpired.Click

    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click

    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub Label10_Click(sender As Object, e As EventArgs) Handles Label10.Click

    End Sub

    Private Sub lblTrial_Click(sender As Object, e As EventArgs) Handles lblTrial.Click
    End Sub

    Private Sub lblTerm_Click(sender As Object, e As EventArgs) Handles lblTerm.Click
    End Sub

    Private Sub lblAssessment_Click(sender As Object, e As EventArgs) Handles lblAssessment.Click
    End Sub

    Private Sub lblPart_Click(sender As Object, e As EventArgs) Handles lblPart.Click
    End Sub

    Private Sub lblCourse_Click(sender As Object, e As EventArgs) Handles lblCourse.Click
    End Sub

    Private Sub lblUser_Click(sender As Object, e As EventArgs) Handles lblUser.Click
    End Sub

    Private Sub txteSSSchoolId_TextChanged(sender As Object, e As EventArgs) Handles txteSSSchoolId.TextChanged
    End Sub

    Private Sub lbleSSSchoolId_Click(sender As Object, e As EventArgs) Handles lbleSSSchoolId.Click
    End Sub

    Private Sub txtInstllationId_TextChanged(sender As Object, e As EventArgs) Handles txtInstllationId.TextChanged
    End Sub

    Private Sub lblInstallationId_Click(sender As Object, e As EventArgs) Handles lblInstallationId.Click
    End Sub

    Private Sub gbTop_Enter(sender As Object, e As EventArgs) Handles gbTop.Enter
    End Sub

    Private Sub pnlCustom_Paint(sender As Object, e As PaintEventArgs) Handles pnlCustom.Paint
    End Sub

    Private Sub lstCustom_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstCustom.SelectedIndexChanged
    End Sub

    Private Sub frmUASUploadExams_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Try
            If e.KeyCode = Keys.KeyCode + Keys.Modifiers Then
                isEnableRemove()
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try

    End Sub

    ''' <summary>
    ''' Fills an UploadData object with the school id read through getParams, the installation id,
    ''' the academic year, the base address, the bucket, the batch id and the combined upload ids.
    ''' It then calls ConfirmMarkEntry and keeps the service reply in strOnlineResponse for the
    ''' caller.
    ''' </summary>
    Private Function confirmUpload(ByVal UploadedIds As String) As Boolean
        Dim uploadMarkEntry As UploadData = New UploadData
        Dim intResult As Integer

        ' Sets TLS 1.2 on ServicePointManager before the request. This setting applies to the
        ' whole process, not just this call.
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        With uploadMarkEntry
            .schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
            ' CInt throws if the installation id text is not numeric, and nothing in this function
            ' catches it.
            .installationId = CInt(txtInstllationId.Text)
            .academicYear = gAcademicYearDesc
            .baseAddress = strBaseAddress
            .bucketName = strBucketName
            .batchId = strBatchId
            .offlineUploadedIds = UploadedIds
            .password = isAuthenticatedUser
            .tabulationTypeCode = "UAS"

            intResult = .ConfirmMarkEntry()
            strOnlineResponse = .onlineResponse
        End With

        ' A result of 0 maps to False and any other value maps to True.
        Return If(intResult = 0, False, True)
    End Function

    ''' <summary>
    ''' Returns True only when at least one row is queued with its JSON generated and strBatchId is
    ''' not empty.
    ''' </summary>
    Private Function isEnableUpload() As Boolean
        Dim tblDownloadedReady As DataTable = New DataTable

        strUploadIds = ""
        Dim strQReady As String = "Select UploadId FROM USAUploadMarkEntryeSSOnline WHERE IsJsonGenerated='Y' AND UploadStatus='QUEUED'"
        tblDownloadedReady = getDataTable(strQReady, Nothing, Nothing)

        For i As Integer = 0 To tblDownloadedReady.Rows.Count - 1
            If strUploadIds = "" Then
                ' Each online id is the installation id text joined directly to the UploadId, so
                ' installation 12 and UploadId 5 give "125". strIdToUpdate keeps the plain
                ' UploadIds for the local query in getBatchId.
                strUploadIds = txtInstllationId.Text + tblDownloadedReady.Rows(i)("UploadId").ToString()
                strIdToUpdate = tblDownloadedReady.Rows(i)("UploadId").ToString()
            Else
                strUploadIds = strUploadIds & "," & txtInstllationId.Text + tblDownloadedReady.Rows(i)("UploadId").ToString()
                strIdToUpdate = strIdToUpdate & "," & tblDownloadedReady.Rows(i)("UploadId").ToString()
            End If
        Next

        If strUploadIds <> "" Then
            getBatchId()
        End If

        ' And evaluates both sides. With no queued rows getBatchId is skipped and strBatchId may
        ' still hold an earlier value, but the row-count test makes the result False.
        Return If(tblDownloadedReady.Rows.Count > 0 And strBatchId <> "", True, False)
    End Function

    Private Sub getBatchId()
        Dim tblBatchId As New DataTable
        ' Looks up batch ids for the plain upload ids through conSchool. Only the first returned
        ' row is used, so if the ids span several batches just one of them is kept.
        tblBatchId = getDataTable("SELECT DISTINCT OnlineBatchImportId FROM USAUploadMarkEntryeSSOnline WHERE UploadId IN (" & strIdToUpdate & ")", conSchool, Nothing)
        strBatchId = tblBatchId.Rows(0)("OnlineBatchImportId")
    End Sub

    Private Function isEnableNewUpload() As Boolean
        Dim tblUpload As New DataTable
        Dim strQ As String

        ' A new upload is allowed once any downloaded row has finished, whether FAILED or
        ' COMPLETED.
        strQ = "Select UploadId FROM USAUploadMarkEntryeSSOnline WHERE DownloadStatus='Y' AND (UploadStatus='FAILED' OR UploadStatus='COMPLETED') "
        tblUpload = getDataTable(strQ, Nothing, Nothing)

        Return If(tblUpload.Rows.Count > 0, True, False)
    End Function

    Public Function isNetwork() As Boolean

        ' When the check fails it shows a message and exits without setting a return value, so the
        ' function returns False, the Boolean default.
        If checkNetConnection(My.Settings.InternetCheckAddress) = False Then
            uMsgI("Check your internet connection.")
            Exit Function
        End If

        Return True
    End Function

    Private Sub lstCustom_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lstCustom.ItemCheck
        Try
            ' ItemCheck fires before the item's state changes. The toggled item is therefore
            ' judged by e.NewValue, where 0 means unchecked, and every other item by its current
            ' Checked value. chkLod is set to 1 only while chkCustomSelectAll is cleared from
            ' code, and reset right after.
            For I As Integer = 0 To lstCustom.Items.Count - 1
                If I = e.Index Then
                    If e.NewValue = 0 Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                Else
                    If lstCustom.Items.Item(I).Checked = False Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                End If
            Next
            ' Reached only when every item will be checked, including the one being toggled, so
            ' select-all is checked to match.
            chkCustomSelectAll.Checked = True
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub chkUploadMark_CheckedChanged(sender As Object, e As EventArgs) Handles chkUploadMark.CheckedChanged
        If (chkUploadMark.Checked) Then
            lblExpired.Visible = True
        Else
            lblExpired.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Counts every row in the upload table; True means the table has no rows yet.
    ''' </summary>
    Private Function isNewExamUpload() As Boolean
        Dim tblUploadMark As New DataTable
        Dim strQ As String

        strQ = "Select COUNT(*) as recordCount FROM USAUploadMarkEntryeSSOnline "
        tblUploadMark = getDataTable(strQ, Nothing, Nothing)
        If (tblUploadMark.Rows.Count > 0) Then
            If tblUploadMark.Rows(0)("recordCount") = 0 Then
                Return True
            Else
                Return False
            End If
        End If

        ' Reached only if the count query returns no row. The function name then holds its default
        ' value, False.
        Return isNewExamUpload
    End Function

End Class
