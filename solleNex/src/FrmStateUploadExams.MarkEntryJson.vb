' Writes each mark-entry upload row still flagged IsJsonGenerated='N' to a single JSON array file
' in the installation's upload folder, reading through the caller's OleDb transaction. Each row
' becomes an object of header fields: offline ids, exam name, entry method, and TE/PE/CE maxima
' and captions. When students match, a StudentMarkEntryDetails array follows, built from the
' class-level dtMarkEntryDetails and dtStudent tables after a sub-subject or subject detail call.
' The JSON text is assembled by hand with Print, so commas and brackets hinge on strMasterKey and
' lastAdmissionNo acting as separator flags. Form-level values PartId, cboPart, cboTerm and
' txtInstllationId shape the output, and jsonCreated is incremented once per file written.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.Runtime.Serialization.Json
Partial Public Class FrmStateUploadExams
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' tranObj is passed to the main query and to both detail calls, so every read runs inside the
    ''' caller's transaction.
    ''' </summary>
    Private Sub generate_Json_MarkEntry(ByVal tranObj As OleDb.OleDbTransaction)
        Dim i As Long
        Dim j As Long
        Dim rnd = New Random
        Dim dtMarkEntry As DataTable
        Dim dvMarkEntry As New DataView
        Dim getMarkEntryQuery As String
        ' SubjectId comes from TabCourseSubject through the join. Only rows not yet exported are
        ' read, and an empty SubSubjectId later routes the row to subject-level details.
        getMarkEntryQuery = "Select TabCourseSubject.SubjectId As SubjectId, TabUploadMarkEntryeSSOnline.UploadId, TabUploadMarkEntryeSSOnline.StaffId, TabUploadMarkEntryeSSOnline.DivisionId, TabUploadMarkEntryeSSOnline.EntryMethod, TabUploadMarkEntryeSSOnline.SubSubjectId As SubSubjectId,
        TabUploadMarkEntryeSSOnline.EvaluationId, TabUploadMarkEntryeSSOnline.TEMax, TabUploadMarkEntryeSSOnline.PEMax, TabUploadMarkEntryeSSOnline.CEMax, TabUploadMarkEntryeSSOnline.TECaption, TabUploadMarkEntryeSSOnline.PECaption, TabUploadMarkEntryeSSOnline.TabCourseSubjectId As TabCourseSubjectId
        FROM TabCourseSubject INNER JOIN TabUploadMarkEntryeSSOnline ON TabCourseSubject.TabCourseSubjectId = TabUploadMarkEntryeSSOnline.TabCourseSubjectId
                WHERE (((TabUploadMarkEntryeSSOnline.[IsJsonGenerated])='N'))"

        dtMarkEntry = getDataTable(getMarkEntryQuery, conSchool, tranObj)
        Dim lastAdmissionNo, SubSubject As Long
        ' An empty strMasterKey marks that no object has been written yet, so the first object
        ' gets no leading comma.
        strMasterKey = ""

        If dtMarkEntry.Rows.Count > 0 Then
            ' Nothing is created unless at least one pending row exists. The folder path includes
            ' the installation id, and CreateDirectory leaves an existing folder in place.
            uploadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\"
            My.Computer.FileSystem.CreateDirectory(uploadFolder)
            ' Random.Next excludes its upper bound, so the suffix runs from 100000000 to
            ' 999999998, e.g. installation 7 gives "7_state_markentry483920174.json".
            strFileName = txtInstllationId.Text & "_state_markentry" & rnd.Next(100000000, 999999999) & ".json"
            fileNum = FreeFile()
            ' OpenMode.Output creates the file, or truncates it if the name already exists.
            FileOpen(fileNum, uploadFolder & strFileName, OpenMode.Output)
            ' The Finally releases the file number even when a write throws. The exception then
            ' leaves the method, so jsonCreated is not incremented for that file.
            Try
            ' Print adds no line break, so the whole array is written as one line built from
            ' fragments.
            Print(fileNum, "[")
            Dim dtResult As DataRow()
            For i = 0 To dtMarkEntry.Rows.Count - 1
                ' After the first object strMasterKey is always non-empty here, having been
                ' restored at the end of the previous row, so this writes the separator between
                ' objects.
                If strMasterKey <> "" Then
                    Print(fileNum, ",")
                End If

                Print(fileNum, "{")
                ' Offline ids are joined as text, not added: installation "12" and UploadId 345
                ' give 12345, written unquoted as a JSON number.
                Print(fileNum, """OfflineUploadId"":" & txtInstllationId.Text & dtMarkEntry.Rows(i)("UploadId").ToString & ",")
                Print(fileNum, """TabulationTypeCode"":""STATE"",")

                Print(fileNum, """OfflineDivisionId"":" & txtInstllationId.Text & dtMarkEntry.Rows(i)("DivisionId").ToString & ",")
                ' The part id comes from the combo box and is the same for every row in the file.
                Print(fileNum, """OfflinePartId"":" & txtInstllationId.Text & cboPart.SelectedValue.ToString & ",")
                Print(fileNum, """OfflineSubjectId"":" & txtInstllationId.Text & dtMarkEntry.Rows(i)("SubjectId").ToString & ",")
                Print(fileNum, """OfflineOptionSubjectId"": null,")
                ' A DBNull SubSubjectId gives "" from ToString, so the field becomes null and
                ' SubSubject 0, which selects subject-level details at the detail lookup.
                If dtMarkEntry.Rows(i)("SubSubjectId").ToString <> "" Then
                    Print(fileNum, """OfflineSubSubjectId"":" & txtInstllationId.Text & dtMarkEntry.Rows(i)("SubSubjectId").ToString & ",")
                    SubSubject = dtMarkEntry.Rows(i)("SubSubjectId")
                Else
                    Print(fileNum, """OfflineSubSubjectId"": null,")
                    SubSubject = 0
                End If
                Print(fileNum, """OfflineToolId"": null,")
                Print(fileNum, """OfflineStaffId"":" & txtInstllationId.Text & dtMarkEntry.Rows(i)("StaffId").ToString & ",")
                Print(fileNum, """ExamName"":""" & replaceJson(cboTerm.Text) & """,")

                ' Only "S" maps to Mark; any other value, including empty, yields Grade. MarkEntry
                ' is class-level and is read again in the student loop.
                If dtMarkEntry.Rows(i)("EntryMethod").ToString = "S" Then
                    MarkEntry = "Mark"
                Else
                    MarkEntry = "Grade"
                End If

                Print(fileNum, """EntryMethod"":""" & MarkEntry & """,")
                ' The TE header depends on the class-level PartId, not on the combo value written
                ' as OfflinePartId.
                If PartId = 1 Then
                    If MarkEntry = "Grade" Then
                        Print(fileNum, """TeCaption"":""TE"",")
                        Print(fileNum, """TeMax"": null,")
                    Else
                        If dtMarkEntry.Rows(i)("TEMax").ToString <> "" Then
                            If dtMarkEntry.Rows(i)("TEMax") <> 0 Then
                                ' The comma is inside the uNullStr argument, so the text handed to
                                ' it is e.g. "80," and is printed unquoted.
                                Print(fileNum, """TeMax"":" & uNullStr(dtMarkEntry.Rows(i)("TEMax").ToString & ","))
                                ' Apostrophes are removed from the caption before it is escaped
                                ' and quoted.
                                Print(fileNum, """TeCaption"":""" & replaceJson(dtMarkEntry.Rows(i)("TECaption").ToString.Replace("'", "")) & """,")
                            Else
                                Print(fileNum, """TeMax"": null,")
                                Print(fileNum, """TeCaption"":null,")
                            End If
                        Else
                            Print(fileNum, """TeMax"": null,")
                            Print(fileNum, """TeCaption"":null,")
                        End If
                    End If
                ElseIf PartId = 2 Then
                    If MarkEntry = "Mark" Then
                        Print(fileNum, """TeCaption"":""Score"",")
                    Else
                        Print(fileNum, """TeCaption"":""Grade"",")
                    End If
                    If dtMarkEntry.Rows(i)("TEMax").ToString <> "" Then
                        Print(fileNum, """TeMax"":" & uNullStr(dtMarkEntry.Rows(i)("TEMax").ToString & ","))
                    Else
                        Print(fileNum, """TeMax"":null,")
                    End If
                Else
                    ' Any other part gets a fixed Grade caption and no maximum.
                    Print(fileNum, """TeCaption"":""Grade"",")
                    Print(fileNum, """TeMax"":null,")
                End If

                ' A PE maximum appears only for Mark entry with a non-empty, non-zero PEMax, and
                ' the caption is then the fixed text "PE".
                If MarkEntry <> "Grade" Then
                    If dtMarkEntry.Rows(i)("PEMax").ToString <> "" Then
                        If dtMarkEntry.Rows(i)("PEMax") <> 0 Then
                            Print(fileNum, """PeMax"":" & uNullStr(dtMarkEntry.Rows(i)("PEMax").ToString & ","))
                            Print(fileNum, """PeCaption"":""PE"",")
                        Else
                            Print(fileNum, """PeMax"": null,")
                            Print(fileNum, """PeCaption"":null,")
                        End If
                    Else
                        Print(fileNum, """PeMax"": null,")
                        Print(fileNum, """PeCaption"":null,")
                    End If
                Else
                    Print(fileNum, """PeMax"": null,")
                    Print(fileNum, """PeCaption"":null,")
                End If

                ' CE header values can appear only for part 1. CeCaption is the last header field,
                ' so it has no trailing comma; the comma before the details key is written when
                ' the first student matches.
                If PartId = 1 Then
                    If MarkEntry = "Grade" Then
                        Print(fileNum, """CeMax"": null,")
                        Print(fileNum, """CeCaption"":""CE""")
                    Else
                        If dtMarkEntry.Rows(i)("CEMax").ToString <> "" Then
                            If dtMarkEntry.Rows(i)("CEMax") <> 0 Then
                                Print(fileNum, """CeMax"":" & uNullStr(dtMarkEntry.Rows(i)("CEMax").ToString & ","))
                                Print(fileNum, """CeCaption"":""CE""")
                            Else
                                Print(fileNum, """CeMax"":null,")
                                Print(fileNum, """CeCaption"":null")
                            End If
                        Else
                            Print(fileNum, """CeMax"":null,")
                            Print(fileNum, """CeCaption"":null")
                        End If
                    End If
                Else
                    Print(fileNum, """CeMax"":null,")
                    Print(fileNum, """CeCaption"":null")
                End If

                'Print the StudentMarkEntryDetails

                strMasterKey = "StudentMarkEntryDetails"

                ' These ids are taken from the current row so the detail call below can look up
                ' student marks for it.
                Dim Divisionid2, TabCourseSubjectId2, SubjectId2 As Long
                Divisionid2 = dtMarkEntry.Rows(i)("DivisionId")
                TabCourseSubjectId2 = dtMarkEntry.Rows(i)("TabCourseSubjectId")
                SubjectId2 = dtMarkEntry.Rows(i)("SubjectId")

                ' A non-zero SubSubject chooses the sub-subject lookup. The loop below then reads
                ' dtMarkEntryDetails and dtStudent, which that call is relied on to fill for this
                ' division and subject.
                If SubSubject <> 0 Then
                    getSubSubjectMarkEntryDetails(Divisionid2, TabCourseSubjectId2, tranObj, SubSubject)
                Else
                    getMarkEntryDetails(Divisionid2, TabCourseSubjectId2, tranObj, SubjectId2)
                End If

                If dtMarkEntryDetails.Rows.Count > 0 Then
                    If dtStudent.Rows.Count > 0 Then
                        ' Students are written in dtStudent order. Only those with a details row
                        ' are written, and only the first matching row, dtResult(0), is used.
                        For j = 0 To dtStudent.Rows.Count - 1
                            ' The filter is a numeric comparison such as "AdmissionNo=1043".
                            dtResult = dtMarkEntryDetails.Select("AdmissionNo=" & dtStudent.Rows(j)("AdmissionNo"))
                            If dtResult.Count > 0 Then
                                ' This is true only for the first matching student of the row. It
                                ' prints the comma after CeCaption and opens the array, and
                                ' strMasterKey is cleared once that student is written.
                                If strMasterKey <> "" Then
                                    Print(fileNum, ",")
                                    Print(fileNum, """" & strMasterKey & """:[")
                                End If
                                ' A non-zero lastAdmissionNo means a student object is already in this
                                ' array, so a comma is needed first. It is reset to 0 after each entry.
                                If lastAdmissionNo <> 0 Then
                                    Print(fileNum, ",")
                                End If
                                Print(fileNum, "{")
                                Print(fileNum, """OfflineStudentId"":" & txtInstllationId.Text & dtResult(0)("AdmissionNo").ToString & ",")
                                Print(fileNum, """Attendance"":""" & replaceJson(dtResult(0)("Attendance").ToString) & """,")
                                ' Whether practical marks exist decides which column supplies
                                ' TeMark.
                                Dim Practical As String = uNullStr(dtResult(0)("Practical"))
                                ' With a TEMax of 80, a Practical of 20 takes TeMark from Theory,
                                ' while a Practical of 0 or empty takes it from TEScore. An empty
                                ' or zero TEMax writes null.
                                If dtMarkEntry.Rows(i)("TEMax").ToString <> "" Then
                                    If dtMarkEntry.Rows(i)("TEMax") <> 0 Then
                                        If Practical <> "" Then
                                            If dtResult(0)("Practical") <> 0 Then
                                                If dtResult(0)("Theory").ToString <> "" Then
                                                    Print(fileNum, """TeMark"":" & dtResult(0)("Theory").ToString & ",")
                                                Else
                                                    Print(fileNum, """TeMark"":null,")
                                                End If
                                            Else
                                                If dtResult(0)("TEScore").ToString <> "" Then
                                                    Print(fileNum, """TeMark"":" & dtResult(0)("TEScore").ToString & ",")
                                                Else
                                                    Print(fileNum, """TeMark"":null,")
                                                End If
                                            End If
                                        Else
                                            If dtResult(0)("TEScore").ToString <> "" Then
                                                Print(fileNum, """TeMark"":" & dtResult(0)("TEScore").ToString & ",")
                                            Else
                                                Print(fileNum, """TeMark"":null,")
                                            End If
                                        End If
                                    Else
                                        Print(fileNum, """TeMark"":null,")
                                    End If
                                Else
                                    Print(fileNum, """TeMark"":null,")
                                End If

                                ' PeMark copies Practical unquoted, but only when PEMax is
                                ' non-empty and non-zero.
                                If dtMarkEntry.Rows(i)("PEMax").ToString <> "" Then
                                    If dtMarkEntry.Rows(i)("PEMax") <> 0 Then
                                        If dtResult(0)("Practical").ToString <> "" Then
                                            Print(fileNum, """PeMark"":" & dtResult(0)("Practical").ToString & ",")
                                        Else
                                            Print(fileNum, """PeMark"":null,")
                                        End If
                                    Else
                                        Print(fileNum, """PeMark"":null,")
                                    End If
                                Else
                                    Print(fileNum, """PeMark"":null,")
                                End If

                                If dtMarkEntry.Rows(i)("CEMax").ToString <> "" Then
                                    If dtMarkEntry.Rows(i)("CEMax") <> 0 Then
                                        If dtResult(0)("CEScore").ToString <> "" Then
                                            Print(fileNum, """CeMark"":" & dtResult(0)("CEScore").ToString & ",")
                                        Else
                                            Print(fileNum, """CeMark"":null,")
                                        End If
                                    Else
                                        Print(fileNum, """CeMark"":null,")
                                    End If
                                Else
                                    Print(fileNum, """CeMark"":null,")
                                End If

                                ' For Mark entry, TeGrade needs a non-zero TEMax; for Grade entry
                                ' it comes from TEGrade regardless of the maximum. Grades are
                                ' quoted and escaped, while marks are written unquoted.
                                If MarkEntry = "Mark" Then
                                    If dtMarkEntry.Rows(i)("TEMax").ToString <> "" Then
                                        If dtMarkEntry.Rows(i)("TEMax") <> 0 Then
                                            If dtResult(0)("TEGrade").ToString <> "" Then
                                                Print(fileNum, """TeGrade"":""" & replaceJson(dtResult(0)("TEGrade").ToString) & """,")
                                            Else
                                                Print(fileNum, """TeGrade"":null,")
                                            End If
                                        Else
                                            Print(fileNum, """TeGrade"":null,")
                                        End If
                                    Else
                                        Print(fileNum, """TeGrade"":null,")
                                    End If
                                Else
                                    If dtResult(0)("TEGrade").ToString <> "" Then
                                        Print(fileNum, """TeGrade"":""" & replaceJson(dtResult(0)("TEGrade").ToString) & """,")
                                    Else
                                        Print(fileNum, """TeGrade"":null,")
                                    End If
                                End If

                                ' PeGrade is written as null in every case.
                                Print(fileNum, """PeGrade"":null,")

                                ' CeGrade follows the same rule as TeGrade, using CEMax, and its
                                ' fragment also closes the student object with "}".
                                If MarkEntry = "Mark" Then
                                    If dtMarkEntry.Rows(i)("CEMax").ToString <> "" Then
                                        If dtMarkEntry.Rows(i)("CEMax") <> 0 Then
                                            If dtResult(0)("CEGrade").ToString <> "" Then
                                                Print(fileNum, """CeGrade"":""" & replaceJson(dtResult(0)("CEGrade").ToString) & """}")
                                            Else
                                                Print(fileNum, """CeGrade"":null}")
                                            End If
                                        Else
                                            Print(fileNum, """CeGrade"":null}")
                                        End If
                                    Else
                                        Print(fileNum, """CeGrade"":null}")
                                    End If
                                Else
                                    If dtResult(0)("CEGrade").ToString <> "" Then
                                        Print(fileNum, """CeGrade"":""" & replaceJson(dtResult(0)("CEGrade").ToString) & """}")
                                    Else
                                        Print(fileNum, """CeGrade"":null}")
                                    End If
                                End If

                                ' Keeping the admission number makes lastAdmissionNo non-zero, so
                                ' the next matching student of this row is preceded by a comma.
                                lastAdmissionNo = dtResult(0)("AdmissionNo")
                                strMasterKey = ""
                            End If
                        Next
                    End If

                End If

                ' Resetting lastAdmissionNo keeps the next row's array from starting with a comma.
                ' An empty strMasterKey here means at least one student was written, so the array
                ' is closed and the key restored. The check that follows then always holds and
                ' closes the row object; with no matching students, the object ends after
                ' CeCaption with no details key.
                lastAdmissionNo = 0
                If strMasterKey = "" Then
                    Print(fileNum, "]")
                    strMasterKey = "StudentMarkEntryDetails"
                End If
                If strMasterKey <> "" Then
                    Print(fileNum, "}")
                End If

            Next
            ' This closes the outer array that was opened before the first row.
            Print(fileNum, "]")
            Finally
                FileClose(fileNum)
            End Try
            ' jsonCreated counts files, not rows: it grows by one however many objects were
            ' written.
            jsonCreated = jsonCreated + 1
            dvMarkEntry.RowFilter = ""
            strMasterKey = ""
            If dtMarkEntry Is Nothing Then
                dtMarkEntry.Rows.Clear()
            End If
        End If
    End Sub

End Class
