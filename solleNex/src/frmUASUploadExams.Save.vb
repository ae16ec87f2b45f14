' Saves exam mark-entry records for the selected term, trial and part, turns them into JSON and
' sends them online, all inside one local database transaction. uploadOnlyExams checks the
' network, the upload, the students and the details in turn. It then opens a transaction on
' conSchool and passes it through saving, JSON generation and the post-upload updates. It commits
' only after the online call reports success and rolls back on every other outcome. save writes or
' refreshes USAUploadMarkEntryeSSOnline rows for each row of dtTempUsers1 and sets the shared
' isPart2Or3MarkEntry flag. uploadOnlyExams reads that flag alongside jsonCreated and
' strOnlineResponse.
Option Explicit On

Imports telviLioOnline
Imports System.Data.OleDb
Imports Newtonsoft.Json

Partial Public Class frmUASUploadExams
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each check in the nested Ifs must pass before a transaction is opened, so early failures
    ''' only reset the UI and need no rollback.
    ''' </summary>
    Public Sub uploadOnlyExams()
        Dim tranObj As OleDbTransaction
        ' transExist tracks whether tranObj holds an open transaction, so the Catch block rolls
        ' back only a transaction that was begun and not yet committed or rolled back.
        Dim transExist As Boolean = False
        Try
            If isNetwork() Then
                If isValidUpload() Then
                    If isStudentsUploded() Then
                        If getDetails() Then
                            Me.Cursor = Cursors.WaitCursor
                            ' Setting transExist on the same line as BeginTransaction keeps the
                            ' flag in step with the transaction.
                            tranObj = conSchool.BeginTransaction : transExist = True
                            saveOnlyExams(tranObj)
                            generate_Json_Exams(tranObj)
                            ' A zero jsonCreated means nothing was produced to send, so the Else
                            ' branch rolls back whatever was saved.
                            If jsonCreated > 0 Then
                                Dim strFileActionKey As String = "MARK_ENTRY_NEW"
                                Dim blnSuccess As Boolean = uploadtoeSSOnline(strFileActionKey)
                                Me.Cursor = Cursors.Default
                                If blnSuccess Then
                                    ' The response must be a JSON object with "description" and
                                    ' "content" keys; a missing key throws, and the Catch block
                                    ' then rolls back.
                                    Dim responseDictionary As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strOnlineResponse)
                                    Dim desc As String = responseDictionary("description")
                                    Dim onlineBatchId As String = responseDictionary("content")
                                    ' These updates run before Commit on the same transaction, so
                                    ' they are saved together with the exam rows or not at all.
                                    updateIsJsonGenerated(tranObj, onlineBatchId)
                                    updateMarkEntry(tranObj, "COMPLETED")
                                    mdlGeneral.UpdateParams("z†‰‰|z‹")
                                    uMsgI("Uploaded Successfully")
                                    mdlGeneral.startTimer()
                                    tranObj.Commit() : transExist = False
                                    ' jsonCreated is reset on every exit path so the next attempt
                                    ' starts from zero.
                                    jsonCreated = 0
                                    btnUpload.Enabled = True
                                    btnRefresh.Enabled = True
                                    btnConfirm.Enabled = False
                                    gbTop.Enabled = True
                                Else
                                    tranObj.Rollback() : transExist = False
                                    jsonCreated = 0
                                    showFailedMessage(strOnlineResponse)
                                End If
                            Else
                                ' isPart2Or3MarkEntry is True when save skipped a Part 2 or Part 3
                                ' row whose entry method is Mark, which explains the empty upload
                                ' better than the generic message.
                                If cboPart.SelectedValue = gcnstPart2Id And isPart2Or3MarkEntry = True Then
                                    uMsgI("Set Grade Entry for Part 2 Exam Upload.")
                                ElseIf cboPart.SelectedValue = gcnstPart3Id And isPart2Or3MarkEntry = True Then
                                    uMsgI("Set Grade Entry for Part 3 Exam Upload.")
                                Else
                                    uMsgI("No data to upload")
                                End If
                                ' If the login form is open, its password is cleared before the
                                ' form closes, so a failed upload needs a fresh login.
                                If (From frm In Application.OpenForms().OfType(Of frmUserLogin)() Select frm).Any Then
                                    frmUserLogin.txtPassword.Text = ""
                                    frmUserLogin.Close()
                                End If
                                chkUploadMark.Checked = False
                                chkUploadMark.Enabled = False
                                tranObj.Rollback() : transExist = False
                            End If
                            Me.Cursor = Cursors.Default
                        Else
                            ' getDetails failed before any transaction was begun, so only the
                            ' controls and the login form are reset.
                            uMsgI(" Unable to Upload.. CourseSubject Assessment/SubSubject Assessment/Divisions/Maximum Mark Not Set")
                            chkUploadMark.Checked = False
                            chkUploadMark.Enabled = False
                            If (From frm In Application.OpenForms().OfType(Of frmUserLogin)() Select frm).Any Then
                                frmUserLogin.txtPassword.Text = ""
                                frmUserLogin.Close()
                            End If
                        End If
                    Else
                        uMsgI("Some Students of Selected Course are not Uploaded.. " & vbNewLine & " Upload Students")
                        chkUploadMark.Checked = False
                        chkUploadMark.Enabled = False
                        If (From frm In Application.OpenForms().OfType(Of frmUserLogin)() Select frm).Any Then
                            frmUserLogin.txtPassword.Text = ""
                            frmUserLogin.Close()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            chkUploadMark.Checked = False
            chkUploadMark.Enabled = False
            If transExist = True Then
                tranObj.Rollback()
            End If
            jsonCreated = 0
            Me.Cursor = Cursors.Default
            Call errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Works through every row of dtTempUsers1 with tranObj. It either updates the matching upload
    ''' row or inserts a new one with status 'N'.
    ''' </summary>
    Private Sub save(ByVal tranObj As OleDbTransaction)
        Dim UploadId As Long
        Dim CountRows As Long
        Dim marks As Long
        Dim examId As String
        Try

            Dim insertRecord As New Hashtable
            Dim strWhereCnd As String
            Dim strWhereCnd1 As String
            Dim dtRecord As DataTable
            Dim dtNow As DateTime = Date.Now
            ' The timestamp uses a sortable 24-hour format and is shared by every row inserted in
            ' this call.
            Dim timeString As String = dtNow.ToString("yyyy-MM-dd HH:mm:ss")

            If dtTempUsers1.Rows.Count > 0 Then
                For CountRows = 0 To dtTempUsers1.Rows.Count - 1 Step 1
                    strWhereCnd = ""
                    strWhereCnd1 = ""
                    ' Optional columns only narrow the lookup when they have a value, so an empty
                    ' OptionSubjectId matches any OptionSubjectId.
                    If uNullStr(dtTempUsers1.Rows(CountRows)("OptionSubjectId")) <> "" Then
                        strWhereCnd = strWhereCnd & " AND OptionSubjectId=" & dtTempUsers1.Rows(CountRows)("OptionSubjectId") & ""
                    End If
                    If uNullStr(dtTempUsers1.Rows(CountRows)("SubSubjectId")) <> "" Then
                        strWhereCnd = strWhereCnd & " AND SubSubjectId=" & dtTempUsers1.Rows(CountRows)("SubSubjectId") & ""
                    End If
                    ' strWhereCnd1 is the fallback filter. Example: OptionSubjectId 5, ToolId 7,
                    ' ToolMaxMark 20 gives " AND OptionSubjectId=5 AND ToolId=7" and fallback "
                    ' AND OptionSubjectId=5 AND ToolId is NULL". With ToolId set but no
                    ' ToolMaxMark, neither filter mentions ToolId and the fallback stays empty.
                    If uNullStr(dtTempUsers1.Rows(CountRows)("ToolId")) <> "" Then
                        If uNullStr(dtTempUsers1.Rows(CountRows)("ToolMaxMark")) <> "" Then
                            strWhereCnd1 = strWhereCnd & " AND ToolId is NULL"
                            strWhereCnd = strWhereCnd & " AND ToolId=" & dtTempUsers1.Rows(CountRows)("ToolId") & ""
                        End If
                    Else
                        ' Without a tool both filters are identical, so the fallback query repeats
                        ' the first one.
                        strWhereCnd = strWhereCnd & " AND ToolId is NULL"
                        strWhereCnd1 = strWhereCnd
                    End If
                    Dim strSelStmt As String = "SELECT UploadId FROM USAUploadMarkEntryeSSOnline WHERE StaffId=" & dtTempUsers1.Rows(CountRows)("StaffId") & "
                                AND DivisionId=" & dtTempUsers1.Rows(CountRows)("DivisionId") & "
                                AND CourseSubjectId=" & dtTempUsers1.Rows(CountRows)("CourseSubjectId") & "
                                AND TermId=" & cboTerm.SelectedValue & "
                                AND TrialId=" & cboTrial.SelectedValue & "" & strWhereCnd
                    dtRecord = getDataTable(strSelStmt, conSchool, tranObj)
                    ' A tool-specific row is preferred; failing that, a row with no tool for the
                    ' same staff, division, subject, term and trial is reused.
                    If dtRecord.Rows.Count = 0 Then
                        Dim strSelStmt1 As String = "SELECT UploadId FROM USAUploadMarkEntryeSSOnline WHERE StaffId=" & dtTempUsers1.Rows(CountRows)("StaffId") & "
                                AND DivisionId=" & dtTempUsers1.Rows(CountRows)("DivisionId") & "
                                AND CourseSubjectId=" & dtTempUsers1.Rows(CountRows)("CourseSubjectId") & "
                                AND TermId=" & cboTerm.SelectedValue & "
                                AND TrialId=" & cboTrial.SelectedValue & "" & strWhereCnd1
                        dtRecord = getDataTable(strSelStmt1, conSchool, tranObj)
                    End If
                    If dtRecord.Rows.Count > 0 Then
                        'update
                        UploadId = dtRecord.Rows(0)("UploadId")
                        ' A downloaded row gets its maximum mark refreshed: ToolMaxMark for tool
                        ' rows, otherwise MaxMark.
                        If isDownloaded(UploadId, tranObj) Then
                            If uNullStr(dtTempUsers1.Rows(CountRows)("ToolId")) <> "" Then
                                'following code is used to update Uploadmarkentry table when previously uploaded marks exists.
                                marks = uNullNum(dtTempUsers1.Rows(CountRows)("ToolMaxMark"))
                            Else
                                marks = uNullNum(dtTempUsers1.Rows(CountRows)("MaxMark"))
                            End If
                            updateUploadMarkEntryeSSOnline(UploadId, marks, tranObj)
                        End If
                        ' A failed row is set back to QUEUED with the same max-mark choice, so it
                        ' is sent again.
                        If isFailed(UploadId, tranObj) Then
                            If uNullStr(dtTempUsers1.Rows(CountRows)("ToolId")) <> "" Then
                                'following code is used to update Uploadmarkentry table when Failed
                                marks = uNullNum(dtTempUsers1.Rows(CountRows)("ToolMaxMark"))
                            Else
                                marks = uNullNum(dtTempUsers1.Rows(CountRows)("MaxMark"))
                            End If
                            updateFailedRecords(UploadId, marks, "QUEUED", tranObj)
                        End If
                    Else
                        ' The new id is taken inside the same transaction, so it is discarded
                        ' along with the row if the upload is rolled back.
                        UploadId = getNewId("UploadId", "USAUploadMarkEntryeSSOnline", conSchool, tranObj)
                        ' String values are stored as ready quoted SQL text, either as literals
                        ' like "'N'" or through strSQL, while ids and numbers go in unquoted.
                        insertRecord.Add("DownloadStatus", "'N'")
                        insertRecord.Add("IsJsonGenerated", "'N'")
                        insertRecord.Add("UploadId", UploadId)
                        insertRecord.Add("StaffId", dtTempUsers1.Rows(CountRows)("StaffId"))
                        insertRecord.Add("DivisionId", dtTempUsers1.Rows(CountRows)("DivisionId"))
                        insertRecord.Add("CourseSubjectId", dtTempUsers1.Rows(CountRows)("CourseSubjectId"))
                        insertRecord.Add("OptionSubjectId", uNullStr(dtTempUsers1.Rows(CountRows)("OptionSubjectId")).ToString)
                        insertRecord.Add("SubSubjectId", uNullStr(dtTempUsers1.Rows(CountRows)("SubSubjectId")).ToString)
                        insertRecord.Add("ToolId", uNullStr(dtTempUsers1.Rows(CountRows)("ToolId")).ToString)
                        insertRecord.Add("TermId", cboTerm.SelectedValue)
                        insertRecord.Add("TrialId", cboTrial.SelectedValue)
                        insertRecord.Add("UploadDate", strSQL(timeString))


                        'put values of tes ,pes and cesmax
                        If dtTempUsers1.Rows(CountRows)("ToolId").ToString <> "" Then
                            If uNullStr(dtTempUsers1.Rows(CountRows)("ToolMaxMark")) <> "" Then
                                insertRecord.Add("TEMax", uNullNum(dtTempUsers1.Rows(CountRows)("ToolMaxMark")))
                            End If
                        Else
                            insertRecord.Add("TEMax", uNullNum(dtTempUsers1.Rows(CountRows)("MaxMark")))
                        End If
                        insertRecord.Add("PEMax", "")
                        insertRecord.Add("CEMax", "")

                        ' EntryMethod "M" becomes the caption "Mark" and "G" becomes "Grade".
                        If dtTempUsers1.Rows(CountRows)("EntryMethod").ToString = "M" Then
                            examId = "Mark"
                        ElseIf dtTempUsers1.Rows(CountRows)("EntryMethod").ToString = "G" Then
                            examId = "Grade"
                        End If
                        insertRecord.Add("TECaption", strSQL(examId.ToString))
                        insertRecord.Add("PECaption", "")
                        insertRecord.Add("CECaption", "")
                        insertRecord.Add("OnlineBatchImportId", "")
                        ' For Part 2 or Part 3 only Grade rows are saved. A Mark row is skipped
                        ' and sets isPart2Or3MarkEntry, so the flag reflects the last new row
                        ' handled.
                        If cboPart.SelectedValue = gcnstPart2Id Or cboPart.SelectedValue = gcnstPart3Id Then
                            If examId = "Grade" Then
                                saveRecords("USAUploadMarkEntryeSSOnline", insertRecord, "", conSchool, tranObj)
                                isPart2Or3MarkEntry = False
                                insertRecord.Clear()
                            ElseIf examId = "Mark" Then
                                isPart2Or3MarkEntry = True
                            End If
                        Else
                            saveRecords("USAUploadMarkEntryeSSOnline", insertRecord, "", conSchool, tranObj)
                            isPart2Or3MarkEntry = False
                            insertRecord.Clear()
                        End If
                        ' The hashtable is cleared on every path, including the skipped Mark case,
                        ' so the next row's Add calls do not hit duplicate keys.
                        insertRecord.Clear()
                    End If
                Next CountRows
            End If
        Catch ex As Exception
            ' The exception is rethrown; the caller rolls the transaction back and reports it.
            Throw
        End Try
    End Sub
End Class
