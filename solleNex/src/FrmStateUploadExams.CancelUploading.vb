' The form code cancels an earlier exam upload. It walks dtTempUsers1, calling getUploadedId for
' each row, asks for confirmation, then calls deleteUploadedFiles and parses the JSON reply in
' strOnlineResponse into an id list for deleteUpldMrkEntry. Two handlers keep a select-all
' checkbox in step with the checked list, sharing the chkLod flag so that updating the checkbox
' from the list does not rewrite the list. isNewExamUpload counts rows in a local table to tell
' whether any upload entries exist.
Imports System.Data.OleDb
Imports Newtonsoft.Json
Partial Public Class FrmStateUploadExams
    Inherits System.Windows.Forms.Form

    Private Sub CancelUploading()

        Dim intRow As Long
        Dim intDivisionId As Integer
        Dim intTabCourseSubjId As Integer
        Dim intStaffId As Integer
        Dim lstRow As Long
        Dim jsonResponse As String
        Dim uploadedId As String
        Dim UploadedFiles() As String
        Dim delId As String
        Dim readId As String
        Dim readRow As Long
        Dim DeletedCounter As Long = 0
        ' uploadId starts at 0. After the loop, only -1 takes the "no exams" branch, so any other
        ' value, including this 0, goes on to confirmation.
        uploadId = 0

        With dtTempUsers1
            lstRow = 0
            For intRow = 0 To dtTempUsers1.Rows.Count - 1

                intDivisionId = dtTempUsers1.Rows(intRow)("DivisionId")
                intTabCourseSubjId = dtTempUsers1.Rows(intRow)("TabCourseSubjectId")
                intStaffId = dtTempUsers1.Rows(intRow)("StaffId")

                getUploadedId(intDivisionId, intTabCourseSubjId, intStaffId)

            Next intRow
        End With
        If uploadId <> -1 Then
            If confirmationMsg() Then
                blnSuccessDelete = deleteUploadedFiles(uploadId)
                ' These text replies are checked before any JSON parsing. Each one shows a message
                ' and exits early.
                If strOnlineResponse.Contains("No Data") Then
                    DeletedCounter = 0
                    uMsgI("Can't delete Uploaded files")
                    UpdateParams("z†‰‰|z‹")
                    startTimer()
                    Exit Sub
                ElseIf strOnlineResponse.Contains("Invalid password") Then
                    showFailedMessage(strOnlineResponse)
                    Exit Sub
                End If
                jsonResponse = strOnlineResponse
                Dim dict = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(jsonResponse)
                uploadedId = dict("uploadedId")
                UploadedFiles = uploadedId.Split(",")
                readId = ""
                ' Each split piece loses its first character. Only pieces after the first are
                ' trimmed first. For example, "a12, b34" splits into "a12" and " b34", which
                ' become "12" and "34", so readId ends as "12,34".
                For readRow = 0 To UploadedFiles.Length - 1
                    If readId = "" Then
                        readId = UploadedFiles(readRow).Remove(0, 1)
                    Else

                        delId = UploadedFiles(readRow).Trim
                        delId = delId.Remove(0, 1)
                        readId = readId + "," + delId
                    End If
                Next
                ' The counter picks the message below: 1 after a successful delete, -1 after a
                ' failed one.
                If blnSuccessDelete = True Then
                    deleteUpldMrkEntry(readId)
                    DeletedCounter = DeletedCounter + 1
                Else
                    DeletedCounter = -1
                End If
                If DeletedCounter > 0 Then
                    uMsgI("Successfully Deleted Uploaded files")
                    UpdateParams("z†‰‰|z‹")
                    startTimer()
                ElseIf DeletedCounter = 0 Then
                    uMsgI("No exams to remove")
                    UpdateParams("z†‰‰|z‹")
                    startTimer()
                Else
                    uMsgI("Can't delete Uploaded files")
                    UpdateParams("z†‰‰|z‹")
                    startTimer()
                End If
            End If
        Else
            Dim count As Long = 0
            count = count + 1
            uMsgI("No exams are uploaded with specific criteria")
            frmUserLogin.Close()
        End If
    End Sub
    ''' <summary>
    ''' ItemCheck fires before the item's state changes. The clicked item's new state is therefore
    ''' read from e.NewValue, and every other item from Checked. Setting chkLod to 1 while clearing
    ''' the select-all box stops chkCustomSelectAll_CheckedChanged from unchecking every item.
    ''' </summary>
    Private Sub lstCustom_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstCustom.ItemCheck

        Try

            Dim hndlChkItmCustomState As Integer

            For hndlChkItmCustomState = 0 To lstCustom.Items.Count - 1
                If hndlChkItmCustomState = e.Index Then
                    If e.NewValue = System.Windows.Forms.CheckState.Unchecked Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                Else
                    If Not lstCustom.Items.Item(hndlChkItmCustomState).Checked Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                End If
            Next hndlChkItmCustomState

            ' This is reached only when every item is or is about to be checked. Here chkLod is 0,
            ' so the checkbox handler runs and re-checks all items.
            chkCustomSelectAll.Checked = True
            chkLod = 0

        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try

    End Sub
    Private Sub chkCustomSelectAll_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkCustomSelectAll.CheckedChanged
        Try

            Dim hndlChkBoxChk As Integer

            ' A change spreads to every list item only when chkLod is 0. The flag is reset
            ' afterwards, so the next user click on the box spreads again.
            If chkLod = 0 Then
                If chkCustomSelectAll.Checked Then
                    For hndlChkBoxChk = 0 To lstCustom.Items.Count - 1
                        lstCustom.Items.Item(hndlChkBoxChk).Checked = True
                    Next
                Else
                    For hndlChkBoxChk = 0 To lstCustom.Items.Count - 1
                        lstCustom.Items.Item(hndlChkBoxChk).Checked = False
                    Next
                End If
            End If
            chkLod = 0

        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the count is 0 and False otherwise. If no row comes back, the function
    ''' value keeps its default of False.
    ''' </summary>
    Private Function isNewExamUpload() As Boolean
        Dim myDataTable As DataTable = New DataTable
        Dim strQuery As String
        strQuery = "Select COUNT(*) as recordCount FROM TabUploadMarkEntryeSSOnline "
        Dim deleteconn As OleDbConnection = Nothing
        myDataTable = getDataTable(strQuery, deleteconn, Nothing)
        If myDataTable.Rows.Count > 0 Then
            If myDataTable.Rows(0)("recordCount") = 0 Then
                isNewExamUpload = True
            Else
                isNewExamUpload = False
            End If
        End If
        Return isNewExamUpload
    End Function


End Class
