' Writes the staff, division and subject rows held in dtTempUsers1 into
' TabUploadMarkEntryeSSOnline for the term chosen in cboTerm, all inside the transaction the
' caller passes in. For each row, save looks up an existing UploadId by staff, division, course
' subject, term and, when present, sub-subject. A match is refreshed through isDownloaded,
' isFailed and their update routines; no match inserts a new row with a fresh id and captions
' chosen from PartId and Section. saveOnlyExams applies the same steps only to rows for which no
' mark-entry details are found first.
Imports System.Data.OleDb
Partial Public Class FrmStateUploadExams
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks every row of dtTempUsers1 and either refreshes its existing upload record or inserts a
    ''' new one, sharing tranObj with every query and write so they all commit or roll back
    ''' together.
    ''' </summary>
    Private Sub save(ByVal tranObj As OleDbTransaction)
        Try
            Dim Record As Long
            Dim htblData As New Hashtable
            Dim dtGetUploadid As DataTable
            Dim S As Long
            Dim TeMax As Long
            Dim CeMax As Long
            Dim PeMax As Long
            Dim EntryMethod As String
            Dim strSubSubjectCond As String
            ' Taken once before the loop, so every row inserted by one call gets the same
            ' UploadDate.
            Dim upDatestr As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
            ' With an empty dtTempUsers1 nothing is read or written.
            If dtTempUsers1.Rows.Count > 0 Then

                For Record = 0 To dtTempUsers1.Rows.Count - 1
                    ' The sub-subject filter is added only when the row has one; for SubSubjectId
                    ' 7 it becomes " And SubSubjectId=7", and when it is empty the lookup matches
                    ' on the other four keys alone.
                    If uNullStr(dtTempUsers1.Rows(Record).Item("SubSubjectId")) <> "" Then
                        strSubSubjectCond = " And SubSubjectId=" & dtTempUsers1.Rows(Record).Item("SubSubjectId") & ""
                    Else
                        strSubSubjectCond = ""
                    End If
                    ' Built by concatenation: StaffId 12, DivisionId 3, TabCourseSubjectId 40,
                    ' term 2 and SubSubjectId 7 give "... WHERE StaffId=12 And DivisionId=3 And
                    ' TabCourseSubjectId=40 And EvaluationId=2 And SubSubjectId=7".
                    Dim strQuery As String = "SELECT UploadId FROM TabUploadMarkEntryeSSOnline WHERE StaffId=" & dtTempUsers1.Rows(Record).Item("StaffId") & " And DivisionId=" & dtTempUsers1.Rows(Record).Item("DivisionId") & " And TabCourseSubjectId=" & dtTempUsers1.Rows(Record).Item("TabCourseSubjectId") & " And EvaluationId=" & cboTerm.SelectedValue & "" & strSubSubjectCond & ""
                    dtGetUploadid = getDataTable(strQuery, conSchool, tranObj)
                    ' Any match counts as existing, and only the first returned UploadId is used.
                    If dtGetUploadid.Rows.Count > 0 Then

                        S = dtGetUploadid.Rows(0)("UploadId")
                        ' TheoryMax wins when it is not empty; otherwise the row's TEMax is used,
                        ' so an empty TheoryMax with TEMax 80 gives 80.
                        If uNullStr(dtTempUsers1.Rows(Record).Item("TheoryMax")) <> "" Then
                            TeMax = uNullNum(dtTempUsers1.Rows(Record).Item("TheoryMax"))
                        Else
                            TeMax = uNullNum(dtTempUsers1.Rows(Record).Item("TEMax"))
                        End If

                        PeMax = uNullNum(dtTempUsers1.Rows(Record).Item("PEMax"))
                        CeMax = uNullNum(dtTempUsers1.Rows(Record).Item("CEMax"))
                        ' EntryMethod is kept as a quoted SQL literal because it is pasted
                        ' straight into the UPDATE text. PartId 1 gives 'S' for a sub-subject and
                        ' the row's own EntryMethod otherwise, PartId 2 gives 'S' only for Section
                        ' "HS", and any other PartId gives 'G'.
                        If PartId = 1 Then
                            If dtTempUsers1.Rows(Record).Item("SubSubjectId").ToString <> "" Then
                                EntryMethod = "'S'"
                            Else
                                EntryMethod = strSQL(uNullStr(dtTempUsers1.Rows(Record).Item("EntryMethod")).ToString)
                            End If

                        ElseIf PartId = 2 Then
                            If dtTempUsers1.Rows(Record).Item("Section").ToString = "HS" Then
                                EntryMethod = "'S'"
                            Else
                                EntryMethod = "'G'"
                            End If
                        Else
                            EntryMethod = "'G'"
                        End If
                        ' The download and failure checks are independent, so an existing record
                        ' may get both updates, one, or neither; with neither it is left
                        ' unchanged.
                        If isDownloaded(S, tranObj) = True Then
                            updateUploadMarkEntryeSSOnline(S, TeMax, CeMax, PeMax, EntryMethod, tranObj)

                        End If
                        If isFailed(S, tranObj) = True Then
                            ' Passes the same maxima and entry method as the download path, plus
                            ' the status text "QUEUED".
                            updateFailedRecords(S, TeMax, CeMax, PeMax, EntryMethod, "QUEUED", tranObj)

                        End If
                    Else
                        ' A new UploadId is requested within tranObj, so it is drawn inside the
                        ' same transaction as the insert that uses it.
                        S = getNewId("UploadId", "TabUploadMarkEntryeSSOnline", conSchool, tranObj)
                        ' Text values go into the table already wrapped in single quotes, such as
                        ' "'N'", while numeric keys such as StaffId are added as raw values.
                        htblData.Add("DownloadStatus", "'N'")
                        htblData.Add("IsJsonGenerated", "'N'")
                        htblData.Add("UploadId", S)
                        htblData.Add("StaffId", dtTempUsers1.Rows(Record).Item("StaffId"))
                        htblData.Add("DivisionId", dtTempUsers1.Rows(Record).Item("DivisionId"))
                        htblData.Add("TabCourseSubjectId", dtTempUsers1.Rows(Record).Item("TabCourseSubjectId"))
                        htblData.Add("SubSubjectId", uNullStr(dtTempUsers1.Rows(Record).Item("SubSubjectId")).ToString)
                        htblData.Add("EvaluationId", cboTerm.SelectedValue)
                        htblData.Add("UploadDate", strSQL(upDatestr))
                        ' Same TheoryMax-over-TEMax choice as the update path, but kept as text
                        ' for the insert.
                        If uNullStr(dtTempUsers1.Rows(Record).Item("TheoryMax")) <> "" Then
                            htblData.Add("TEMax", uNullStr(dtTempUsers1.Rows(Record).Item("TheoryMax")).ToString)
                        Else
                            htblData.Add("TEMax", uNullStr(dtTempUsers1.Rows(Record).Item("TEMax")).ToString)
                        End If

                        htblData.Add("PEMax", uNullStr(dtTempUsers1.Rows(Record).Item("PEMax")).ToString)
                        htblData.Add("CEMax", uNullStr(dtTempUsers1.Rows(Record).Item("CEMax")).ToString)
                        ' Same EntryMethod rule as the update path, so a record gets the same
                        ' method whether it is inserted here or updated later.
                        If PartId = 1 Then
                            If dtTempUsers1.Rows(Record).Item("SubSubjectId").ToString <> "" Then
                                htblData.Add("EntryMethod", "'S'")
                            Else
                                htblData.Add("EntryMethod", strSQL(uNullStr(dtTempUsers1.Rows(Record).Item("EntryMethod")).ToString))
                            End If

                        ElseIf PartId = 2 Then
                            If dtTempUsers1.Rows(Record).Item("Section").ToString = "HS" Then
                                htblData.Add("EntryMethod", "'S'")
                            Else
                                htblData.Add("EntryMethod", "'G'")
                            End If
                        Else
                            htblData.Add("EntryMethod", "'G'")
                        End If
                        ' Captions follow PartId and Section: PartId 1 gives TE and PE, PartId 2
                        ' with Section "HS" gives Score and PE, PartId 2 otherwise gives Grade and
                        ' PE, and any other PartId gives Grade and PE.
                        If PartId = 1 Then
                            htblData.Add("TECaption", "'TE'")
                            htblData.Add("PECaption", "'PE'")
                        ElseIf PartId = 2 Then
                            If dtTempUsers1.Rows(Record).Item("Section").ToString = "HS" Then
                                htblData.Add("TECaption", "'Score'")
                            Else
                                htblData.Add("TECaption", "'Grade'")
                            End If
                            htblData.Add("PECaption", "'PE'")
                        Else
                            htblData.Add("TECaption", "'Grade'")
                            htblData.Add("PECaption", "'PE'")
                        End If
                        ' CECaption is 'CE' except for PartId 2 rows whose Section is not "HS",
                        ' which get an empty string.
                        If PartId = 2 Then
                            If dtTempUsers1.Rows(Record).Item("Section").ToString <> "HS" Then
                                htblData.Add("CECaption", "")
                            Else
                                htblData.Add("CECaption", "'CE'")
                            End If

                        Else
                            htblData.Add("CECaption", "'CE'")
                        End If

                        htblData.Add("OnlineBatchImportId", "''")

                        ' One insert per unmatched row, issued inside tranObj.
                        saveRecords("TabUploadMarkEntryeSSOnline", htblData, "", conSchool, tranObj)

                        ' The same Hashtable is reused for each new row, and Hashtable.Add throws
                        ' on a duplicate key, so without this Clear the second inserted row would
                        ' fail on "DownloadStatus".
                        htblData.Clear()
                    End If
                Next

            End If
        Catch ex As Exception
            ' Any exception ends the loop for all remaining rows and is rethrown; the caller rolls
            ' tranObj back and reports it.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup, update and insert steps as save, but each row is first checked for existing
    ''' mark-entry details and is skipped when any are found.
    ''' </summary>
    Private Sub saveOnlyExams(ByVal tranObj As OleDbTransaction)
        Try
            Dim Record As Long
            Dim htblData As New Hashtable
            Dim dtGetUploadid As DataTable
            Dim S As Long
            Dim TeMax As Long
            Dim CeMax As Long
            Dim PeMax As Long
            Dim EntryMethod As String
            Dim strSubSubjectCond As String
            Dim upDatestr As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
            If dtTempUsers1.Rows.Count > 0 Then

                For Record = 0 To dtTempUsers1.Rows.Count - 1
                    Dim divisionId As Long = 0
                    Dim tabcoursesubjectId As Long = 0
                    Dim subjectId As Long = 0
                    Dim subsubjectId As Long = 0
                    ' The key columns are converted to Long here; a row without a sub-subject uses
                    ' 0, which selects the subject-level lookup below.
                    divisionId = dtTempUsers1.Rows(Record).Item("DivisionId")
                    tabcoursesubjectId = dtTempUsers1.Rows(Record).Item("TabCourseSubjectId")
                    subjectId = dtTempUsers1.Rows(Record).Item("SubjectId")
                    If uNullStr(dtTempUsers1.Rows(Record).Item("SubSubjectId")) <> "" Then
                        subsubjectId = dtTempUsers1.Rows(Record).Item("SubSubjectId")
                    Else
                        subsubjectId = 0
                    End If
                    ' A non-zero sub-subject is looked up by sub-subject, otherwise by subject;
                    ' both calls get the same division, course subject and transaction.
                    If subsubjectId <> 0 Then
                        getSubSubjectMarkEntryDetails(divisionId, tabcoursesubjectId, tranObj, subsubjectId)
                    Else

                        getMarkEntryDetails(divisionId, tabcoursesubjectId, tranObj, subjectId)
                    End If


                    ' dtMarkEntryDetails is read right after the lookup call, so the skip decision
                    ' depends on what it holds for the current row. Only rows with no details
                    ' reach the upload steps.
                    If dtMarkEntryDetails.Rows.Count = 0 Then
                        If uNullStr(dtTempUsers1.Rows(Record).Item("SubSubjectId")) <> "" Then
                            ' From here the steps match save: same key query, same
                            ' TheoryMax-over-TEMax choice and same EntryMethod and caption rules.
                            strSubSubjectCond = " And SubSubjectId=" & dtTempUsers1.Rows(Record).Item("SubSubjectId") & ""
                        Else
                            strSubSubjectCond = ""
                        End If
                        Dim strQuery As String = "SELECT UploadId FROM TabUploadMarkEntryeSSOnline WHERE StaffId=" & dtTempUsers1.Rows(Record).Item("StaffId") & " And DivisionId=" & dtTempUsers1.Rows(Record).Item("DivisionId") & " And TabCourseSubjectId=" & dtTempUsers1.Rows(Record).Item("TabCourseSubjectId") & " And EvaluationId=" & cboTerm.SelectedValue & "" & strSubSubjectCond & ""
                        dtGetUploadid = getDataTable(strQuery, conSchool, tranObj)
                        If dtGetUploadid.Rows.Count > 0 Then

                            S = dtGetUploadid.Rows(0)("UploadId")
                            If uNullStr(dtTempUsers1.Rows(Record).Item("TheoryMax")) <> "" Then
                                TeMax = uNullNum(dtTempUsers1.Rows(Record).Item("TheoryMax"))
                            Else
                                TeMax = uNullNum(dtTempUsers1.Rows(Record).Item("TEMax"))
                            End If

                            PeMax = uNullNum(dtTempUsers1.Rows(Record).Item("PEMax"))
                            CeMax = uNullNum(dtTempUsers1.Rows(Record).Item("CEMax"))
                            If PartId = 1 Then
                                If dtTempUsers1.Rows(Record).Item("SubSubjectId").ToString <> "" Then
                                    EntryMethod = "'S'"
                                Else
                                    EntryMethod = strSQL(uNullStr(dtTempUsers1.Rows(Record).Item("EntryMethod")).ToString)
                                End If

                            ElseIf PartId = 2 Then
                                If dtTempUsers1.Rows(Record).Item("Section").ToString = "HS" Then
                                    EntryMethod = "'S'"
                                Else
                                    EntryMethod = "'G'"
                                End If
                            Else
                                EntryMethod = "'G'"
                            End If
                            ' As in save, an existing record is refreshed only if it is downloaded
                            ' or failed; otherwise it stays as it is.
                            If isDownloaded(S, tranObj) = True Then
                                updateUploadMarkEntryeSSOnline(S, TeMax, CeMax, PeMax, EntryMethod, tranObj)

                            End If
                            If isFailed(S, tranObj) = True Then
                                updateFailedRecords(S, TeMax, CeMax, PeMax, EntryMethod, "QUEUED", tranObj)

                            End If
                        Else
                            ' The new-row branch builds the same column set as save, with the same
                            ' quoted literals.
                            S = getNewId("UploadId", "TabUploadMarkEntryeSSOnline", conSchool, tranObj)
                            htblData.Add("DownloadStatus", "'N'")
                            htblData.Add("IsJsonGenerated", "'N'")
                            htblData.Add("UploadId", S)
                            htblData.Add("StaffId", dtTempUsers1.Rows(Record).Item("StaffId"))
                            htblData.Add("DivisionId", dtTempUsers1.Rows(Record).Item("DivisionId"))
                            htblData.Add("TabCourseSubjectId", dtTempUsers1.Rows(Record).Item("TabCourseSubjectId"))
                            htblData.Add("SubSubjectId", uNullStr(dtTempUsers1.Rows(Record).Item("SubSubjectId")).ToString)
                            htblData.Add("EvaluationId", cboTerm.SelectedValue)
                            htblData.Add("UploadDate", strSQL(upDatestr))
                            If uNullStr(dtTempUsers1.Rows(Record).Item("TheoryMax")) <> "" Then
                                htblData.Add("TEMax", uNullStr(dtTempUsers1.Rows(Record).Item("TheoryMax")).ToString)
                            Else
                                htblData.Add("TEMax", uNullStr(dtTempUsers1.Rows(Record).Item("TEMax")).ToString)
                            End If

                            htblData.Add("PEMax", uNullStr(dtTempUsers1.Rows(Record).Item("PEMax")).ToString)
                            htblData.Add("CEMax", uNullStr(dtTempUsers1.Rows(Record).Item("CEMax")).ToString)
                            If PartId = 1 Then
                                If dtTempUsers1.Rows(Record).Item("SubSubjectId").ToString <> "" Then
                                    htblData.Add("EntryMethod", "'S'")
                                Else
                                    htblData.Add("EntryMethod", strSQL(uNullStr(dtTempUsers1.Rows(Record).Item("EntryMethod")).ToString))
                                End If

                            ElseIf PartId = 2 Then
                                If dtTempUsers1.Rows(Record).Item("Section").ToString = "HS" Then
                                    htblData.Add("EntryMethod", "'S'")
                                Else
                                    htblData.Add("EntryMethod", "'G'")
                                End If
                            Else
                                htblData.Add("EntryMethod", "'G'")
                            End If
                            If PartId = 1 Then
                                htblData.Add("TECaption", "'TE'")
                                htblData.Add("PECaption", "'PE'")
                            ElseIf PartId = 2 Then
                                If dtTempUsers1.Rows(Record).Item("Section").ToString = "HS" Then
                                    htblData.Add("TECaption", "'Score'")
                                Else
                                    htblData.Add("TECaption", "'Grade'")
                                End If
                                htblData.Add("PECaption", "'PE'")
                            Else
                                htblData.Add("TECaption", "'Grade'")
                                htblData.Add("PECaption", "'PE'")
                            End If
                            If PartId = 2 Then
                                If dtTempUsers1.Rows(Record).Item("Section").ToString <> "HS" Then
                                    htblData.Add("CECaption", "")
                                Else
                                    htblData.Add("CECaption", "'CE'")
                                End If

                            Else
                                htblData.Add("CECaption", "'CE'")
                            End If

                            htblData.Add("OnlineBatchImportId", "''")

                            saveRecords("TabUploadMarkEntryeSSOnline", htblData, "", conSchool, tranObj)

                            ' Cleared for the same reason as in save: the Hashtable is reused for
                            ' the next insert.
                            htblData.Clear()
                        End If
                    End If

                Next

            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads DownloadStatus for one UploadId and reports whether it is exactly "Y".
    ''' </summary>
    Private Function isDownloaded(ByVal id As Long, ByVal tranObj As OleDbTransaction) As Boolean
        Dim dtFailed As DataTable
        Dim DStatus As String
        dtFailed = getDataTable("SELECT DownloadStatus FROM TabUploadMarkEntryeSSOnline WHERE UploadId=" & id & "", conSchool, tranObj)
        If dtFailed.Rows.Count > 0 Then
            DStatus = dtFailed.Rows(0)("DownloadStatus").ToString
        End If
        ' When no row is found, DStatus is still Nothing, and comparing Nothing with "Y" gives
        ' False, so a missing record counts as not downloaded.
        If DStatus = "Y" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Rewrites the maxima and entry method of one upload record and resets IsJsonGenerated to 'N',
    ''' within tranObj.
    ''' </summary>
    Private Sub updateUploadMarkEntryeSSOnline(ByVal id As Long, ByVal TeMax As Long, ByVal CeMax As Long, ByVal PeMax As Long, ByVal EntryMethod As String, ByVal tranObj As OleDbTransaction)
        Dim comRecords As New OleDbCommand
        ' An id of 0 runs no statement, so nothing changes.
        If id <> 0 Then

            Dim strSQL As String
            ' EntryMethod is inserted as given, so callers pass it already quoted, for example
            ' "'S'"; the maxima are written as plain numbers, so TeMax 80, CeMax 20, PeMax 0 give
            ' "TEMax= 80,CEMax=20,PEMax=0".
            strSQL = "UPDATE TabUploadMarkEntryeSSOnline SET IsJsonGenerated = 'N' ,TEMax= " & TeMax & ",CEMax=" & CeMax & ",PEMax=" & PeMax & ",EntryMethod= " & EntryMethod & " WHERE UploadId =" & id & ""

            comRecords = New OleDbCommand(strSQL, conSchool, tranObj)
            comRecords.ExecuteNonQuery()
            comRecords.Dispose()


        End If

    End Sub

End Class
