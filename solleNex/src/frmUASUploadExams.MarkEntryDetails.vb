' Loads, for one division and subject or sub-subject, the active student roster into dtStud and
' the recorded trial marks into dtTrialMark, and the assessment tools into dtTool when a tool is
' chosen. Each loader first resolves a chain of ids held in form fields. The subject and
' assessment give courseSubAssessmentId. Adding the selected term and trial gives
' courseSubjectTrialId. From that come the trial entry ids, and later queries read those fields,
' so the call order matters. Every query runs either directly on conSchool or inside the supplied
' OleDb transaction. With Option Strict Off, combo SelectedValue objects can be compared with
' constants and concatenated into SQL without explicit casts.
Option Strict Off
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Partial Public Class frmUASUploadExams
    Inherits System.Windows.Forms.Form

    'FOR GRIDS

    Private Sub getMarkEntryDetails(ByVal divId As Long, ByVal courseSubId As Long, ByVal optionSubId As Long, ByVal subSubjectId As Long, ByVal tranObj As OleDb.OleDbTransaction, Optional ByVal toolId As Long = 0)

        ' This must run first: it sets courseSubAssessmentId, courseSubjectTrialId, trialEntryId
        ' and trialEntryById, and the trial-mark query below filters on courseSubjectTrialId.
        getIds(divId, courseSubId, tranObj)

        Dim strSQL As String

        ' There are three roster filters: one course from the combo, a custom set of courses, or
        ' every course in the division when All is selected. Each returns only students whose
        ' TerminationStatus is 0. The empty-string columns give dtStud text columns for
        ' attendance, mark, percentage, grade, description and entry detail id, with no data read
        ' from the database.
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue <> gCnstCustom Then
                strSQL = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId" &
                    " FROM Students " &
                    " WHERE Students.CourseID=" & cboCourse.SelectedValue & " AND Students.DivisionID=" & divId & " AND Students.TerminationStatus =0"
            Else
                ' For a custom selection, cboCourse.Tag is pasted straight into the IN list. For
                ' example, a Tag of "3,7" yields CourseID IN (3,7), so the Tag must hold
                ' comma-separated numeric ids.
                strSQL = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId" &
                " FROM Students " &
                " WHERE Students.CourseID IN (" & cboCourse.Tag & ") AND Students.DivisionID=" & divId & " AND Students.TerminationStatus=0"
            End If
        Else
            strSQL = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId" &
               " FROM Students " &
               " WHERE  Students.DivisionID=" & divId & " AND Students.TerminationStatus=0"
        End If

        ' For an optional subject, the roster is narrowed to students registered for that option
        ' under this course subject in USAStudentOptions. A value of 0 means no option filter.
        If optionSubId <> 0 Then
            strSQL = strSQL & " AND AdmissionNo IN(SELECT USAStudentOptions.AdmissionNo FROM USAStudentOptions WHERE USAStudentOptions.CourseSubjectId=" & courseSubId & " And USAStudentOptions.SubjectId=" & optionSubId & ")"
        End If

        ' The ORDER BY is appended last so that it follows any option filter added above.
        strSQL = strSQL & " ORDER BY ClassNo,Name "

        ' When a transaction is open on the connection, OleDb requires each command to be enlisted
        ' in it. That is why every query in this file picks the overload that takes tranObj when
        ' one is supplied.
        dtStud = New DataTable()
        If tranObj Is Nothing Then
            dtStud = getDataTable(strSQL, conSchool)
        Else
            dtStud = getDataTable(strSQL, conSchool, tranObj)
        End If


        ' This branch has no tool. It returns one row per student entry detail for this course
        ' subject trial, with the entry header, the entered-by row and the grade name. The
        ' division filter comes from USATrialEntryBy. IIf, IsNull and CStr are Access SQL
        ' functions here, and they turn a null Mark or MarkInPer into an empty string, so both
        ' columns come back as text.
        If toolId = 0 Then 'Without Trial Tools
            strSQL = "SELECT USATrialMarkEntry.TrialEntryId,USATrialEntryBy.TrialEntryById,USATrialMarkEntryDet.TrialEntryDetId,USATrialEntryBy.EntryDate,USATrialEntryBy.StaffId,CheckStaffId, " &
                " USATrialMarkEntryDet.AdmissionNo,CStr(IIf(IsNull(USATrialMarkEntryDet.Mark),"""",USATrialMarkEntryDet.Mark)) AS Mark, " &
                " CStr(IIf(IsNull(USATrialMarkEntryDet.MarkInPer),"""",USATrialMarkEntryDet.MarkInPer)) AS MarkInPer, USATrialMarkEntryDet.GradeId," &
                " USAGradeMaster.GradeName, USATrialMarkEntryDet.Attendance, USATrialMarkEntryDet.Description " &
                " FROM ((USATrialMarkEntry INNER JOIN USATrialEntryBy ON USATrialMarkEntry.TrialEntryId = USATrialEntryBy.TrialEntryId)" &
                " INNER JOIN USATrialMarkEntryDet ON USATrialEntryBy.TrialEntryId = USATrialMarkEntryDet.TrialEntryId) " &
                " LEFT JOIN USAGradeMaster ON USATrialMarkEntryDet.GradeId = USAGradeMaster.GradeId" &
                " WHERE USATrialMarkEntry.CourseSubjectTrialId=" & courseSubjectTrialId & " And USATrialEntryBy.DivisionId=" & divId & ""

            ' When an option subject is given, only entries recorded under that subject are kept.
            If optionSubId <> 0 Then
                strSQL = strSQL & " And USATrialEntryBy.SubjectId =" & optionSubId
            End If
        Else

            ' This fills dtTool with the tool rows for toolId. The query below does not filter by
            ' tool, so tool marks for every tool of the trial can come back.
            getCourseSubjectTrialTools(tranObj, toolId)

            ' This branch uses tools and has no option subject. Each trial detail row is joined to
            ' its tool mark rows, with separate grade lookups for the overall grade and the tool
            ' grade. The division comes from Students rather than the entered-by table. Because
            ' the join to USAToolMarkEntryDet is an inner join, a detail row with no tool rows
            ' does not appear.
            If optionSubId = 0 Then
                strSQL = "SELECT USATrialMarkEntryDet.TrialEntryDetId, USAToolMarkEntryDet.ToolEntryDetId, USATrialMarkEntryDet.AdmissionNo, USATrialMarkEntryDet.Attendance, 
                            CStr(IIf(IsNull(USATrialMarkEntryDet.Mark),"""",USATrialMarkEntryDet.Mark))  AS Mark,
                            CStr(IIf(IsNull(USATrialMarkEntryDet.MarkInPer),"""",USATrialMarkEntryDet.MarkInPer))  AS Percentage,                     
                            USATrialMarkEntryDet.GradeId, USATrialMarkEntryDet.Description, USAGradeMaster.GradeName, USAToolMarkEntryDet.CourseSubjectTrialToolId,
                            CStr(IIf(IsNull(USAToolMarkEntryDet.Mark),"""",USAToolMarkEntryDet.Mark))  AS ToolMark,
                            CStr(IIf(IsNull(USAToolMarkEntryDet.MarkInPer),"""",USAToolMarkEntryDet.MarkInPer)) AS ToolPercentage,                      
                            USAToolMarkEntryDet.GradeId AS ToolGradeId, USAGradeMaster_1.GradeName AS ToolGradeName, USAToolMarkEntryDet.Description AS ToolDescription
                      FROM USATrialMarkEntry INNER JOIN (((USATrialMarkEntryDet INNER JOIN Students ON USATrialMarkEntryDet.AdmissionNo = Students.AdmissionNo) LEFT JOIN USAGradeMaster ON USATrialMarkEntryDet.GradeId = USAGradeMaster.GradeId) INNER JOIN 
                      (USAToolMarkEntryDet LEFT JOIN USAGradeMaster AS USAGradeMaster_1 ON USAToolMarkEntryDet.GradeId = USAGradeMaster_1.GradeId) ON USATrialMarkEntryDet.TrialEntryDetId = USAToolMarkEntryDet.TrialEntryDetId) ON USATrialMarkEntry.TrialEntryId = USATrialMarkEntryDet.TrialEntryId
                        WHERE (((Students.DivisionID)=" & divId & ") AND ((USATrialMarkEntry.CourseSubjectTrialId)=" & courseSubjectTrialId & ") AND ((USATrialMarkEntry.CourseSubjectId)=" & courseSubId & "))"


            Else

                ' The option-subject version adds USAStudentOptions. It matches the student and
                ' the course subject of the trial entry, then filters on the chosen SubjectId, so
                ' only students taking that option are returned.
                strSQL = "SELECT USATrialMarkEntryDet.TrialEntryDetId, USAToolMarkEntryDet.ToolEntryDetId, USATrialMarkEntryDet.AdmissionNo, USATrialMarkEntryDet.Attendance, 
                            CStr(IIf(IsNull(USATrialMarkEntryDet.Mark),"""",USATrialMarkEntryDet.Mark)) AS Mark,
                            CStr(IIf(IsNull(USATrialMarkEntryDet.MarkInPer),"""",USATrialMarkEntryDet.MarkInPer))  AS Percentage,                   
                            USATrialMarkEntryDet.GradeId, USATrialMarkEntryDet.Description, USAGradeMaster.GradeName, USAToolMarkEntryDet.CourseSubjectTrialToolId, 
                            CStr(IIf(IsNull(USAToolMarkEntryDet.Mark),"""",USAToolMarkEntryDet.Mark))  AS ToolMark,
                            CStr(IIf(IsNull(USAToolMarkEntryDet.MarkInPer),"""",USAToolMarkEntryDet.MarkInPer))  AS ToolPercentage,                      
                            USAToolMarkEntryDet.GradeId As ToolGradeId, USAGradeMaster_1.GradeName As ToolGradeName, USAToolMarkEntryDet.Description As ToolDescription
                            FROM USATrialMarkEntry INNER JOIN ((((USATrialMarkEntryDet LEFT JOIN USAGradeMaster ON USATrialMarkEntryDet.GradeId = USAGradeMaster.GradeId) INNER JOIN USAStudentOptions ON USATrialMarkEntryDet.AdmissionNo = USAStudentOptions.AdmissionNo) INNER JOIN 
                            Students ON USAStudentOptions.AdmissionNo = Students.AdmissionNo) INNER JOIN (USAToolMarkEntryDet LEFT JOIN USAGradeMaster AS USAGradeMaster_1 ON USAToolMarkEntryDet.GradeId = USAGradeMaster_1.GradeId) ON USATrialMarkEntryDet.TrialEntryDetId = USAToolMarkEntryDet.TrialEntryDetId) ON 
                            (USATrialMarkEntry.CourseSubjectId = USAStudentOptions.CourseSubjectId) AND (USATrialMarkEntry.TrialEntryId = USATrialMarkEntryDet.TrialEntryId)
                            WHERE (((Students.DivisionID)=" & divId & ") AND ((USATrialMarkEntry.CourseSubjectTrialId)=" & courseSubjectTrialId & ") AND ((USATrialMarkEntry.CourseSubjectId)=" & courseSubId & ") AND ((USAStudentOptions.SubjectId)=" & optionSubId & "))"


            End If
        End If

        ' dtTrialMark is replaced, not merged, so each call reflects only the latest selection.
        dtTrialMark = New DataTable()
        If tranObj Is Nothing Then
            dtTrialMark = getDataTable(strSQL, conSchool)
        Else
            dtTrialMark = getDataTable(strSQL, conSchool, tranObj)
        End If

    End Sub

    ''' <summary>
    ''' With tool 0, this loads every tool configured for the current courseSubjectTrialId.
    ''' Otherwise it loads only rows whose ToolId is in the list; since tool is a single Long, that
    ''' list holds one id. Rows are ordered by ToolOrder and then by tool name. courseSubjectTrialId
    ''' must already be set by getCourseSubjectTrialId.
    ''' </summary>
    Private Sub getCourseSubjectTrialTools(Optional ByVal transObj As OleDb.OleDbTransaction = Nothing, Optional ByVal tool As Long = 0)

        Dim strSql As String = String.Empty

        If tool = 0 Then
            strSql = "SELECT USACourseSubjectTrialTool.CourseSubjectTrialToolId, USAToolMaster.ToolName,MaxMark " &
                     " FROM USACourseSubjectTrialTool INNER JOIN USAToolMaster ON USACourseSubjectTrialTool.ToolId = USAToolMaster.ToolId " &
                    " WHERE USACourseSubjectTrialTool.CourseSubjectTrialId=" & courseSubjectTrialId & " ORDER BY USACourseSubjectTrialTool.ToolOrder,ToolName"

        Else
            strSql = "SELECT USACourseSubjectTrialTool.CourseSubjectTrialToolId, USAToolMaster.ToolName,MaxMark " &
                     " FROM USACourseSubjectTrialTool INNER JOIN USAToolMaster ON USACourseSubjectTrialTool.ToolId = USAToolMaster.ToolId " &
                    " WHERE USACourseSubjectTrialTool.CourseSubjectTrialId=" & courseSubjectTrialId & " And USACourseSubjectTrialTool.ToolId IN(" & tool & ") ORDER BY USACourseSubjectTrialTool.ToolOrder,ToolName"
        End If

        dtTool = New DataTable
        If transObj Is Nothing Then
            dtTool = getDataTable(strSql, conSchool)
        Else
            dtTool = getDataTable(strSql, conSchool, transObj)
        End If


    End Sub

    ''' <summary>
    ''' This is the sub-subject counterpart of getMarkEntryDetails. The roster here has no
    ''' option-subject filter, and the marks come from the sub-subject trial tables keyed by
    ''' courseSubSubjectTrialId.
    ''' </summary>
    Private Sub getSubSubjectMarkEntryDetails(ByVal divId As Long, ByVal courseSubId As Long, ByVal subSubjectId As Long, ByVal tranObj As OleDb.OleDbTransaction, Optional toolId As Long = 0)

        ' This resolves the subject-level ids and the sub-subject entry ids, including the
        ' courseSubSubjectTrialId the mark queries below depend on.
        getSubSubjectIds(divId, courseSubId, subSubjectId, tranObj)

        Dim strSQL As String

        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue <> gCnstCustom Then
                strSQL = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId" &
                    " FROM Students " &
                    " WHERE Students.CourseID=" & cboCourse.SelectedValue & " AND Students.DivisionID=" & divId & " AND Students.TerminationStatus=0"
            Else
                strSQL = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId" &
                  " FROM Students " &
                  " WHERE Students.CourseID IN (" & cboCourse.Tag & ") AND Students.DivisionID=" & divId & " AND Students.TerminationStatus=0"
            End If
        Else
            strSQL = "Select ClassNo, AdmissionNo, Name,AdmissionNoActual,'' AS Attendance,'' AS Mark,'' AS Percentage,'' AS Grade,'' AS GradeId,'' AS Description,'' AS TrialEntryDetId" &
               " FROM Students " &
               " WHERE  Students.DivisionID=" & divId & " AND Students.TerminationStatus=0"
        End If

        strSQL = strSQL & " ORDER BY ClassNo,Name "

        dtStud = New DataTable()
        If tranObj Is Nothing Then
            dtStud = getDataTable(strSQL, conSchool)
        Else
            dtStud = getDataTable(strSQL, conSchool, tranObj)
        End If


        ' This branch has no tool. It returns sub-subject entry details for this sub-subject trial
        ' and division, taking the division from the entered-by table. The RIGHT JOIN to
        ' USAGradeMaster keeps detail rows that have no grade. Unlike the subject query, it has no
        ' Description column.
        If toolId = 0 Then
            strSQL = "SELECT USASubSubjectTrialMarkEntry.SubSubjectTrialEntryId, USASubSubjectTrialEntryBy.SubSubjectTrialEntryById, USASubSubjectTrialMarkEntryDet.SubSubjectTrialEntryDetId, USASubSubjectTrialEntryBy.EntryDate, USASubSubjectTrialEntryBy.StaffId, USASubSubjectTrialMarkEntryDet.AdmissionNo,CheckStaffId,
                    CStr(IIf(IsNull(USASubSubjectTrialMarkEntryDet.Mark),"""",USASubSubjectTrialMarkEntryDet.Mark)) AS Mark, CStr(IIf(IsNull(USASubSubjectTrialMarkEntryDet.MarkInPer),"""",USASubSubjectTrialMarkEntryDet.MarkInPer)) AS MarkInPer, USASubSubjectTrialMarkEntryDet.GradeId, USAGradeMaster.GradeName, USASubSubjectTrialMarkEntryDet.Attendance
                    FROM (USASubSubjectTrialMarkEntry INNER JOIN USASubSubjectTrialEntryBy ON USASubSubjectTrialMarkEntry.SubSubjectTrialEntryId = USASubSubjectTrialEntryBy.SubSubjectTrialEntryId) INNER JOIN (USAGradeMaster RIGHT JOIN USASubSubjectTrialMarkEntryDet ON USAGradeMaster.GradeId = USASubSubjectTrialMarkEntryDet.GradeId) ON USASubSubjectTrialMarkEntry.SubSubjectTrialEntryId = USASubSubjectTrialMarkEntryDet.SubSubjectTrialEntryId
                    WHERE (((USASubSubjectTrialMarkEntry.CourseSubSubjectTrialId)=" & courseSubSubjectTrialId & ") AND ((USASubSubjectTrialEntryBy.DivisionId)=" & divId & " ))"
        Else

            ' Only the side effect on dtTool is used here; the function's return value is
            ' discarded.
            getCourseSubSubjectTrialTools(subSubjectId, toolId, tranObj)

            ' The tool query joins each sub-subject detail to its tool mark rows through inner
            ' joins, so details without tool rows are left out. It filters by the division taken
            ' from Students, by the sub-subject trial and by the course subject, but not by tool.
            strSQL = "SELECT USASubSubjectTrialMarkEntryDet.SubSubjectTrialEntryDetId, USASubSubjectToolMarkEntryDet.SubSubjectToolEntryDetId, USASubSubjectTrialMarkEntryDet.AdmissionNo, USASubSubjectTrialMarkEntryDet.Attendance, 
                        CStr(IIf(IsNull(USASubSubjectTrialMarkEntryDet.Mark),"""",USASubSubjectTrialMarkEntryDet.Mark)) AS Mark,                  
                        CStr(IIf(IsNull(USASubSubjectTrialMarkEntryDet.MarkInPer),"""",USASubSubjectTrialMarkEntryDet.MarkInPer)) AS Percentage,                
                        USASubSubjectTrialMarkEntryDet.GradeId, USAGradeMaster.GradeName, USASubSubjectToolMarkEntryDet.CourseSubSubjectTrialToolId,
                        CStr(IIf(IsNull(USASubSubjectToolMarkEntryDet.Mark),"""",USASubSubjectToolMarkEntryDet.Mark)) AS ToolMark,                  
                        CStr(IIf(IsNull(USASubSubjectToolMarkEntryDet.MarkInPer),"""",USASubSubjectToolMarkEntryDet.MarkInPer)) AS ToolPercentage,                  
                        USASubSubjectToolMarkEntryDet.GradeId AS ToolGradeId, USAGradeMaster_1.GradeName AS ToolGradeName
                        FROM (((USASubSubjectTrialMarkEntry INNER JOIN (USAGradeMaster RIGHT JOIN USASubSubjectTrialMarkEntryDet ON USAGradeMaster.GradeId = USASubSubjectTrialMarkEntryDet.GradeId) ON USASubSubjectTrialMarkEntry.SubSubjectTrialEntryId = USASubSubjectTrialMarkEntryDet.SubSubjectTrialEntryId) INNER JOIN USASubSubjectToolMarkEntryDet ON USASubSubjectTrialMarkEntryDet.SubSubjectTrialEntryDetId = USASubSubjectToolMarkEntryDet.SubSubjectTrialEntryDetId) INNER JOIN Students ON USASubSubjectTrialMarkEntryDet.AdmissionNo = Students.AdmissionNo) LEFT JOIN USAGradeMaster AS USAGradeMaster_1 ON USASubSubjectToolMarkEntryDet.GradeId = USAGradeMaster_1.GradeId
                        WHERE (((Students.DivisionID)=" & divId & ")  AND ((USASubSubjectTrialMarkEntry.CourseSubSubjectTrialId)=" & courseSubSubjectTrialId & ") AND ((USASubSubjectTrialMarkEntry.CourseSubjectId)=" & courseSubId & "))"
        End If

        dtTrialMark = New DataTable()
        If tranObj Is Nothing Then
            dtTrialMark = getDataTable(strSQL, conSchool)
        Else
            dtTrialMark = getDataTable(strSQL, conSchool, tranObj)
        End If

    End Sub

    ''' <summary>
    ''' This loads into dtTool the sub-subject trial tools whose ToolId equals toolId, ordered by
    ''' ToolOrder and then by name. Callers read dtTool. The table is selected through
    ''' courseSubSubjectTrialId, which must be set before this runs.
    ''' </summary>
    Private Function getCourseSubSubjectTrialTools(ByVal subSubjectId As Long, ByVal toolId As Long, Optional ByVal transObj As OleDb.OleDbTransaction = Nothing) As DataTable

        Dim strSql As String = String.Empty


        strSql = "SELECT USACourseSubSubjectTrialTool.CourseSubSubjectTrialToolId, USACourseSubSubjectTrialTool.MaxMark, USAToolMaster.ToolName
                    FROM USAToolMaster INNER JOIN USACourseSubSubjectTrialTool ON USAToolMaster.ToolId = USACourseSubSubjectTrialTool.ToolId
                    WHERE (((USACourseSubSubjectTrialTool.CourseSubSubjectTrialId)=" & courseSubSubjectTrialId & ") AND ((USACourseSubSubjectTrialTool.toolId)=" & toolId & ")) ORDER BY USACourseSubSubjectTrialTool.ToolOrder, USAToolMaster.ToolName"


        dtTool = New DataTable
        If transObj Is Nothing Then
            dtTool = getDataTable(strSql, conSchool)
        Else
            dtTool = getDataTable(strSql, conSchool, transObj)
        End If

    End Function

    ''' <summary>
    ''' This finds the course subject trial from courseSubAssessmentId and the selected term and
    ''' trial, and stores it in courseSubjectTrialId. The shared dt field is overwritten.
    ''' </summary>
    Private Sub getCourseSubjectTrialId(Optional ByVal tranObj As OleDb.OleDbTransaction = Nothing)

        Dim assessmentId As Long = cboAssessment.SelectedValue

        Dim strSQL As String
        strSQL = "Select USACourseSubjectTrial.CourseSubjectTrialId From USACourseSubjectTrial Where  USACourseSubjectTrial.CourseSubjectAssessmentId =" & courseSubAssessmentId & " And USACourseSubjectTrial.TermId =" & cboTerm.SelectedValue & " And USACourseSubjectTrial.TrialId =" & cboTrial.SelectedValue

        If tranObj Is Nothing Then
            dt = getDataTable(strSQL, conSchool)
        Else
            dt = getDataTable(strSQL, conSchool, tranObj)
        End If

        ' If no trial is configured for that assessment, term and trial, the table is empty and
        ' Rows(0) throws. The exception then propagates to the caller and any transaction it
        ' holds.
        courseSubjectTrialId = dt.Rows(0).Item("CourseSubjectTrialId")
    End Sub

    ''' <summary>
    ''' This resolves the subject-level ids in order: assessment, then trial, then trial entry, then
    ''' the entered-by row for the division. A later step can only run when the earlier one found
    ''' something.
    ''' </summary>
    Private Sub getIds(ByVal divId As Long, ByVal courseSubId As Long, Optional ByVal tranObj As OleDb.OleDbTransaction = Nothing)

        Dim strSQL As String
        Dim cmd As New OleDbCommand

        ' Both entry ids are reset to -1, so if no mark entry exists yet the fields read -1 rather
        ' than values left from an earlier selection. courseSubAssessmentId is not reset and keeps
        ' its previous value when the lookup below finds no row.
        trialEntryId = -1
        trialEntryById = -1

        strSQL = "SELECT USACourseSubjectAssessment.CourseSubjectAssessmentId
                    FROM USACourseSubjectAssessment
                    WHERE CourseSubjectId= " & courseSubId & " AND AssessmentId=" & cboAssessment.SelectedValue & ""

        If tranObj Is Nothing Then
            cmd = New OleDbCommand(strSQL, conSchool)
        Else
            cmd = New OleDbCommand(strSQL, conSchool, tranObj)
        End If

        ' ExecuteScalar returns Nothing when the query yields no rows. In that case the field is
        ' left unchanged. The query is executed a second time to read the value.
        If cmd.ExecuteScalar IsNot Nothing Then
            courseSubAssessmentId = cmd.ExecuteScalar
        End If

        ' This has to follow the assessment lookup, because the trial query filters on
        ' courseSubAssessmentId.
        getCourseSubjectTrialId(tranObj)

        ' ExecuteScalar takes the first column of the first row, so if several mark entries share
        ' this trial, only the first returned is used.
        strSQL = "Select USATrialMarkEntry.TrialEntryId FROM USATrialMarkEntry WHERE USATrialMarkEntry.CourseSubjectTrialId=" & courseSubjectTrialId

        If tranObj Is Nothing Then
            cmd = New OleDbCommand(strSQL, conSchool)
        Else
            cmd = New OleDbCommand(strSQL, conSchool, tranObj)
        End If

        If cmd.ExecuteScalar IsNot Nothing Then
            trialEntryId = cmd.ExecuteScalar
            ' The entered-by row is specific to the division. For example, with trialEntryId 12
            ' and divId 4, this looks up the row with TrialEntryId=12 and DivisionId=4, and
            ' trialEntryById stays -1 if there is none.
            strSQL = "Select USATrialEntryBy.TrialEntryById FROM USATrialEntryBy WHERE USATrialEntryBy.TrialEntryId=" & trialEntryId & " And USATrialEntryBy.DivisionId=" & divId & ""
            If tranObj Is Nothing Then
                cmd = New OleDbCommand(strSQL, conSchool)
            Else
                cmd = New OleDbCommand(strSQL, conSchool, tranObj)
            End If
            If cmd.ExecuteScalar IsNot Nothing Then
                trialEntryById = cmd.ExecuteScalar
            End If
        End If

    End Sub

    ''' <summary>
    ''' This is the sub-subject counterpart of getIds. It resolves the assessment and trial, the
    ''' subject-level trial entry, the sub-subject trial, and then the sub-subject entry and its
    ''' entered-by row for the division. Unlike getIds, it does not reset the entry ids, so a value
    ''' found on an earlier call is kept when a lookup returns no row.
    ''' </summary>
    Private Sub getSubSubjectIds(ByVal divId As Long, ByVal courseSubId As Long, ByVal subSubjectId As Long, Optional ByVal tranObj As OleDb.OleDbTransaction = Nothing)

        Dim strSQL As String
        Dim cmd As New OleDbCommand

        strSQL = "SELECT USACourseSubjectAssessment.CourseSubjectAssessmentId
                    FROM USACourseSubjectAssessment
                    WHERE CourseSubjectId= " & courseSubId & " AND AssessmentId=" & cboAssessment.SelectedValue & ""

        If tranObj Is Nothing Then
            cmd = New OleDbCommand(strSQL, conSchool)
        Else
            cmd = New OleDbCommand(strSQL, conSchool, tranObj)
        End If

        If cmd.ExecuteScalar IsNot Nothing Then
            courseSubAssessmentId = cmd.ExecuteScalar
        End If

        ' This sets courseSubjectTrialId, which the trial entry query below matches on.
        getCourseSubjectTrialId(tranObj)

        ' This query filters on courseSubSubjectTrialId as it stands before
        ' getCourseSubSubjectTrialId runs further down. It returns a subject trial entry only if
        ' that sub-subject trial also has a sub-subject mark entry.
        strSQL = "Select USATrialMarkEntry.TrialEntryId
                    FROM ((USACourseSubjectTrial INNER JOIN USATrialMarkEntry ON USACourseSubjectTrial.CourseSubjectTrialId = USATrialMarkEntry.CourseSubjectTrialId) INNER JOIN USACourseSubSubjectTrial ON USACourseSubjectTrial.CourseSubjectTrialId = USACourseSubSubjectTrial.CourseSubjectTrialId) INNER JOIN USASubSubjectTrialMarkEntry ON USACourseSubSubjectTrial.CourseSubSubjectTrialId = USASubSubjectTrialMarkEntry.CourseSubSubjectTrialId
                    WHERE (((USACourseSubSubjectTrial.CourseSubSubjectTrialId)=" & courseSubSubjectTrialId & ") AND ((USATrialMarkEntry.CourseSubjectTrialId)=" & courseSubjectTrialId & "))"

        If tranObj Is Nothing Then
            cmd = New OleDbCommand(strSQL, conSchool)
        Else
            cmd = New OleDbCommand(strSQL, conSchool, tranObj)
        End If

        If cmd.ExecuteScalar IsNot Nothing Then
            trialEntryId = cmd.ExecuteScalar
        End If

        ' The sub-subject entry lookup that follows filters on courseSubSubjectTrialId, which is
        ' read after this call.
        getCourseSubSubjectTrialId(subSubjectId, courseSubId, tranObj)

        strSQL = "SELECT USASubSubjectTrialMarkEntry.SubSubjectTrialEntryId
                            FROM USASubSubjectTrialMarkEntry
                            WHERE USASubSubjectTrialMarkEntry.CourseSubSubjectTrialId=" & courseSubSubjectTrialId

        If tranObj Is Nothing Then
            cmd = New OleDbCommand(strSQL, conSchool)
        Else
            cmd = New OleDbCommand(strSQL, conSchool, tranObj)
        End If

        If cmd.ExecuteScalar IsNot Nothing Then
            ' Only when a sub-subject mark entry exists does the code look for the division's
            ' entered-by row. Otherwise SubSubjectTrialEntryById keeps whatever value it already
            ' had.
            SubSubjectTrialEntryId = cmd.ExecuteScalar
            strSQL = "Select USASubSubjectTrialEntryBy.SubSubjectTrialEntryById FROM USASubSubjectTrialEntryBy WHERE USASubSubjectTrialEntryBy.SubSubjectTrialEntryId=" & SubSubjectTrialEntryId & " And USASubSubjectTrialEntryBy.DivisionId=" & divId
            If tranObj Is Nothing Then
                cmd = New OleDbCommand(strSQL, conSchool)
            Else
                cmd = New OleDbCommand(strSQL, conSchool, tranObj)
            End If
            If cmd.ExecuteScalar IsNot Nothing Then
                SubSubjectTrialEntryById = cmd.ExecuteScalar
            End If
        End If

    End Sub

End Class
