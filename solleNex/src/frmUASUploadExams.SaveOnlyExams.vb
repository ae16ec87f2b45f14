' Saves exam upload records into USAUploadMarkEntryeSSOnline for each pending row in dtTempUsers1,
' inside the caller's OleDb transaction, and handles the form's Refresh and Close buttons. For
' each row, saveOnlyExams first loads mark-entry details. Only when dtTrialMark is then empty does
' it look for an upload record for the same staff member, division, subject, term and trial. A
' record that is found has its max mark refreshed if it is downloaded or failed; if none is found,
' a new one is inserted. The term and trial come from cboTerm and cboTrial, and cboPart decides
' whether mark-based entries are saved or only flagged.
Imports System.Data.OleDb

Partial Public Class frmUASUploadExams
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' tranObj must be the open transaction on conSchool, because every read, id allocation and
    ''' write below goes through it. A rollback by the caller therefore undoes every row saved in
    ''' this call.
    ''' </summary>
    Private Sub saveOnlyExams(ByVal tranObj As OleDbTransaction)
        Try
            ' One hashtable is reused for all rows. It must be empty before each insert, because
            ' Hashtable.Add throws on a key that is already present.
            Dim sqlHshTable As New Hashtable
            Dim lngI As Long
            Dim sEntryMethod As String
            Dim lngTEMax As Long

            Dim strQueryString As String
            Dim dtUploadId As DataTable
            Dim dtNow As DateTime
            dtNow = Date.Now
            Dim strDate As String

            ' The date is formatted once, so every row inserted in one call gets the same
            ' UploadDate.
            strDate = dtNow.ToString("yyyy-MM-dd HH:mm:ss")

            Dim s As Long
            Dim lngDivisionId As Long
            Dim lngSubjectId As Long
            Dim lngOptionSubjectId As Long
            Dim lngSubSubjectId As Long
            Dim lngtoolId As Long

            If dtTempUsers1.Rows.Count > 0 Then
                For s = 0 To dtTempUsers1.Rows.Count - 1
                    ' These ids are reset for each row so that values from the previous row never
                    ' carry over.
                    lngOptionSubjectId = 0
                    lngSubSubjectId = 0
                    lngtoolId = 0



                    lngDivisionId = dtTempUsers1.Rows(s).Item("DivisionId")
                    lngSubjectId = dtTempUsers1.Rows(s).Item("CourseSubjectId")


                    ' An empty or DBNull cell (DBNull.ToString gives an empty string) maps to 0,
                    ' which means the row has no option subject. Sub-subject and tool follow the
                    ' same rule.
                    If dtTempUsers1.Rows(s).Item("OptionSubjectId").ToString <> "" Then
                        lngOptionSubjectId = dtTempUsers1.Rows(s).Item("OptionSubjectId")
                    Else
                        lngOptionSubjectId = 0
                    End If
                    If dtTempUsers1.Rows(s).Item("SubSubjectId").ToString <> "" Then
                        lngSubSubjectId = dtTempUsers1.Rows(s).Item("SubSubjectId")
                    Else
                        lngSubSubjectId = 0
                    End If


                    If dtTempUsers1.Rows(s).Item("ToolId").ToString <> "" Then
                        lngtoolId = dtTempUsers1.Rows(s).Item("ToolId")

                    Else
                        lngtoolId = 0
                    End If

                    ' A non-zero sub-subject selects the sub-subject lookup, which takes no option
                    ' subject; otherwise the general lookup runs. In the outer else branch
                    ' lngtoolId is already 0, so both branches pass the same tool value.
                    If lngtoolId <> 0 Then
                        If lngSubSubjectId <> 0 Then
                            getSubSubjectMarkEntryDetails(lngDivisionId, lngSubjectId, lngSubSubjectId, tranObj, lngtoolId)
                        Else
                            getMarkEntryDetails(lngDivisionId, lngSubjectId, lngOptionSubjectId, lngSubSubjectId, tranObj, lngtoolId)
                        End If
                    Else
                        If lngSubSubjectId <> 0 Then
                            getSubSubjectMarkEntryDetails(lngDivisionId, lngSubjectId, lngSubSubjectId, tranObj, 0)
                        Else
                            getMarkEntryDetails(lngDivisionId, lngSubjectId, lngOptionSubjectId, lngSubSubjectId, tranObj, 0)
                        End If
                    End If

                    ' A row is uploaded only when dtTrialMark has no rows after the lookup above;
                    ' other rows are skipped.
                    If dtTrialMark.Rows.Count = 0 Then
                        Dim strGetUploadMark As String = ""
                        Dim strWithToolIdCheck As String = ""
                        ' strGetUploadMark is the exact filter and strWithToolIdCheck is a
                        ' fallback that matches a tool-less record. Example: SubSubjectId 3,
                        ' ToolId 5 and ToolMaxMark 20 give " AND SubSubjectId=3 AND ToolId=5",
                        ' with the fallback " AND SubSubjectId=3 AND ToolId is NULL".
                        If uNullStr(dtTempUsers1.Rows(s).Item("OptionSubjectId")) <> "" Then
                            strGetUploadMark &= " AND OptionSubjectId=" & dtTempUsers1.Rows(s).Item("OptionSubjectId") & ""
                        End If
                        If uNullStr(dtTempUsers1.Rows(s).Item("SubSubjectId")) <> "" Then
                            strGetUploadMark &= " AND SubSubjectId=" & dtTempUsers1.Rows(s).Item("SubSubjectId") & ""
                        End If
                        If uNullStr(dtTempUsers1.Rows(s).Item("ToolId")) <> "" Then

                            If uNullStr(dtTempUsers1.Rows(s).Item("ToolMaxMark")) <> "" Then
                                strWithToolIdCheck = strGetUploadMark & " AND ToolId is NULL"
                                strGetUploadMark &= " AND ToolId=" & dtTempUsers1.Rows(s).Item("ToolId") & ""
                            End If

                        Else
                            ' Without a tool both filters are the same, so the fallback query
                            ' below repeats the first one.
                            strGetUploadMark &= " AND ToolId is NULL"
                            strWithToolIdCheck = strGetUploadMark
                        End If

                        ' This looks for an upload record already made for this staff member,
                        ' division and subject in the selected term and trial.
                        strQueryString = "SELECT UploadId FROM USAUploadMarkEntryeSSOnline WHERE StaffId=" & dtTempUsers1.Rows(s).Item("StaffId") & "
                                AND DivisionId=" & dtTempUsers1.Rows(s).Item("DivisionId") & "
                                AND CourseSubjectId=" & dtTempUsers1.Rows(s).Item("CourseSubjectId") & "
                                AND TermId=" & cboTerm.SelectedValue & "
                                AND TrialId=" & cboTrial.SelectedValue & "" & strGetUploadMark

                        dtUploadId = getDataTable(strQueryString, conSchool, tranObj)

                        ' When there is no exact match, the query is retried with the fallback
                        ' filter. A record saved without the tool then goes down the update path
                        ' instead of causing an insert.
                        If dtUploadId.Rows.Count = 0 Then
                            strQueryString = "SELECT UploadId FROM USAUploadMarkEntryeSSOnline WHERE StaffId=" & dtTempUsers1.Rows(s).Item("StaffId") & "
                                AND DivisionId=" & dtTempUsers1.Rows(s).Item("DivisionId") & "
                                AND CourseSubjectId=" & dtTempUsers1.Rows(s).Item("CourseSubjectId") & "
                                AND TermId=" & cboTerm.SelectedValue & "
                                AND TrialId=" & cboTrial.SelectedValue & "" & strWithToolIdCheck
                            dtUploadId = getDataTable(strQueryString, conSchool, tranObj)

                        End If

                        If dtUploadId.Rows.Count > 0 Then
                            ' If several records match, only the first UploadId is used.
                            lngI = dtUploadId.Rows(0).Item("UploadId")
                            If isDownloaded(lngI, tranObj) = True Then

                                ' A tool row takes ToolMaxMark as the max mark; any other row
                                ' takes MaxMark.
                                If uNullStr(dtTempUsers1.Rows(s).Item("ToolId")) <> "" Then
                                    lngTEMax = uNullNum(dtTempUsers1.Rows(s).Item("ToolMaxMark"))
                                Else
                                    lngTEMax = uNullNum(dtTempUsers1.Rows(s).Item("MaxMark"))
                                End If

                                updateUploadMarkEntryeSSOnline(lngI, lngTEMax, tranObj)

                            End If
                            ' This check is independent of the download check, so a record that is
                            ' both downloaded and failed gets both updates. Failed records are
                            ' requeued with status QUEUED.
                            If isFailed(lngI, tranObj) = True Then
                                If uNullStr(dtTempUsers1.Rows(s).Item("ToolId")) <> "" Then
                                    lngTEMax = uNullNum(dtTempUsers1.Rows(s).Item("ToolMaxMark"))
                                Else
                                    lngTEMax = uNullNum(dtTempUsers1.Rows(s).Item("MaxMark"))
                                End If
                                updateFailedRecords(lngI, lngTEMax, "QUEUED", tranObj)
                            End If
                        Else
                            ' A new record is built here, and getNewId runs inside the same
                            ' transaction. Text literals are added already wrapped in single
                            ' quotes, while the date and the caption go through strSQL.
                            lngI = getNewId("UploadId", "USAUploadMarkEntryeSSOnline", conSchool, tranObj)
                            sqlHshTable.Add("DownloadStatus", "'N'")
                            sqlHshTable.Add("IsJsonGenerated", "'N'")
                            sqlHshTable.Add("UploadId", lngI)
                            sqlHshTable.Add("StaffId", dtTempUsers1.Rows(s).Item("StaffId"))
                            sqlHshTable.Add("DivisionId", dtTempUsers1.Rows(s).Item("DivisionId"))
                            sqlHshTable.Add("CourseSubjectId", dtTempUsers1.Rows(s).Item("CourseSubjectId"))

                            ' Missing option, sub-subject or tool ids are stored as empty strings,
                            ' unlike the 0 used for the lookups above.
                            sqlHshTable.Add("OptionSubjectId", uNullStr(dtTempUsers1.Rows(s).Item("OptionSubjectId")).ToString)
                            sqlHshTable.Add("SubSubjectId", uNullStr(dtTempUsers1.Rows(s).Item("SubSubjectId")).ToString)
                            sqlHshTable.Add("ToolId", uNullStr(dtTempUsers1.Rows(s).Item("ToolId")).ToString)

                            sqlHshTable.Add("TermId", cboTerm.SelectedValue)
                            sqlHshTable.Add("TrialId", cboTrial.SelectedValue)
                            sqlHshTable.Add("UploadDate", strSQL(strDate))
                            ' TEMax is added only for a tool row that has a ToolMaxMark, or for a
                            ' row without a tool. A tool row with no ToolMaxMark gets no TEMax key
                            ' at all.
                            If dtTempUsers1.Rows(s).Item("ToolId").ToString <> "" Then
                                If uNullStr(dtTempUsers1.Rows(s).Item("ToolMaxMark")) <> "" Then
                                    sqlHshTable.Add("TEMax", uNullNum(dtTempUsers1.Rows(s).Item("ToolMaxMark")))
                                End If
                            Else
                                sqlHshTable.Add("TEMax", uNullNum(dtTempUsers1.Rows(s).Item("MaxMark")))
                            End If

                            sqlHshTable.Add("PEMax", "")
                            sqlHshTable.Add("CEMax", "")
                            ' EntryMethod M gives the caption Mark, and G gives Grade.
                            If dtTempUsers1.Rows(s).Item("EntryMethod").ToString = "M" Then
                                sEntryMethod = "Mark"
                            ElseIf dtTempUsers1.Rows(s).Item("EntryMethod").ToString = "G" Then
                                sEntryMethod = "Grade"
                            End If
                            sqlHshTable.Add("TECaption", strSQL(sEntryMethod.ToString))
                            sqlHshTable.Add("PECaption", "")
                            sqlHshTable.Add("CECaption", "")
                            sqlHshTable.Add("OnlineBatchImportId", "")

                            ' For Part 2 or Part 3, only grade entries are inserted here; a mark
                            ' entry is not saved and only sets isPart2Or3MarkEntry to True. Any
                            ' other part saves the record whatever its entry method.
                            If cboPart.SelectedValue = gcnstPart2Id Or cboPart.SelectedValue = gcnstPart3Id Then
                                If sEntryMethod = "Grade" Then
                                    saveRecords("USAUploadMarkEntryeSSOnline", sqlHshTable, "", conSchool, tranObj)
                                    isPart2Or3MarkEntry = False
                                    sqlHshTable.Clear()
                                ElseIf sEntryMethod = "Mark" Then
                                    isPart2Or3MarkEntry = True
                                End If
                            Else
                                saveRecords("USAUploadMarkEntryeSSOnline", sqlHshTable, "", conSchool, tranObj)
                                isPart2Or3MarkEntry = False
                                sqlHshTable.Clear()
                            End If
                            ' Clearing here also covers the Part 2/3 mark case, which skips the
                            ' save, so the next row's Add calls do not hit duplicate keys.
                            sqlHshTable.Clear()

                        End If
                    End If

                Next
            End If

        Catch ex As Exception
            ' The error is rethrown. Rows after the failing one are not processed, and the caller
            ' rolls back its transaction and reports it.
            Throw
        End Try

    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        Try
            ' The wait cursor is restored on both the success path and the error path.
            Me.Cursor = Cursors.WaitCursor

            refreshForm()

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' The error is reported through errorTrap and not rethrown, so a failed refresh leaves
            ' the form open.
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            ' cboUser.Focus runs after Close returns, inside the same try block.
            Close()
            cboUser.Focus()

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

End Class
