Imports telviLioOnline
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Partial Public Class FrmStateUploadExams
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one JSON file holding an array of exam objects. Each object is built from a
    ''' TabUploadMarkEntryeSSOnline row whose JSON is not yet generated. The rows are read through
    ''' the caller's transaction, so rows saved earlier in that transaction are included. Nothing is
    ''' written when no such row exists.
    ''' </summary>
    Private Sub generate_Json_Exams(ByVal tranObj As OleDb.OleDbTransaction)

        Dim intRecordCount As Long
        Dim rnd As New Random
        Dim view As New DataView

        Dim i As Long
        Dim j As Long
        Dim k As Long
        Dim SubSubjectId As Long
        ' The join to TabCourseSubject supplies SubjectId. The filter IsJsonGenerated='N' also
        ' picks up rows that updateFailedRecords has reset to 'N'.
        Dim strQuery As String = "Select TabCourseSubject.SubjectId As SubjectId, TabUploadMarkEntryeSSOnline.UploadId, TabUploadMarkEntryeSSOnline.StaffId, TabUploadMarkEntryeSSOnline.DivisionId, TabUploadMarkEntryeSSOnline.EntryMethod, TabUploadMarkEntryeSSOnline.SubSubjectId As SubSubjectId,
        TabUploadMarkEntryeSSOnline.EvaluationId, TabUploadMarkEntryeSSOnline.TEMax, TabUploadMarkEntryeSSOnline.PEMax, TabUploadMarkEntryeSSOnline.CEMax, TabUploadMarkEntryeSSOnline.TECaption, TabUploadMarkEntryeSSOnline.PECaption, TabUploadMarkEntryeSSOnline.TabCourseSubjectId As TabCourseSubjectId
        FROM TabCourseSubject INNER JOIN TabUploadMarkEntryeSSOnline ON TabCourseSubject.TabCourseSubjectId = TabUploadMarkEntryeSSOnline.TabCourseSubjectId
                WHERE (((TabUploadMarkEntryeSSOnline.[IsJsonGenerated])='N'))"
        Dim dtExams As New DataTable
        dtExams = getDataTable(strQuery, conSchool, tranObj)
        ' strMasterKey doubles as a "first object written" flag. It must be empty here so the
        ' first object gets no leading comma.
        strMasterKey = ""
        If dtExams.Rows.Count > 0 Then
            ' The folder ends in the installation id, so each installation writes to its own
            ' subfolder. CreateDirectory does not fail when the folder already exists.
            uploadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\UPLOADS\" & Me.txtInstllationId.Text & "\"
            My.Computer.FileSystem.CreateDirectory(uploadFolder)


            ' rnd.Next(100000000, 999999999) returns 100000000 to 999999998, so the suffix is
            ' always nine digits. With installation id "7", a name looks like
            ' "7_state_markentry123456789.json".
            strFileName = Me.txtInstllationId.Text & "_state_markentry" & rnd.Next(100000000, 999999999) & ".json"

            ' FreeFile returns an unused file number. The same number is used for every Print and
            ' for FileClose.
            fileNum = FreeFile()

            FileOpen(fileNum, uploadFolder & strFileName, OpenMode.Output)
            ' The Finally block closes the file even when a row throws part way through, so the
            ' handle is never left open.
            Try
            Print(fileNum, "[")
            ' Each iteration fills the mark-entry tables for the row's division and subject, then
            ' may write one object.
            For intRecordCount = 0 To dtExams.Rows.Count - 1
                i = dtExams.Rows(intRecordCount)("DivisionId")
                j = dtExams.Rows(intRecordCount)("TabCourseSubjectId")
                k = dtExams.Rows(intRecordCount)("SubjectId")
                ' A blank SubSubjectId becomes 0. That selects the subject-level query with
                ' SubjectId; any other value selects the sub-subject query.
                If Not dtExams.Rows(intRecordCount)("SubSubjectId").ToString() = "" Then
                    SubSubjectId = dtExams.Rows(intRecordCount)("SubSubjectId")
                Else
                    SubSubjectId = 0
                End If

                If SubSubjectId <> 0 Then
                    getSubSubjectMarkEntryDetails(i, j, tranObj, SubSubjectId)
                Else
                    getMarkEntryDetails(i, j, tranObj, k)
                End If
                ' An object is written only when the mark-entry query for this row returns no
                ' rows.
                If dtMarkEntryDetails.Rows.Count = 0 Then

                    ' Every object except the first is preceded by a comma. For two exams the
                    ' output is "[", "{…}", ",", "{…}", "]".
                    If Not strMasterKey = "" Then
                        Print(fileNum, ",")
                    End If
                    Print(fileNum, "{")
                    ' Offline ids are the installation id followed by the local id, with no
                    ' separator. Installation "7" and UploadId 12 give 712, the same form
                    ' isEnableUpload builds into strUploadIds.
                    Print(fileNum, """" & "OfflineUploadId" & """" & ":" & txtInstllationId.Text & dtExams.Rows(intRecordCount)("UploadId").ToString & ",")
                    Print(fileNum, """" & "TabulationTypeCode" & """" & ":" & """" & "STATE" & """" & ",")

                    Print(fileNum, """" & "OfflineDivisionId" & """" & ":" & txtInstllationId.Text & dtExams.Rows(intRecordCount)("DivisionId").ToString & ",")
                    ' The part id and the exam name come from the combos, not from the row, so
                    ' every object in the file shares them.
                    Print(fileNum, """" & "OfflinePartId" & """" & ":" & txtInstllationId.Text & cboPart.SelectedValue.ToString & ",")
                    Print(fileNum, """" & "OfflineSubjectId" & """" & ":" & txtInstllationId.Text & dtExams.Rows(intRecordCount)("SubjectId").ToString & ",")

                    ' OfflineOptionSubjectId and OfflineToolId are always written as null.
                    Print(fileNum, """" & "OfflineOptionSubjectId" & """" & ":" & " null,")
                    If Not dtExams.Rows(intRecordCount)("SubSubjectId").ToString = "" Then
                        Print(fileNum, """" & "OfflineSubSubjectId" & """" & ":" & txtInstllationId.Text & dtExams.Rows(intRecordCount)("SubSubjectId").ToString & ",")
                        SubSubjectId = dtExams.Rows(intRecordCount)("SubSubjectId")
                    Else
                        Print(fileNum, """" & "OfflineSubSubjectId" & """" & ":" & " null,")
                    End If
                    Print(fileNum, """" & "OfflineToolId" & """" & ":" & " null,")
                    Print(fileNum, """" & "OfflineStaffId" & """" & ":" & txtInstllationId.Text & dtExams.Rows(intRecordCount)("StaffId").ToString & ",")
                    ' cboTerm.Text goes through replaceJson because it is free text placed inside
                    ' quotes.
                    Print(fileNum, """" & "ExamName" & """" & ":" & """" & replaceJson(cboTerm.Text) & """" & ",")
                    ' Only EntryMethod "S" means marks; any other value, including blank, is sent
                    ' as "Grade". MarkEntry keeps this value after the loop ends.
                    If dtExams.Rows(intRecordCount)("EntryMethod").ToString = "S" Then
                        MarkEntry = "Mark"
                    Else
                        MarkEntry = "Grade"
                    End If
                    ' The TE, PE and CE pairs that follow depend on PartId and on whether the
                    ' entry is marks or grades.
                    Print(fileNum, """" & "EntryMethod" & """" & ":" & """" & MarkEntry & """" & ",")
                    '''''''''''''''''''''''''''''''''''''''''''''''''''' Json Exam Entry Details'''''''''''''''''''''''''''''''
                    If PartId = 1 Then
                        If MarkEntry = "Grade" Then
                            Print(fileNum, """" & "TeCaption" & """" & ":" & """" & "TE" & """" & ",")
                            Print(fileNum, """" & "TeMax" & """" & ":" & " null,")
                        Else
                            ' For part 1 with marks, a blank or zero TEMax writes both TeMax and
                            ' TeCaption as null. Only a non-zero maximum sends its caption.
                            If Not dtExams.Rows(intRecordCount)("TEMax").ToString = "" Then
                                If Not dtExams.Rows(intRecordCount)("TEMax") = 0 Then
                                    Print(fileNum, """" & "TeMax" & """" & ":" & uNullStr(dtExams.Rows(intRecordCount)("TEMax").ToString & ","))

                                    ' Apostrophes are stripped from the caption first, then the
                                    ' caption is JSON-escaped.
                                    Print(fileNum, """" & "TeCaption" & """" & ":" & """" & replaceJson(dtExams.Rows(intRecordCount)("TECaption").ToString.Replace("'", "")) & """" & ",")
                                Else
                                    Print(fileNum, """" & "TeMax" & """" & ":" & " null,")
                                    Print(fileNum, """" & "TeCaption" & """" & ":" & "null,")

                                End If
                            Else
                                Print(fileNum, """" & "TeMax" & """" & ":" & " null,")
                                Print(fileNum, """" & "TeCaption" & """" & ":" & "null,")
                            End If
                        End If

                    ElseIf PartId = 2 Then
                        ' Part 2 always sends a fixed caption, "Score" for marks and "Grade" for
                        ' grades. Unlike part 1, a TEMax of 0 is still written as a value.
                        If MarkEntry = "Mark" Then
                            Print(fileNum, """" & "TeCaption" & """" & ":" & """" & "Score" & """" & ",")
                        Else
                            Print(fileNum, """" & "TeCaption" & """" & ":" & """" & "Grade" & """" & ",")
                        End If
                        If Not dtExams.Rows(intRecordCount)("TEMax").ToString = "" Then

                            Print(fileNum, """" & "TeMax" & """" & ":" & uNullStr(dtExams.Rows(intRecordCount)("TEMax").ToString & ","))
                        Else

                            Print(fileNum, """" & "TeMax" & """" & ":" & "null,")

                        End If
                    Else
                        ' Any PartId other than 1 or 2 is sent as a grade with no maximum.
                        Print(fileNum, """" & "TeCaption" & """" & ":" & """" & "Grade" & """" & ",")
                        Print(fileNum, """" & "TeMax" & """" & ":" & "null,")
                    End If

                    ' PE values are sent only for mark entry with a non-blank, non-zero PEMax,
                    ' under the fixed caption "PE". Every other case writes both fields as null.
                    If Not MarkEntry = "Grade" Then
                        If Not dtExams.Rows(intRecordCount)("PEMax").ToString = "" Then
                            If Not dtExams.Rows(intRecordCount)("PEMax") = 0 Then

                                Print(fileNum, """" & "PeMax" & """" & ":" & uNullStr(dtExams.Rows(intRecordCount)("PEMax").ToString & ","))
                                Print(fileNum, """" & "PeCaption" & """" & ":" & """" & "PE" & """" & ",")

                            Else
                                Print(fileNum, """" & "PeMax" & """" & ":" & " null,")
                                Print(fileNum, """" & "PeCaption" & """" & ":" & "null,")

                            End If
                        Else

                            Print(fileNum, """" & "PeMax" & """" & ":" & " null,")
                            Print(fileNum, """" & "PeCaption" & """" & ":" & "null,")

                        End If
                    Else
                        Print(fileNum, """" & "PeMax" & """" & ":" & " null,")
                        Print(fileNum, """" & "PeCaption" & """" & ":" & "null,")
                    End If

                    ' CE is the last pair in the object, so its caption has no trailing comma
                    ' before the closing brace. Only part 1 can send a CE maximum; every other
                    ' part writes nulls.
                    If PartId = 1 Then
                        If MarkEntry = "Grade" Then

                            Print(fileNum, """" & "CeMax" & """" & ":" & " null,")
                            Print(fileNum, """" & "CeCaption" & """" & ":" & """" & "CE" & """")
                        Else
                            If Not dtExams.Rows(intRecordCount)("CEMax").ToString = "" Then
                                If Not dtExams.Rows(intRecordCount)("CEMax") = 0 Then
                                    Print(fileNum, """" & "CeMax" & """" & ":" & uNullStr(dtExams.Rows(intRecordCount)("CEMax").ToString & ","))
                                    Print(fileNum, """" & "CeCaption" & """" & ":" & """" & "CE" & """")

                                Else
                                    Print(fileNum, """" & "CeMax" & """" & ":" & "null,")
                                    Print(fileNum, """" & "CeCaption" & """" & ":" & "null")

                                End If
                            Else
                                Print(fileNum, """" & "CeMax" & """" & ":" & "null,")
                                Print(fileNum, """" & "CeCaption" & """" & ":" & "null")

                            End If
                        End If

                    Else
                        Print(fileNum, """" & "CeMax" & """" & ":" & "null,")
                        Print(fileNum, """" & "CeCaption" & """" & ":" & "null")
                    End If


                    ' Setting the key here makes the next object start with a comma.
                    strMasterKey = "StudentMarkEntryDetails"

                    If strMasterKey = "" Then
                        strMasterKey = "StudentMarkEntryDetails"
                    End If

                    If Not strMasterKey = "" Then
                        Print(fileNum, "}")
                    End If
                    ' jsonCreated counts the objects written. Callers test it against zero to
                    ' decide whether anything needs uploading, and refreshForm resets it.
                    jsonCreated = jsonCreated + 1

                End If
            Next
            ' The closing bracket is written even when no object was written, which leaves an
            ' empty array.
            Print(fileNum, "]")
            Finally
                FileClose(fileNum)
            End Try
            view.RowFilter = ""

            ' The flag is cleared so a later call starts its array without a leading comma.
            strMasterKey = ""
            If dtExams Is Nothing Then
                dtExams.Rows.Clear()
            End If


        End If
    End Sub

    ''' <summary>
    ''' Resets a row to IsJsonGenerated 'N' with new maxima and a status, so the next
    ''' generate_Json_Exams run picks it up again.
    ''' </summary>
    Private Sub updateFailedRecords(ByVal id As Long, ByVal TeMax As String, ByVal CeMax As String, ByVal PeMax As String, ByVal EntryType As String, ByVal status As String, ByVal tranObj As OleDb.OleDbTransaction)
        ' TeMax, CeMax, PeMax and EntryType are inserted as given, with no quoting, while status
        ' goes through strSQL. Callers must pass SQL-ready literals, for example 'S' with its
        ' quotes for EntryType.
        Dim sadaman_insert_commd2 As String = "UPDATE TabUploadMarkEntryeSSOnline SET IsJsonGenerated = 'N' ,TEMax= " & TeMax & ",CEMax=" & CeMax & ",PEMax=" & PeMax & ",EntryMethod= " & EntryType & " , UploadStatus = " & strSQL(status) & " WHERE UploadId =" & id & ""
        Dim AddGrpAppSqlCommand1 As OleDb.OleDbCommand = New OleDb.OleDbCommand(sadaman_insert_commd2, conSchool, tranObj)

        AddGrpAppSqlCommand1.ExecuteNonQuery()
        AddGrpAppSqlCommand1.Dispose()
    End Sub

    ''' <summary>
    ''' Reads the status inside the caller's transaction, so uncommitted changes in that transaction
    ''' are visible.
    ''' </summary>
    Private Function isFailed(ByVal id As Long, ByVal tranObj As OleDb.OleDbTransaction) As Boolean
        Dim strSQL As String = "SELECT UploadStatus FROM TabUploadMarkEntryeSSOnline WHERE UploadId=" & id & ""
        Dim dt As DataTable = getDataTable(strSQL, conSchool, tranObj)
        Dim status As String
        If dt.Rows.Count > 0 Then
            status = dt.Rows(0)("UploadStatus").ToString
        End If
        ' A missing row leaves status unset, and the comparison then yields False. True comes only
        ' from a row whose status is exactly "FAILED".
        If status = "FAILED" Then
            isFailed = True
        Else
            isFailed = False

        End If

    End Function

    ''' <summary>
    ''' Backslashes are doubled first, so the backslashes added by the later replacements are not
    ''' doubled again. For example, a"b/c becomes a\"b\/c.
    ''' </summary>
    Private Function replaceJson(ByVal strInput As String) As String
        If Not strInput Is Nothing Then
            If strInput.Contains("\") Then
                strInput = Replace(strInput, "\", "\\")

            End If
            If strInput.Contains("/") Then
                strInput = Replace(strInput, "/", "\/")
            End If
            If strInput.Contains("""") Then
                strInput = Replace(strInput, """", "\""")
            End If
        End If
        replaceJson = strInput
    End Function

    ''' <summary>
    ''' Fills two form-level tables as side effects: dtStudent holds the class roster, and
    ''' dtMarkEntryDetails holds the tabulated entries for the subject and term.
    ''' </summary>
    Private Sub getMarkEntryDetails(ByVal divId As Long, ByVal courseSubId As Long, ByVal tranObj As OleDb.OleDbTransaction, ByVal SubjectId As Long)
        Dim strQuery As String

        ' The course filter follows the cboCourse sentinels. The all-courses value applies no
        ' course filter, the custom value uses the comma list in cboCourse.Tag inside IN (...),
        ' and any other value filters on that course id.
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue <> gCnstCustom Then
                ' The empty aliased columns give dtStudent placeholder columns for attendance,
                ' mark, grade and related values.
                strQuery = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId FROM Students  WHERE Students.CourseID=" & cboCourse.SelectedValue & " AND Students.DivisionID=" & divId & ""
            Else
                strQuery = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId FROM Students  WHERE Students.CourseID IN (" & cboCourse.Tag & ") AND Students.DivisionID=" & divId & ""
            End If
        Else
            strQuery = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId FROM Students  WHERE  Students.DivisionID=" & divId & ""
        End If
        strQuery = strQuery & " ORDER BY ClassNo,Name "
        If tranObj Is Nothing Then
            dtStudent = getDataTable(strQuery, conSchool, Nothing)
        Else
            dtStudent = getDataTable(strQuery, conSchool, tranObj)
        End If

        ' The detail filter follows MarkEntry as it stands when this is called. In
        ' generate_Json_Exams, MarkEntry is assigned only after this call, so there it holds the
        ' value from the preceding row or earlier state.
        If MarkEntry = "Mark" Then
            ' Mark entry keeps rows with a positive TE or CE score, a non-empty Grade, or
            ' attendance 'A'. Grade entry keeps rows with a non-empty TE or CE grade, or
            ' attendance 'A'.
            strQuery = "SELECT TabDetails.AdmissionNo, TabDetails.Attendance, TabDetails.CEScore, TabDetails.CEGrade, TabDetails.TEScore, TabDetails.TEGrade, TabDetails.Theory, TabDetails.Practical FROM TabMaster INNER JOIN TabDetails ON TabMaster.TabMasterId = TabDetails.TabMasterId Where Subjectid=" & SubjectId & " And EvaluationId= " & cboTerm.SelectedValue & " And (TabDetails.TEScore>0 OR TabDetails.CEScore>0 OR (TabDetails.Grade <>'') OR TabDetails.Attendance='A')  " & " And Divisionid=" & divId & ""
        Else
            strQuery = "SELECT TabDetails.AdmissionNo, TabDetails.Attendance, TabDetails.CEScore, TabDetails.CEGrade, TabDetails.TEScore, TabDetails.TEGrade, TabDetails.Theory, TabDetails.Practical FROM TabMaster INNER JOIN TabDetails ON TabMaster.TabMasterId = TabDetails.TabMasterId Where Subjectid=" & SubjectId & " And EvaluationId= " & cboTerm.SelectedValue & " And ((TabDetails.TEGrade <>'' OR TabDetails.CEGrade <>'') OR TabDetails.Attendance='A')  " & " And Divisionid=" & divId & ""
        End If

        If tranObj Is Nothing Then
            dtMarkEntryDetails = getDataTable(strQuery, conSchool, Nothing)

        Else
            dtMarkEntryDetails = getDataTable(strQuery, conSchool, tranObj)

        End If
    End Sub

    ''' <summary>
    ''' Sends the confirm request for a batch. It uses the batch id from the form-level strBatchId
    ''' and the offline ids passed in.
    ''' </summary>
    Private Function confirmUpload(ByVal UploadedIds As String) As Boolean

        Dim UploadData As New telviLioOnline.UploadData
        ' TLS 1.2 is set process-wide before the request is made.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Dim Status As Integer
        With UploadData
            .schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
            .installationId = Me.txtInstllationId.Text
            .academicYear = mdlStart.gAcademicYearDesc
            .baseAddress = strBaseAddress
            .bucketName = strBucketName
            .batchId = strBatchId
            .offlineUploadedIds = UploadedIds
            .password = mdlStart.isAuthenticatedUser
            .tabulationTypeCode = "STATE"
            ' The service's raw reply is kept in strOnlineResponse, so callers can show it or
            ' parse it afterwards.
            Status = .ConfirmMarkEntry()
            strOnlineResponse = .onlineResponse
        End With
        ' A status of 0 means failure; any other value counts as confirmed.
        confirmUpload = IIf(Status = 0, False, True)
    End Function

    ''' <summary>
    ''' Applies the given status to every QUEUED row and resets DownloadStatus to 'N'. The update is
    ''' not limited to the ids in strUploadIds.
    ''' </summary>
    Private Sub updateMarkEntry(ByVal tranObj As OleDb.OleDbTransaction, ByVal status As String)
        Dim sadaman_insert_commd2 As String = "UPDATE TabUploadMarkEntryeSSOnline SET UploadStatus = " & strSQL(status) & ", DownloadStatus='N' WHERE UploadStatus = 'QUEUED'"
        Dim AddGrpAppSqlCommand1 As OleDb.OleDbCommand = New OleDb.OleDbCommand(sadaman_insert_commd2, conSchool, tranObj)

        AddGrpAppSqlCommand1.ExecuteNonQuery()
        AddGrpAppSqlCommand1.Dispose()
    End Sub

    ''' <summary>
    ''' Uploads only after isValidUpload passes. When the stored authentication parameter does not
    ''' match, the login dialog is shown with strAction "U" instead of uploading directly.
    ''' </summary>
    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click

        Try
            If isValidUpload() Then
                If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
                    ' strFormName is set on both paths, so the login form can tell which form
                    ' called it.
                    frmUserLogin.strFormName = Name
                    upload()
                Else
                    frmUserLogin.strFormName = Name
                    strAction = "U"
                    frmUserLogin.BringToFront()
                    frmUserLogin.ShowDialog()

                End If
            End If

        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' A successful upload goes through these steps in order: validate, save inside a transaction,
    ''' generate JSON, send it, record the batch id returned online, then commit. Any failure before
    ''' the commit rolls the transaction back.
    ''' </summary>
    Public Sub upload()


        Dim tranObj As OleDb.OleDbTransaction
        Dim hasTransaction As Boolean = False


        ' blnNewUpload is worked out before the checkbox test, so it is set even on the exams-only
        ' path.
        blnNewUpload = False
        blnNewUpload = isNewExamUpload()
        ' With the mark checkbox cleared, only exams are uploaded. That path returns before the
        ' network and student checks below.
        If chkUploadMark.Checked = False Then
            uploadOnlyExams()

            Exit Sub
        End If
        Try
            If isNetwork() = True Then
                If isValidUpload() Then
                    If isStudentsUploded() = True Then
                        If getDetails() Then
                            Me.Cursor = Cursors.WaitCursor
                            ' save and generate_Json_MarkEntry share this transaction, so a failed
                            ' send can undo the rows that save wrote.
                            tranObj = conSchool.BeginTransaction
                            hasTransaction = True
                            save(tranObj)
                            generate_Json_MarkEntry(tranObj)
                            ' A count of zero means nothing new was generated. The transaction is
                            ' then still committed, so the rows written by save are kept.
                            If jsonCreated > 0 Then

                                Dim strFileActionKey As String = "MARK_ENTRY"
                                Dim Status As Boolean = uploadtoeSSOnline(strFileActionKey)
                                Me.Cursor = Cursors.Default
                                If Status = True Then
                                    ' The reply is expected to carry "description" and "content"
                                    ' keys. A missing key throws, and the Catch block then rolls
                                    ' back.
                                    Dim dictionary As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(strOnlineResponse)
                                    Dim description As String = dictionary("description")
                                    ' The "content" value is the online batch id. It is stored on
                                    ' the rows before the commit.
                                    Dim onlineBatchId As String = dictionary("content")
                                    updateIsJsonGenerated(tranObj, onlineBatchId)
                                    UpdateParams("z†‰‰|z‹")
                                    uMsgI(" MarkEntry upload started...")
                                    startTimer()
                                    ' hasTransaction is cleared after every commit or rollback, so
                                    ' the Catch block never rolls back a transaction that has
                                    ' already ended.
                                    tranObj.Commit()
                                    hasTransaction = False
                                    jsonCreated = 0
                                    Me.btnUpload.Enabled = False
                                    btnRefresh.Enabled = False
                                    btnConfirm.Enabled = True
                                    Me.gbTop.Enabled = False
                                Else
                                    ' On a failed send everything done in this run is rolled back,
                                    ' and the checkbox is disabled until the next refresh sets it
                                    ' up again.
                                    tranObj.Rollback()
                                    hasTransaction = False

                                    jsonCreated = 0
                                    Me.chkUploadMark.Checked = False
                                    Me.chkUploadMark.Enabled = False
                                    showFailedMessage(strOnlineResponse)
                                End If

                            Else
                                Me.chkUploadMark.Checked = False
                                Me.chkUploadMark.Enabled = False
                                uMsgI("Already uploaded")

                                frmUserLogin.Close()
                                tranObj.Commit()
                                hasTransaction = False

                            End If

                            Me.Cursor = Cursors.Default
                        Else
                            Me.chkUploadMark.Checked = False
                            Me.chkUploadMark.Enabled = False
                            ' The message lists the setup steps that apply to the current PartId,
                            ' matching how the JSON treats each part.
                            If PartId = 1 Then
                                uMsgI(" Unable to Upload, Set Max Score or Set Evaluation Method or Userwise Allotment Not Done")

                            ElseIf PartId = 2 Then
                                uMsgI(" Unable to Upload, Set Max Score or Userwise Allotment Not Done")

                            Else
                                uMsgI(" Unable to Upload, Userwise Allotment Not Done")

                            End If

                            frmUserLogin.Close()
                        End If
                    Else
                        Me.chkUploadMark.Checked = False
                        Me.chkUploadMark.Enabled = False
                        ' Chr(13) & Chr(10) puts the second sentence of the message on a new line.
                        uMsgI("Some Students Of Selected Course are Not Uploaded.. " & Chr(13) & Chr(10) & " Upload Students")

                        frmUserLogin.Close()
                    End If

                End If
            End If
        Catch ex As Exception
            Me.chkUploadMark.Checked = False
            Me.chkUploadMark.Enabled = False
            ' Rollback is attempted only while the transaction is still open. An exception thrown
            ' before BeginTransaction skips it.
            If hasTransaction = True Then
                tranObj.Rollback()
            End If
            jsonCreated = 0
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")

        End Try

    End Sub
End Class
