Imports System.Data.OleDb
Imports System.IO
Imports Newtonsoft.Json

Partial Public Class frmUASUploadExams
    Inherits System.Windows.Forms.Form

#Region "Global Variable"

#End Region

#Region "Generate Json File"


    ''' <summary>
    ''' Writes one JSON array with an object per pending entry. Each object carries the entry's
    ''' header fields and, when marks exist, a StudentMarkEntryDetails array. No file is written
    ''' when nothing is pending.
    ''' </summary>
    Private Sub generate_Json_MarkEntry(ByVal tranObj As OleDbTransaction)
        ' i walks the entries and h walks the students. Both are Long, so the Rows indexers take
        ' them through implicit narrowing.
        Dim i As Long
        Dim n As Long
        Dim h As Long
        Dim ranNum As System.Random = New System.Random() 'generates random number

        Dim dtEntry As DataTable
        Dim courseSubjectId As Long
        Dim divisionId As Long
        Dim studentId As Long
        Dim subSubjectId As Long
        Dim voluntary As String
        Dim optionSubjectId As Long
        Dim masterKey As String

        Dim dvEntry As DataView = New DataView()

        ' strMasterKey doubles as the separator flag. Empty means no entry object has been written
        ' yet, so the first entry gets no leading comma.
        strMasterKey = ""

        ' Only entries still flagged IsJsonGenerated = 'N' are read. generate_Json_Exams runs the
        ' same query.
        Dim strUasEntry As String = "SELECT USACourseSubject.SubjectId, USAUploadMarkEntryeSSOnline." &
                "UploadId, USAUploadMarkEntryeSSOnline.StaffId, USAUploadMarkEntryeSSOnline.DivisionId," &
                " USAUploadMarkEntryeSSOnline.OptionSubjectId, USAUploadMarkEntryeSSOnline.SubSubjectId" &
                ", USAUploadMarkEntryeSSOnline.ToolId, USAUploadMarkEntryeSSOnline.TermId, USAUploadMarkEnt" &
                "ryeSSOnline.TrialId, USAUploadMarkEntryeSSOnline.TEMax, USAUploadMarkEntryeSSOnline.PEMax" &
                ", USAUploadMarkEntryeSSOnline.CEMax, USAUploadMarkEntryeSSOnline.TECaption, USAUploadMarkE" &
                "ntryeSSOnline.PECaption, USAUploadMarkEntryeSSOnline.CourseSubjectId" & vbCrLf &
                "        FROM USACourseSubject INNER JOIN USAUploadMarkEntryeSSOnline ON USACourseSubject.Cou" &
                "rseSubjectId = USAUploadMarkEntryeSSOnline.CourseSubjectId" & vbCrLf &
                "                WHERE (((USAUploadMarkEntryeSSOnline.[IsJsonGenerated])='N'))"
        ' The query runs inside tranObj, so it sees rows the caller has written in the same
        ' transaction.
        dtEntry = getDataTable(strUasEntry, conSchool, tranObj)
        ' With no pending rows the method returns without creating a folder or file and without
        ' touching jsonCreated.
        If dtEntry.Rows.Count > 0 Then

            uploadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\"
            ' CreateDirectory does nothing when the folder already exists, so repeated runs for
            ' the same installation share one folder.
            My.Computer.FileSystem.CreateDirectory(uploadFolder)

            ' The upper bound of Next is exclusive, so the suffix is a 9-digit number from
            ' 100000000 to 999999998, e.g. 12_uas_markentry482913775.json.
            strFileName = txtInstllationId.Text + "_uas_markentry" & ranNum.Next(100000000, 999999999).ToString & ".json"

            ' fileNum and strFileName are shared form fields. They stay valid after this method so
            ' the Catch block can close and delete the same file.
            fileNum = FreeFile()
            ' OpenMode.Output creates the file, replacing any file of the same name.
            FileOpen(fileNum, uploadFolder & strFileName, OpenMode.Output)
            ' The Try starts after FileOpen, so a failure to open the file leaves nothing to close
            ' or delete.
            Try

            ' Print adds no line break, so the whole file is a single line of JSON.
            Print(fileNum, "[")

            Dim drMarks() As DataRow

            ' Each pass writes one entry object. It always holds the header fields, and it holds
            ' the student array only when at least one student or tool mark is found.
            For i = 0 To dtEntry.Rows.Count - 1
                ' These are reset per entry, so a null column in this row cannot inherit the
                ' previous row's option, sub-subject or tool id.
                optionSubjectId = 0
                subSubjectId = 0
                toolId = 0

                ' A non-empty key means an earlier entry object was closed, so a comma goes before
                ' this one.
                If strMasterKey <> "" Then
                    Print(fileNum, ",")
                End If

                Print(fileNum, "{")

                ' Ids are the installation id and the local id joined as text and written
                ' unquoted. For example, installation 12 and UploadId 345 give 12345. The output
                ' is a valid JSON number only when both parts are digits.
                Print(fileNum, """OfflineUploadId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("UploadId").ToString & ",")
                Print(fileNum, """TabulationTypeCode"":""UAS"",")
                Print(fileNum, """OfflineDivisionId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("DivisionId").ToString & ",")
                ' cboPart must have a selection, or SelectedValue.ToString throws. The same part
                ' id is written for every entry in the file.
                Print(fileNum, """OfflinePartId"":" & txtInstllationId.Text & cboPart.SelectedValue.ToString & ",")
                Print(fileNum, """OfflineSubjectId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("SubjectId").ToString & ",")

                ' A DBNull column gives an empty string from ToString. That is written as JSON
                ' null and leaves the id at 0.
                If dtEntry.Rows(i).Item("OptionSubjectId").ToString <> "" Then
                    Print(fileNum, """OfflineOptionSubjectId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("OptionSubjectId").ToString & ",")
                    optionSubjectId = dtEntry.Rows(i).Item("OptionSubjectId")
                Else
                    Print(fileNum, """OfflineOptionSubjectId"": null,")
                End If

                If dtEntry.Rows(i).Item("SubSubjectId").ToString <> "" Then
                    Print(fileNum, """OfflineSubSubjectId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("SubSubjectId").ToString & ",")
                    subSubjectId = dtEntry.Rows(i).Item("SubSubjectId")
                Else
                    Print(fileNum, """OfflineSubSubjectId"": null,")
                End If

                If dtEntry.Rows(i).Item("ToolId").ToString <> "" Then
                    Print(fileNum, """OfflineToolId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("ToolId").ToString & ",")
                    toolId = dtEntry.Rows(i).Item("ToolId")
                Else
                    Print(fileNum, """OfflineToolId"": null,")
                    toolId = 0
                End If

                Print(fileNum, """OfflineStaffId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("StaffId").ToString & ",")
                ' The term and trial are taken from the combo box display text and joined by an
                ' underscore. For example, Term 1 and Trial 2 give Term 1_Trial 2, which is then
                ' passed through replaceJson.
                Print(fileNum, """ExamName"":""" & replaceJson(cboTerm.Text & "_" & cboTrial.Text) & """,")
                ' Apostrophes are removed from the caption before JSON escaping.
                Print(fileNum, """EntryMethod"":""" & replaceJson(dtEntry.Rows(i).Item("TECaption").ToString.Replace("'", "")) & """,")
                ' A maximum of 0 is sent as null rather than 0.
                If dtEntry.Rows(i).Item("TEMax") = 0 Then
                    Print(fileNum, """TeMax"":null,")
                Else
                    ' The maximum is written unquoted with its ToString form, so it must be
                    ' numeric for the JSON to parse.
                    Print(fileNum, """TeMax"":" & dtEntry.Rows(i).Item("TEMax").ToString & ",")
                End If
                ' Only the TE fields carry data in this tabulation. The PE and CE maxima and
                ' captions are always null.
                Print(fileNum, """PeMax"":null,")
                Print(fileNum, """CeMax"":null,")
                Print(fileNum, """TeCaption"":""" & replaceJson(dtEntry.Rows(i).Item("TECaption").ToString.Replace("'", "")) & """,")
                Print(fileNum, """PeCaption"":null,")
                ' No comma follows CeCaption. When students follow, the comma is written just
                ' before the StudentMarkEntryDetails key.
                Print(fileNum, """CeCaption"":null")

                ' Setting the key here arms the code below, so the first student written opens the
                ' array with a comma and this key.
                strMasterKey = "StudentMarkEntryDetails"

                ' courseSubjectId receives DivisionId and divisionId receives CourseSubjectId.
                ' Passed in that order, they land in the loaders' divId and courseSubId
                ' parameters.
                courseSubjectId = dtEntry.Rows(i).Item("DivisionId")
                divisionId = dtEntry.Rows(i).Item("CourseSubjectId")

                ' The loaders are used for their effect on dtStud, dtTrialMark and dtTool, which
                ' are read right after. A sub-subject takes precedence over an option subject.
                If toolId = 0 Then
                    If subSubjectId <> 0 Then
                        ' Passing 0 as the tool makes the loader read plain trial marks and leaves
                        ' dtTool unchanged.
                        getSubSubjectMarkEntryDetails(courseSubjectId, divisionId, subSubjectId, tranObj, 0)
                    Else
                        getMarkEntryDetails(courseSubjectId, divisionId, optionSubjectId, subSubjectId, tranObj, 0)
                    End If

                    ' Both tables must have rows. Otherwise no array is opened and the key stays
                    ' set, so the entry closes without StudentMarkEntryDetails.
                    If dtStud.Rows.Count > 0 Then
                        If dtTrialMark.Rows.Count > 0 Then

                            For h = 0 To dtStud.Rows.Count - 1
                                ' Only the first matching mark row per student is written, and
                                ' students without one are skipped. The filter compares
                                ' AdmissionNo unquoted, so it expects a numeric value.
                                drMarks = dtTrialMark.Select("AdmissionNo=" & dtStud.Rows(h).Item("AdmissionNo"))

                                If drMarks.Count > 0 Then
                                    If strMasterKey <> "" Then
                                        Print(fileNum, ",")
                                        Print(fileNum, """" & strMasterKey & """:[")
                                    End If

                                    ' studentId is non-zero only after a student object has been
                                    ' written for this entry, so it separates students with
                                    ' commas. It is reset to 0 after each entry.
                                    If studentId <> 0 Then
                                        ' The loaders return students ordered by class number and
                                        ' then name, so the array follows that order.
                                        Print(fileNum, ",")
                                    End If

                                    Print(fileNum, "{")

                                    masterKey = drMarks(0).Item("Mark").ToString

                                    ' The student id joins the installation id and AdmissionNo as
                                    ' text, e.g. 12 and 5071 give 125071.
                                    Print(fileNum, """OfflineStudentId"":" & txtInstllationId.Text & drMarks(0).Item("AdmissionNo").ToString & ",")
                                    Print(fileNum, """Attendance"":""" & replaceJson(drMarks(0).Item("Attendance").ToString) & """,")

                                    ' The mark query turns a null mark into empty text, which is
                                    ' written as null. Any other value is written unquoted and
                                    ' must be numeric text.
                                    If drMarks(0).Item("Mark").ToString <> "" Then
                                        Print(fileNum, """TeMark"":" & drMarks(0).Item("Mark").ToString & ",")
                                    Else
                                        Print(fileNum, """TeMark"":null,")
                                    End If

                                    Print(fileNum, """PeMark"":null,")
                                    Print(fileNum, """CeMark"":null,")

                                    ' GradeName is empty when the left join to the grade table
                                    ' finds no grade, and that case becomes null.
                                    If drMarks(0).Item("GradeName").ToString <> "" Then
                                        Print(fileNum, """TeGrade"":""" & replaceJson(drMarks(0).Item("GradeName").ToString) & """,")
                                    Else
                                        Print(fileNum, """TeGrade"":null,")
                                    End If

                                    Print(fileNum, """PeGrade"":null,")
                                    Print(fileNum, """CeGrade"":null}")

                                    ' Recording the student marks that a student object is open,
                                    ' so the next one is preceded by a comma.
                                    studentId = drMarks(0).Item("AdmissionNo")
                                    strMasterKey = ""
                                End If

                            Next

                        End If

                    End If


                Else
                    If subSubjectId <> 0 Then
                        getSubSubjectMarkEntryDetails(courseSubjectId, divisionId, subSubjectId, tranObj, toolId)
                    Else
                        getMarkEntryDetails(courseSubjectId, divisionId, optionSubjectId, subSubjectId, tranObj, toolId)
                    End If

                    If dtStud.Rows.Count > 0 Then
                        If dtTrialMark.Rows.Count > 0 Then
                            ' Sub-subject and whole-subject tool marks keep their tool id in
                            ' differently named columns, so the filter column follows the entry
                            ' type.
                            If subSubjectId <> 0 Then
                                ' Unlike the tool-less branch, this writes every mark row for the
                                ' first dtTool row's trial tool, not one row per student in
                                ' dtStud. dtTool must hold at least one row or Rows(0) throws.
                                drMarks = dtTrialMark.Select("CourseSubSubjectTrialToolId=" & dtTool.Rows(0).Item("CourseSubSubjectTrialToolId"))
                            Else
                                ' dtTool was just loaded with only this entry's tool, so Rows(0)
                                ' holds that tool's id.
                                drMarks = dtTrialMark.Select("CourseSubjectTrialToolId=" & dtTool.Rows(0).Item("CourseSubjectTrialToolId"))
                            End If

                            If drMarks.Count > 0 Then

                                ' The tool query returns one row per tool mark, so after filtering
                                ' on one tool each row is a student's mark for that tool.
                                For n = 0 To drMarks.Count - 1
                                    ' As in the tool-less branch, only the first row written opens
                                    ' the array with a comma and the key.
                                    If strMasterKey <> "" Then
                                        Print(fileNum, ",")
                                        Print(fileNum, """" & strMasterKey & """:[")
                                    End If

                                    If studentId <> 0 Then
                                        Print(fileNum, ",")
                                    End If

                                    Print(fileNum, "{")

                                    masterKey = drMarks(n).Item("ToolMark").ToString
                                    voluntary = drMarks(n).Item("Attendance").ToString

                                    Print(fileNum, """OfflineStudentId"":" & txtInstllationId.Text & drMarks(n).Item("AdmissionNo").ToString & ",")
                                    Print(fileNum, """Attendance"":""" & replaceJson(drMarks(n).Item("Attendance").ToString) & """,")

                                    If drMarks(n).Item("ToolMark").ToString <> "" Then
                                        ' ToolMark is text from the query, with an empty value for
                                        ' a null tool mark. It is written unquoted.
                                        Print(fileNum, """TeMark"":" & drMarks(n).Item("ToolMark").ToString & ",")
                                    Else
                                        Print(fileNum, """TeMark"":null,")
                                    End If


                                    Print(fileNum, """PeMark"":null,")
                                    Print(fileNum, """CeMark"":null,")

                                    ' The grade falls back from the tool's grade to the overall
                                    ' grade, then to null.
                                    If drMarks(n).Item("ToolGradeName").ToString <> "" Then
                                        Print(fileNum, """TeGrade"":""" & replaceJson(drMarks(n).Item("ToolGradeName").ToString) & """,")
                                    ElseIf drMarks(n).Item("GradeName").ToString <> "" Then
                                        Print(fileNum, """TeGrade"":""" & replaceJson(drMarks(n).Item("GradeName").ToString) & """,")
                                    Else
                                        Print(fileNum, """TeGrade"":null,")
                                    End If

                                    Print(fileNum, """PeGrade"":null,")
                                    Print(fileNum, """CeGrade"":null}")

                                    studentId = drMarks(n).Item("AdmissionNo")
                                    strMasterKey = ""
                                Next

                            End If

                        End If
                    End If

                End If
                ' Cleared so the first student of the next entry gets no leading comma.
                studentId = 0

                ' Empty here means at least one student opened the array, so it is closed and the
                ' key restored. The restored value then gives the next entry its leading comma.
                ' With no students, the entry has no StudentMarkEntryDetails key at all.
                If strMasterKey = "" Then
                    ' The array is closed only if it was opened. Restoring the key means the next
                    ' entry is preceded by a comma.
                    Print(fileNum, "]")
                    strMasterKey = "StudentMarkEntryDetails"
                End If

                ' By this point strMasterKey is never empty, so every entry object is closed.
                If strMasterKey <> "" Then
                    Print(fileNum, "}")
                End If

            Next

            ' For two entries where only the first has students, the file reads
            ' [{...,"StudentMarkEntryDetails":[{...},{...}]},{...}].
            Print(fileNum, "]")

            ' FileClose flushes the output and frees fileNum for FreeFile to hand out again.
            FileClose(fileNum)
            Catch
                ' The file is closed before deleting, because an open handle would block
                ' File.Delete. Deleting leaves no truncated JSON in the upload folder.
                FileClose(fileNum)
                File.Delete(uploadFolder & strFileName)
                ' The original exception is rethrown, so the caller still sees the failure and
                ' keeps control of tranObj.
                Throw
            End Try

            ' Here jsonCreated goes up once per file written. generate_Json_Exams instead counts
            ' each entry it writes.
            jsonCreated += 1

            dvEntry.RowFilter = ""
            strMasterKey = ""

            If dtEntry Is Nothing Then
                dtEntry.Rows.Clear()
            End If

            If dtTrialMark Is Nothing Then
                dtTrialMark.Rows.Clear()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes a JSON array with an object of header fields for each pending entry whose mark lookup
    ''' returns no rows. No file is written when nothing is pending.
    ''' </summary>
    Private Sub generate_Json_Exams(ByVal tranObj As OleDbTransaction)
        Dim i As Long
        Dim ranNum As System.Random = New System.Random() 'generates random number
        Dim dtEntry As DataTable
        Dim courseSubjectId As Long
        Dim divisionId As Long
        Dim subjectId As Long
        Dim subSubjectId As Long
        Dim optionSubjectId As Long

        Dim dvEntry As DataView = New DataView()

        ' Empty means no entry has been written yet, so the first one written gets no leading
        ' comma.
        strMasterKey = ""

        Dim strUasEntry As String = "SELECT USACourseSubject.SubjectId, USAUploadMarkEntryeSSOnline." &
                "UploadId, USAUploadMarkEntryeSSOnline.StaffId, USAUploadMarkEntryeSSOnline.DivisionId," &
                " USAUploadMarkEntryeSSOnline.OptionSubjectId, USAUploadMarkEntryeSSOnline.SubSubjectId" &
                ", USAUploadMarkEntryeSSOnline.ToolId, USAUploadMarkEntryeSSOnline.TermId, USAUploadMarkEnt" &
                "ryeSSOnline.TrialId, USAUploadMarkEntryeSSOnline.TEMax, USAUploadMarkEntryeSSOnline.PEMax" &
                ", USAUploadMarkEntryeSSOnline.CEMax, USAUploadMarkEntryeSSOnline.TECaption, USAUploadMarkE" &
                "ntryeSSOnline.PECaption, USAUploadMarkEntryeSSOnline.CourseSubjectId" & vbCrLf &
                "        FROM USACourseSubject INNER JOIN USAUploadMarkEntryeSSOnline ON USACourseSubject.Cou" &
                "rseSubjectId = USAUploadMarkEntryeSSOnline.CourseSubjectId" & vbCrLf &
                "                WHERE (((USAUploadMarkEntryeSSOnline.[IsJsonGenerated])='N'))"
        ' This is the same pending-entry query as in generate_Json_MarkEntry, so both methods walk
        ' the same rows.
        dtEntry = getDataTable(strUasEntry, conSchool, tranObj)
        If dtEntry.Rows.Count > 0 Then
            uploadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & txtInstllationId.Text & "\"
            My.Computer.FileSystem.CreateDirectory(uploadFolder)

            ' The file name follows the same pattern as the mark-entry file, with a new random
            ' suffix from this call's own Random instance.
            strFileName = txtInstllationId.Text + "_uas_markentry" & ranNum.Next(100000000, 999999999).ToString & ".json"

            fileNum = FreeFile()
            FileOpen(fileNum, uploadFolder & strFileName, OpenMode.Output)
            Try

            Print(fileNum, "[")

            ' The option, sub-subject and tool ids go into locals first, because the mark lookup
            ' must run before deciding whether the entry is written at all.
            For i = 0 To dtEntry.Rows.Count - 1
                ' The shared toolId is reset for each entry. It is set again only if the entry is
                ' written.
                toolId = 0
                Dim optSubjId As Long = 0
                Dim subSubjId As Long = 0
                Dim toolIdz As Long = 0

                ' The same positional mapping applies here: DivisionId reaches the loaders as
                ' divId and CourseSubjectId as courseSubId.
                courseSubjectId = dtEntry.Rows(i).Item("DivisionId")
                divisionId = dtEntry.Rows(i).Item("CourseSubjectId")

                ' A DBNull column gives empty text, which maps to 0. In the lookup, 0 means no
                ' option, no sub-subject or no tool.
                If dtEntry.Rows(i).Item("OptionSubjectId").ToString <> "" Then
                    optSubjId = dtEntry.Rows(i).Item("OptionSubjectId")
                Else
                    optSubjId = 0
                End If

                If dtEntry.Rows(i).Item("SubSubjectId").ToString <> "" Then
                    subSubjId = dtEntry.Rows(i).Item("SubSubjectId")
                Else
                    subSubjId = 0
                End If

                If dtEntry.Rows(i).Item("ToolId").ToString <> "" Then
                    toolIdz = dtEntry.Rows(i).Item("ToolId")
                Else
                    toolIdz = 0
                End If

                ' Each loader replaces dtTrialMark, so the count checked below reflects only this
                ' entry's lookup.
                If toolIdz <> 0 Then
                    If subSubjId <> 0 Then
                        getSubSubjectMarkEntryDetails(courseSubjectId, divisionId, subSubjId, tranObj, toolIdz)
                    Else
                        getMarkEntryDetails(courseSubjectId, divisionId, optSubjId, subSubjId, tranObj, toolIdz)
                    End If

                Else
                    If subSubjId <> 0 Then
                        getSubSubjectMarkEntryDetails(courseSubjectId, divisionId, subSubjId, tranObj, 0)
                    Else
                        getMarkEntryDetails(courseSubjectId, divisionId, optSubjId, subSubjId, tranObj, 0)
                    End If
                End If

                ' Only entries whose mark lookup returned no rows are written here, each as header
                ' fields without a student array.
                If dtTrialMark.Rows.Count = 0 Then
                    ' The key is set after each written entry, so a comma separates the written
                    ' entries even when skipped entries fall between them.
                    If strMasterKey <> "" Then
                        Print(fileNum, ",")
                    End If

                    Print(fileNum, "{")

                    ' The header fields match those of generate_Json_MarkEntry, including the
                    ' installation-prefixed unquoted ids and the null PE and CE fields.
                    Print(fileNum, """OfflineUploadId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("UploadId").ToString & ",")
                    Print(fileNum, """TabulationTypeCode"":""UAS"",")
                    Print(fileNum, """OfflineDivisionId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("DivisionId").ToString & ",")
                    ' cboPart must have a selection here too, or SelectedValue.ToString throws.
                    Print(fileNum, """OfflinePartId"":" & txtInstllationId.Text & cboPart.SelectedValue.ToString & ",")
                    Print(fileNum, """OfflineSubjectId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("SubjectId").ToString & ",")

                    If dtEntry.Rows(i).Item("OptionSubjectId").ToString <> "" Then
                        Print(fileNum, """OfflineOptionSubjectId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("OptionSubjectId").ToString & ",")
                        optionSubjectId = dtEntry.Rows(i).Item("OptionSubjectId")
                    Else
                        Print(fileNum, """OfflineOptionSubjectId"": null,")
                    End If

                    If dtEntry.Rows(i).Item("SubSubjectId").ToString <> "" Then
                        Print(fileNum, """OfflineSubSubjectId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("SubSubjectId").ToString & ",")
                        subSubjectId = dtEntry.Rows(i).Item("SubSubjectId")
                    Else
                        Print(fileNum, """OfflineSubSubjectId"": null,")
                    End If

                    If dtEntry.Rows(i).Item("ToolId").ToString <> "" Then
                        Print(fileNum, """OfflineToolId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("ToolId").ToString & ",")
                        toolId = dtEntry.Rows(i).Item("ToolId")
                    Else
                        Print(fileNum, """OfflineToolId"": null,")
                        toolId = 0
                    End If

                    Print(fileNum, """OfflineStaffId"":" & txtInstllationId.Text & dtEntry.Rows(i).Item("StaffId").ToString & ",")
                    Print(fileNum, """ExamName"":""" & replaceJson(cboTerm.Text & "_" & cboTrial.Text) & """,")
                    Print(fileNum, """EntryMethod"":""" & replaceJson(dtEntry.Rows(i).Item("TECaption").ToString.Replace("'", "")) & """,")
                    ' A maximum of 0 is written as null, as in the mark-entry file.
                    If dtEntry.Rows(i).Item("TEMax") = 0 Then

                        Print(fileNum, """TeMax"":null,")
                    Else
                        Print(fileNum, """TeMax"":" & dtEntry.Rows(i).Item("TEMax").ToString & ",")
                    End If
                    Print(fileNum, """PeMax"":null,")
                    Print(fileNum, """CeMax"":null,")
                    Print(fileNum, """TeCaption"":""" & replaceJson(dtEntry.Rows(i).Item("TECaption").ToString.Replace("'", "")) & """,")
                    Print(fileNum, """PeCaption"":null,")
                    ' CeCaption closes the object's fields with no trailing comma, because no
                    ' student array follows here.
                    Print(fileNum, """CeCaption"":null")

                    ' Set so the next written entry is preceded by a comma.
                    strMasterKey = "StudentMarkEntryDetails"
                    If strMasterKey = "" Then
                        strMasterKey = "StudentMarkEntryDetails"
                    End If

                    ' The key was set just above, so this always closes the object.
                    If strMasterKey <> "" Then
                        Print(fileNum, "}")
                    End If
                    ' Counts each written entry, so a run where every entry has marks leaves
                    ' jsonCreated unchanged.
                    jsonCreated += 1
                End If
            Next

            ' When no entry qualifies, the file is still created and holds just [].
            Print(fileNum, "]")

            FileClose(fileNum)
            Catch
                ' The partly written file is closed and deleted before the exception is rethrown,
                ' as in generate_Json_MarkEntry.
                FileClose(fileNum)
                File.Delete(uploadFolder & strFileName)
                Throw
            End Try

            dvEntry.RowFilter = ""
            ' Cleared so a later call starts with no pending separator.
            strMasterKey = ""

            If dtEntry Is Nothing Then
                dtEntry.Rows.Clear()
            End If

            If dtTrialMark Is Nothing Then
                dtTrialMark.Rows.Clear()
            End If

        End If

    End Sub
#End Region
End Class
