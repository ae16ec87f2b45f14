' Checks the upload settings and reads from the school database the data that an exam-mark upload
' needs. The queries run on conSchool and use the part, assessment, term, trial, user and course
' combo boxes as filters. Results go into shared form fields (dt, dtToolMarkEntryDetails,
' dtTempUsers1, dtTempUsers2, courseSubSubjectTrialId), where the rest of the class reads them.
' isValidUpload guards the upload, getDetails fills the staff-assignment table through
' getUserDetails, and uploadtoeSSOnline hands the settings to UploadData and turns its integer
' result into a Boolean. The cancel button either cancels at once or routes through the user login
' dialog, depending on a stored parameter.
Imports System.Data.OleDb
Imports telviLioOnline
Partial Public Class frmUASUploadExams
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Finds the sub-subject trial id for one course subject and sub-subject, limited to the
    ''' selected assessment, term and trial and to part gcnstPart1Id. Only the first matching row is
    ''' read. When nothing matches, courseSubSubjectTrialId is not cleared and keeps its previous
    ''' value.
    ''' </summary>
    Private Sub getCourseSubSubjectTrialId(subSubjectId As Long, courseSubId As Long, Optional ByVal tranObj As OleDbTransaction = Nothing)
        Dim strQuery As String
        strQuery = "Select USACourseSubSubjectTrial.CourseSubSubjectTrialId FROM ((USACoursePart INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) INNER JOIN USACourseSubjectAssessment ON USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) INNER JOIN (USACourseSubjectTrial INNER JOIN USACourseSubSubjectTrial ON USACourseSubjectTrial.CourseSubjectTrialId = USACourseSubSubjectTrial.CourseSubjectTrialId) ON USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId 
                                   WHERE (((USACourseSubSubjectTrial.CourseSubjectId)=" & courseSubId & ") AND ((USACourseSubjectAssessment.AssessmentId)=" & cboAssessment.SelectedValue & ") AND ((USACourseSubjectTrial.TermId)=" & cboTerm.SelectedValue & ") AND ((USACourseSubjectTrial.TrialId)=" & cboTrial.SelectedValue & ") AND ((USACoursePart.PartId)=" & gcnstPart1Id & ") AND ((USACourseSubSubjectTrial.SubjectId)=" & subSubjectId & "))"
        ' Callers that hold an open OleDb transaction pass it here, because a command on a
        ' connection with a pending transaction must be enlisted in that transaction.
        If tranObj Is Nothing Then
            dt = getDataTable(strQuery, conSchool)
        Else
            dt = getDataTable(strQuery, conSchool, tranObj)
        End If
        If dt.Rows.Count > 0 Then
            courseSubSubjectTrialId = dt.Rows(0).Item("CourseSubSubjectTrialId")
        End If
    End Sub
    ''' <summary>
    ''' Loads saved mark-entry lines into dtToolMarkEntryDetails, ordered by division and then by
    ''' course subject. The lines hold division, course subject, admission number, mark, grade,
    ''' attendance and entry id. The left join on USAGradeMaster keeps lines that have no grade,
    ''' with GradeName null.
    ''' </summary>
    Private Sub getToolMarkEntryDetails(tranObj As OleDbTransaction)
        Dim strFilter As String
        ' Starting with " 1=1" lets each optional condition be appended with " AND" without
        ' checking whether it comes first. A term or trial still on the select placeholder adds no
        ' condition.
        strFilter = " 1=1"
        Dim strQuery As String
        If cboTerm.SelectedValue <> gCnstSelect Then
            strFilter = strFilter & " AND ((USATrialMarkEntry.TermId)= " & cboTerm.SelectedValue & " )"
        End If
        If cboTrial.SelectedValue <> gCnstSelect Then
            strFilter = strFilter & " AND ((USACourseSubjectTrial.TrialId)= " & cboTrial.SelectedValue & " )"
        End If
        strQuery = "SELECT USATrialEntryBy.DivisionId, USATrialMarkEntry.CourseSubjectId, USATrialMarkEntryDet.AdmissionNo, USATrialMarkEntryDet.Mark, USATrialMarkEntryDet.GradeId, USATrialMarkEntryDet.Attendance, USATrialMarkEntry.TrialEntryId,USAGradeMaster.GradeName
                    FROM((((USACourseSubjectTrial INNER JOIN USATrialMarkEntry ON USACourseSubjectTrial.CourseSubjectTrialId = USATrialMarkEntry.CourseSubjectTrialId)
                    INNER Join USATrialEntryBy ON USATrialMarkEntry.TrialEntryId = USATrialEntryBy.TrialEntryId) 
                    INNER Join USATrialMarkEntryDet ON USATrialMarkEntry.TrialEntryId = USATrialMarkEntryDet.TrialEntryId)
                    Left Join USAGradeMaster ON USAGradeMaster.GradeId = USATrialMarkEntryDet.GradeId)
                    WHERE " & strFilter & "
                    ORDER BY USATrialEntryBy.DivisionId, USATrialMarkEntry.CourseSubjectId"
        ' The empty table made here is replaced at once by the query result.
        dtToolMarkEntryDetails = New DataTable
        dtToolMarkEntryDetails = getDataTable(strQuery, conSchool, tranObj)
    End Sub
    ''' <summary>
    ''' Escapes text for a JSON string literal. Backslashes are doubled first, so the backslashes
    ''' added later for "/" and the double quote are not doubled again. Example: a/b"c\d becomes
    ''' a\/b\"c\\d. Nothing is returned unchanged.
    ''' </summary>
    Private Function replaceJson(strInput As String) As String
        If Not IsNothing(strInput) Then
            If strInput.Contains("\") = True Then
                strInput = Replace(strInput, "\", "\\")
            End If
            If strInput.Contains("/") = True Then
                strInput = Replace(strInput, "/", "\/")
            End If
            If strInput.Contains(Chr(34)) = True Then
                strInput = Replace(strInput, Chr(34), "\" & Chr(34))
            End If
        End If
        Return strInput
    End Function
    ''' <summary>
    ''' Shows a message and returns False at the first gap it finds. It checks, in this order, the
    ''' installation id, the school id text, the base address, the bucket name, then the part,
    ''' assessment, term and trial selections. A selection still on gCnstSelect also moves focus to
    ''' its combo box.
    ''' </summary>
    Private Function isValidUpload()
        If txtInstllationId.Text = "" Then
            uMsgI("Set Installation Id")
            Return False
        End If
        If txteSSSchoolId.Text = "" Then
            uMsgI("Set telviLio School Id")
            Return False
        End If
        If strBaseAddress = "" Then
            uMsgI("Set telviLio Base Address ")
            Return False
        End If
        If strBucketName = "" Then
            uMsgI("Set telviLio Bucket Name ")
            Return False
        End If
        If cboPart.SelectedValue = gCnstSelect Then
            uMsgI(" Select Part")
            cboPart.Focus()
            Return False
        End If
        If cboAssessment.SelectedValue = gCnstSelect Then
            uMsgI(" Select Assessment Type")
            cboAssessment.Focus()
            Return False
        End If
        If cboTerm.SelectedValue = gCnstSelect Then
            uMsgI(" Select Term")
            cboTerm.Focus()
            Return False
        End If
        If cboTrial.SelectedValue = gCnstSelect Then
            uMsgI(" Select Assessment")
            cboTrial.Focus()
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' The return value of getUserDetails is ignored because that method also stores its result in
    ''' dtTempUsers1. True means at least one assignment row was found.
    ''' </summary>
    Private Function getDetails()
        getUserDetails()
        If dtTempUsers1.Rows.Count > 0 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns every course subject assessment joined to its trials, with no filter from the form.
    ''' The returned table is the same object held in dt until dt is assigned again.
    ''' </summary>
    Private Function getSubjectDetails() As DataTable
        Dim strQuery As String
        strQuery = "SELECT USACourseSubjectAssessment.CourseSubjectAssessmentId, CourseSubjectId, AssessmentId, TermId, TrialId, MaxMark, CourseSubjectTrialId FROM  USACourseSubjectAssessment INNER JOIN USACourseSubjectTrial ON USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId "
        dt = getDataTable(strQuery, conSchool)
        Return dt
    End Function
    ''' <summary>
    ''' Builds dtTempUsers1 in two passes. The first pass reads whole-subject permissions from
    ''' USAUserPower. The second reads sub-subject permissions from USAUserPowerSubSubject and
    ''' appends them with an extra SubSubjectId column. Both passes keep only divisions and staff
    ''' whose IsInsertedTELVILIOOnline is set, and only subjects whose IsInsertedeSSOnline is set.
    ''' </summary>
    Private Function getUserDetails()
        Dim filter1, filter2 As String
        filter1 = " 1=1"
        filter2 = " 1=1"
        gDataPath = getPath()
        Dim strSourcePath As String
        ' Staff rows come from StaffRegister in a separate password-protected Register.mdb in the
        ' data path. The bracketed external-database syntax lets that table be joined with
        ' conSchool tables inside one query.
        strSourcePath = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].StaffRegister"
        Dim strQuery As String
        ' For user and course, the "all" value adds no condition. The custom value uses the comma
        ' list kept in the combo's Tag inside an IN clause; for example, Tag "3,7" gives UserId IN
        ' (3,7). Any other value filters on that single id.
        If cboUser.SelectedValue <> gCnstAll Then
            If cboUser.SelectedValue = gCnstCustom Then
                filter1 = filter1 & " AND USAUserPower.UserId IN (" & (cboUser.Tag) & ")"
            Else
                filter1 = filter1 & " AND USAUserPower.UserId =" & cboUser.SelectedValue
            End If
        End If
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then
                filter1 = filter1 & " AND USACoursePart.CourseID IN (" & (cboCourse.Tag) & ")"
            Else
                filter1 = filter1 & " AND USACoursePart.CourseID =" & cboCourse.SelectedValue
            End If
        End If
        If cboPart.SelectedValue <> gCnstSelect Then
            filter1 = filter1 & " AND ((USACoursePart.PartId)= " & cboPart.SelectedValue & " )"
        End If
        If cboTerm.SelectedValue <> gCnstSelect Then
            filter1 = filter1 & " AND ((USACourseSubjectTrial.TermId)= " & cboTerm.SelectedValue & " )"
        End If
        If cboTrial.SelectedValue <> gCnstSelect Then
            filter1 = filter1 & " AND ((USACourseSubjectTrial.TrialId)= " & cboTrial.SelectedValue & " )"
        End If
        filter1 = filter1 & " AND Divisions.IsInsertedTELVILIOOnline Is Not Null "
        filter1 = filter1 & " AND Staffs.IsInsertedTELVILIOOnline Is Not Null"

        ' Only for part gcnstPart1Id are trials with a MaxMark that is not above zero left out.
        If (cboPart.SelectedValue <> gCnstSelect And cboPart.SelectedValue = gcnstPart1Id) Then
            filter1 = filter1 & " AND USACourseSubjectTrial.MaxMark > 0"
        End If
        ' ORDER BY is added to the filter text itself, so the filter has to be the last text after
        ' WHERE.
        filter1 = filter1 & " ORDER BY ToolOrder ASC "

        ' The left join on USACourseSubjectTrialTool gives one row per tool, or a single row with
        ' null tool columns when the trial has no tools. These column positions are the ones the
        ' appended sub-subject rows follow.
        strQuery = "(SELECT DISTINCT reg.StaffID, reg.Name, USAUserPower.CourseSubjectId, USAUserPower.DivisionId, USAUserPower.SubjectId AS OptionSubjectId, USACourseSubjectTrialTool.ToolId, USACourseSubjectTrial.MaxMark, USACoursePart.EntryMethod, Subjects.SubjectId, USACourseSubjectTrialTool.MaxMark AS ToolMaxMark, USACourseSubjectTrialTool.ToolOrder
                    FROM (((USACoursePart INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) 
                    INNER JOIN (Divisions INNER JOIN ((((((USAUserPower INNER JOIN (SELECT *  FROM " & strSourcePath & ")  AS reg ON USAUserPower.UserId = reg.UserId) 
                    INNER JOIN USACourseSubject AS Subjects ON USAUserPower.CourseSubjectId = Subjects.CourseSubjectId) 
                    INNER JOIN (SELECT * FROM USASubjectMaster WHERE USASubjectMaster.IsInsertedeSSOnline Is Not Null )  AS USASubjectMaster ON Subjects.SubjectId = USASubjectMaster.SubjectId) 
                    LEFT JOIN (SELECT * FROM USASubjectMaster WHERE USASubjectMaster.IsInsertedeSSOnline Is Not Null )  AS OptionalSubjects ON USAUserPower.SubjectId = OptionalSubjects.SubjectId) 
                    INNER JOIN USACourseSubjectAssessment ON USAUserPower.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) 
                    INNER JOIN Staffs ON reg.StaffID = Staffs.StaffID) ON Divisions.DivisionId = USAUserPower.DivisionId) ON (USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) AND (USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId)) 
                    INNER JOIN USACourseSubjectTrial ON USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) 
                    LEFT JOIN 
                    USACourseSubjectTrialTool ON USACourseSubjectTrial.CourseSubjectTrialId = USACourseSubjectTrialTool.CourseSubjectTrialId WHERE " & filter1 & ")"
        dtTempUsers1 = New DataTable
        dtTempUsers1 = getDataTable(strQuery, conSchool)
        Dim I As Integer
        Dim dtUsers As DataTable
        Dim dtStaff As DataTable
        ' Working on a copy lets rows change while the loop runs. Deleted rows stay in the
        ' collection until AcceptChanges, so the indexes do not shift during the loop.
        dtUsers = dtTempUsers1.Copy
        If dtUsers.Rows.Count > 0 Then
            For I = 0 To dtUsers.Rows.Count - 1
                ' A row tied to a tool is checked against the staff member's permissions for that
                ' tool. A match leaves the row as it is. Otherwise, a permission with a null
                ' ToolId turns the row into a whole-subject row with its tool columns cleared, and
                ' no permission at all deletes the row. Rows without a tool, or whose staff id
                ' finds no user, are not touched.
                If IsDBNull(dtUsers.Rows(I).Item("ToolId")) = False Then
                    strQuery = "SELECT DISTINCT reg.UserID as UserId,reg.Name as Name   FROM (USAUserPower INNER Join(SELECT *  FROM " & strSourcePath & ") AS reg ON USAUserPower.UserId=reg.UserId) INNER JOIN Staffs ON Staffs.StaffID=reg.StaffID
                    WHERE Staffs.IsInsertedTELVILIOOnline Is Not Null AND Staffs.StaffID=" & dtUsers.Rows(I).Item("StaffID") & ""
                    dtStaff = getDataTable(strQuery, conSchool)
                    If dtStaff.Rows.Count > 0 Then
                        filter1 = ""
                        ' filter1 is reused here as a per-row suffix; the main query has already
                        ' run, so this does not change it. An optional subject narrows the
                        ' permission check to that subject.
                        If IsDBNull(dtUsers.Rows(I).Item("OptionSubjectId")) = False Then
                            filter1 = filter1 & "  AND SubjectId=" & dtUsers.Rows(I).Item("OptionSubjectId") & ""
                        End If
                        strQuery = "SELECT * FROM USAUserPower WHERE UserId=" & dtStaff.Rows(0).Item("UserId") & " AND CourseSubjectId=" & dtUsers.Rows(I).Item("CourseSubjectId") & " AND DivisionId=" & dtUsers.Rows(I).Item("DivisionId") & " AND ToolId=" & dtUsers.Rows(I).Item("ToolId") & "" & filter1
                        Dim dtUserPowers As DataTable
                        dtUserPowers = getDataTable(strQuery, conSchool)
                        If dtUserPowers.Rows.Count = 0 Then
                            strQuery = "SELECT * FROM USAUserPower WHERE UserId=" & dtStaff.Rows(0).Item("UserId") & " AND CourseSubjectId=" & dtUsers.Rows(I).Item("CourseSubjectId") & " AND DivisionId=" & dtUsers.Rows(I).Item("DivisionId") & " AND ToolId Is Null" & filter1
                            ' dtStaff is loaded again at the start of each iteration, so
                            ' overwriting it here affects only this row.
                            dtStaff = getDataTable(strQuery, conSchool)
                            If dtStaff.Rows.Count > 0 Then
                                dtUsers.Rows(I).Item("ToolId") = DBNull.Value
                                dtUsers.Rows(I).Item("ToolMaxMark") = DBNull.Value
                                dtUsers.Rows(I).Item("ToolOrder") = DBNull.Value
                            Else
                                dtUsers.Rows(I).Delete()
                            End If
                        End If
                    End If
                End If
            Next
            ' Commits the deletions so those rows are removed before the table becomes
            ' dtTempUsers1 again.
            dtUsers.AcceptChanges()
            dtTempUsers1 = dtUsers.Copy
        End If
        ' Same filter rules as the first pass, except that the user condition is on
        ' USAUserPowerSubSubject.
        If cboUser.SelectedValue <> gCnstAll Then
            If cboUser.SelectedValue = gCnstCustom Then
                filter2 = filter2 & " AND USAUserPowerSubSubject.UserId IN (" & (cboUser.Tag) & ")"
            Else
                filter2 = filter2 & " AND USAUserPowerSubSubject.UserId =" & cboUser.SelectedValue
            End If
        End If
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then
                filter2 = filter2 & " AND USACoursePart.CourseID IN (" & (cboCourse.Tag) & ")"
            Else
                filter2 = filter2 & " AND USACoursePart.CourseID =" & cboCourse.SelectedValue
            End If
        End If
        If cboPart.SelectedValue <> gCnstSelect Then
            filter2 = filter2 & " AND ((USACoursePart.PartId)= " & cboPart.SelectedValue & " )"
        End If
        If cboTerm.SelectedValue <> gCnstSelect Then
            filter2 = filter2 & " AND ((USACourseSubjectTrial.TermId)= " & cboTerm.SelectedValue & " )"
        End If
        If cboTrial.SelectedValue <> gCnstSelect Then
            filter2 = filter2 & " AND ((USACourseSubjectTrial.TrialId)= " & cboTrial.SelectedValue & " )"
        End If
        filter2 = filter2 & " AND Divisions.IsInsertedTELVILIOOnline Is Not Null"
        filter2 = filter2 & " AND Staffs.IsInsertedTELVILIOOnline Is Not Null"

        If (cboPart.SelectedValue <> gCnstSelect And cboPart.SelectedValue = gcnstPart1Id) Then
            filter2 = filter2 & " AND USACourseSubjectTrial.MaxMark > 0"
        End If
        filter2 = filter2 & " ORDER BY ToolOrder ASC "

        ' MaxScore from the sub-subject trial is given the alias MaxMark, and the tool columns
        ' come from USACourseSubSubjectTrialTool. The appended rows therefore carry sub-subject
        ' limits in the same columns the first pass fills.
        strQuery = "SELECT DISTINCT reg.UserID, reg.StaffID, reg.Name, USAUserPowerSubSubject.CourseSubjectId, Subjects.SubjectId, USAUserPowerSubSubject.DivisionId, USACourseSubSubjectTrial.SubjectId AS SubSubjectId, USACourseSubSubjectTrial.MaxScore AS MaxMark, USACoursePart.EntryMethod, USACourseSubSubjectTrial.CourseSubSubjectTrialId, USACourseSubSubjectTrialTool.ToolId, USACourseSubSubjectTrialTool.MaxMark AS ToolMaxMark, USACourseSubSubjectTrialTool.ToolOrder
                    FROM (USACourseSubjectTrial INNER JOIN ((USACoursePart INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) 
                    INNER JOIN ((((((((USAUserPowerSubSubject INNER JOIN (SELECT *  FROM " & strSourcePath & ")  AS reg ON USAUserPowerSubSubject.UserId = reg.UserId) 
                    INNER JOIN USACourseSubject AS Subjects ON USAUserPowerSubSubject.CourseSubjectId = Subjects.CourseSubjectId) 
                    INNER JOIN (SELECT * FROM USASubjectMaster WHERE USASubjectMaster.IsInsertedeSSOnline Is Not Null )  AS USASubjectMaster ON Subjects.SubjectId = USASubjectMaster.SubjectId) 
                    LEFT JOIN (SELECT * FROM USASubjectMaster WHERE USASubjectMaster.IsInsertedeSSOnline Is Not Null )  AS OptionalSubjects ON USAUserPowerSubSubject.SubjectId = OptionalSubjects.SubjectId) 
                    INNER JOIN USACourseSubjectAssessment ON USAUserPowerSubSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId) 
                    INNER JOIN Divisions ON USAUserPowerSubSubject.DivisionId = Divisions.DivisionID) 
                    INNER JOIN Staffs ON reg.StaffID = Staffs.StaffID) 
                    INNER JOIN USACourseSubSubjectTrial ON USAUserPowerSubSubject.SubjectId = USACourseSubSubjectTrial.SubjectId) ON (USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId) AND (USACourseSubject.CourseSubjectId = USACourseSubjectAssessment.CourseSubjectId)) ON (USACourseSubjectAssessment.CourseSubjectAssessmentId = USACourseSubjectTrial.CourseSubjectAssessmentId) AND (USACourseSubjectTrial.CourseSubjectTrialId = USACourseSubSubjectTrial.CourseSubjectTrialId)) 
                    LEFT JOIN USACourseSubSubjectTrialTool ON USACourseSubSubjectTrial.CourseSubSubjectTrialId = USACourseSubSubjectTrialTool.CourseSubSubjectTrialId
                    WHERE " & filter2
        dtTempUsers2 = New DataTable
        dtTempUsers2 = getDataTable(strQuery, conSchool)
        ' A column added only by name holds strings, and the first-pass rows get null in it.
        dtTempUsers1.Columns.Add("SubSubjectId")
        If dtTempUsers2.Rows.Count > 0 Then
            For I = 0 To dtTempUsers2.Rows.Count - 1
                ' Values are placed by position in the first pass's column order, with
                ' OptionSubjectId set to null and SubSubjectId last. UserID and
                ' CourseSubSubjectTrialId from this query are not kept. The appended rows come
                ' after the sorted first-pass rows, so the whole table is not ordered by
                ' ToolOrder.
                dtTempUsers1.Rows.Add(dtTempUsers2.Rows(I).Item("StaffID"), dtTempUsers2.Rows(I).Item("Name"), dtTempUsers2.Rows(I).Item("CourseSubjectId"), dtTempUsers2.Rows(I).Item("DivisionId"), DBNull.Value, dtTempUsers2.Rows(I).Item("ToolId"), dtTempUsers2.Rows(I).Item("MaxMark"), dtTempUsers2.Rows(I).Item("EntryMethod"), dtTempUsers2.Rows(I).Item("SubjectId"), dtTempUsers2.Rows(I).Item("ToolMaxMark"), dtTempUsers2.Rows(I).Item("ToolOrder"), dtTempUsers2.Rows(I).Item("SubSubjectId"))
            Next
        End If
        ' Marks the appended rows unchanged so the table holds no pending changes.
        dtTempUsers1.AcceptChanges()
        Return dtTempUsers1
    End Function
    ''' <summary>
    ''' Builds an UploadData from the school id parameter on conReg, the installation id text, the
    ''' academic year, the address and bucket settings, the given action key, strFileName and
    ''' blnNewUpload. CInt fails when the installation id text is not a number. The response text is
    ''' copied into strOnlineResponse before the object is released.
    ''' </summary>
    Private Function uploadtoeSSOnline(fileActionKey As String) As Boolean
        Dim objUpload As New UploadData()
        objUpload.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg)
        objUpload.installationId = CInt(txtInstllationId.Text)
        objUpload.academicYear = gAcademicYearDesc
        objUpload.baseAddress = strBaseAddress
        objUpload.bucketName = strBucketName
        objUpload.fileActionKey = fileActionKey
        objUpload.fileName = strFileName
        objUpload.password = isAuthenticatedUser
        objUpload.isNewUpload = blnNewUpload
        Dim intResonse As Integer = objUpload.UploadSchoolData()
        strOnlineResponse = objUpload.onlineResponse
        objUpload = Nothing
        ' Any non-zero result counts as success; for example, 0 gives False and 1 or -1 gives
        ' True.
        Return IIf((intResonse) = 0, False, True)
    End Function
    ''' <summary>
    ''' Runs only when isValidCancel passes, and sets strAction to "R" first. When the stored
    ''' authenticated-user parameter equals the fixed value, cancel runs at once; otherwise the user
    ''' login dialog opens modally. Both branches record this form's name in
    ''' frmUserLogin.strFormName. Any exception goes to errorTrap and the cursor is reset.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        'Cancel
        Try
            If isValidCancel() Then
                strAction = "R"
                If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg) = "z†‰‰|z‹" Then
                    frmUserLogin.strFormName = Me.Name
                    [cancel]()
                Else
                    frmUserLogin.strFormName = Me.Name
                    frmUserLogin.BringToFront()
                    frmUserLogin.ShowDialog()
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
            Me.Cursor = Cursors.Default
        End Try
    End Sub
End Class
