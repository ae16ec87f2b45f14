' Moves downloaded marks into the local school database. It finds the assessment, trial and
' sub-subject trial ids for the current selection and creates a sub-subject trial entry row when
' none exists. It turns each mark into a percentage and grade id, and rewrites the rows that
' record who entered marks for a division. It then confirms the download with the online service
' and flags the uploaded rows as downloaded. These methods share form-level fields such as dt, the
' id fields, percentage and gradeId, so each one reads what an earlier call left behind and
' overwrites the shared dt.
Imports System.Data.OleDb

Partial Public Class frmUASDownloadMarks
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resolves the chain of ids for the current subject, assessment, term and trial into form
    ''' fields. It inserts a sub-subject trial entry when the lookup finds none, and adds the entry
    ''' id to strSubSubjectTrialEntryId. Pass tranObj when the caller's inserts must join its
    ''' transaction.
    ''' </summary>
    Private Sub getSubSubjectIds(Optional ByVal tranObj As OleDbTransaction = Nothing)
        Dim sqlStr As String
        Dim cmd As New OleDbCommand


        ' Resets to -1, meaning not found, so ids from the previous subject are not reused when a
        ' lookup returns no row.
        trialEntryId = -1
        SubSubjectTrialEntryById = -1
        SubSubjectTrialEntryId = -1

        sqlStr = "SELECT USACourseSubjectAssessment.CourseSubjectAssessmentId
                    FROM USACourseSubjectAssessment
                    WHERE CourseSubjectId= " & courseSubid & " AND AssessmentId=" & cboAssessment.SelectedValue & ""

        If tranObj Is Nothing Then
            cmd = New OleDbCommand(sqlStr, conSchool)
        Else
            cmd = New OleDbCommand(sqlStr, conSchool, tranObj)
        End If

        ' ExecuteScalar returns Nothing when no row matches, so courseSubAssessmentId keeps its
        ' earlier value in that case. The query runs a second time to read the value.
        If Not cmd.ExecuteScalar Is Nothing Then
            courseSubAssessmentId = cmd.ExecuteScalar
        End If

        ' Must run after courseSubAssessmentId is set, because getCourseSubjectTrialId filters on
        ' it.
        Call getCourseSubjectTrialId(tranObj)

        sqlStr = "SELECT USATrialMarkEntry.TrialEntryId
                FROM ((USACourseSubjectTrial INNER JOIN USATrialMarkEntry ON USACourseSubjectTrial.CourseSubjectTrialId = USATrialMarkEntry.CourseSubjectTrialId) INNER JOIN USACourseSubSubjectTrial ON USACourseSubjectTrial.CourseSubjectTrialId = USACourseSubSubjectTrial.CourseSubjectTrialId) INNER JOIN USASubSubjectTrialMarkEntry ON USACourseSubSubjectTrial.CourseSubSubjectTrialId = USASubSubjectTrialMarkEntry.CourseSubSubjectTrialId
                WHERE (((USACourseSubSubjectTrial.CourseSubSubjectTrialId)=" & courseSubSubjectTrialId & ") AND ((USATrialMarkEntry.CourseSubjectTrialId)=" & courseSubjectTrialId & "))"

        If tranObj Is Nothing Then
            cmd = New OleDbCommand(sqlStr, conSchool)
        Else
            cmd = New OleDbCommand(sqlStr, conSchool, tranObj)
        End If

        If Not cmd.ExecuteScalar Is Nothing Then
            trialEntryId = cmd.ExecuteScalar
        End If

        ' Sets courseSubSubjectTrialId, which the entry lookup below filters on.
        Call getCourseSubSubjectTrialId(tranObj)

        sqlStr = "SELECT USASubSubjectTrialMarkEntry.SubSubjectTrialEntryId
                            FROM USASubSubjectTrialMarkEntry
                            WHERE USASubSubjectTrialMarkEntry.CourseSubSubjectTrialId=" & courseSubSubjectTrialId & " AND CourseSubjectId=" & courseSubid & " AND TermId=" & termId & ""

        If tranObj Is Nothing Then
            cmd = New OleDbCommand(sqlStr, conSchool)
        Else
            cmd = New OleDbCommand(sqlStr, conSchool, tranObj)
        End If

        ' An existing entry is reused and its division row is looked up. Otherwise a new id is
        ' allocated and the entry row is inserted in the same transaction.
        If Not cmd.ExecuteScalar Is Nothing Then
            SubSubjectTrialEntryId = cmd.ExecuteScalar

            sqlStr = "Select USASubSubjectTrialEntryBy.SubSubjectTrialEntryById FROM USASubSubjectTrialEntryBy WHERE USASubSubjectTrialEntryBy.SubSubjectTrialEntryId=" & SubSubjectTrialEntryId & " And USASubSubjectTrialEntryBy.DivisionId=" & DivisionId & ""

            If tranObj Is Nothing Then
                cmd = New OleDbCommand(sqlStr, conSchool)
            Else
                cmd = New OleDbCommand(sqlStr, conSchool, tranObj)
            End If

            If Not cmd.ExecuteScalar Is Nothing Then
                SubSubjectTrialEntryById = cmd.ExecuteScalar
            End If
        Else
            ' getNewId supplies the key for the new row, and saveSubSubjectTrialMarkEntry reads it
            ' from SubSubjectTrialEntryId.
            SubSubjectTrialEntryId = getNewId("SubSubjectTrialEntryId", "USASubSubjectTrialMarkEntry", conSchool, tranObj)
            Call saveSubSubjectTrialMarkEntry(dtUploadDetails, tranObj)
        End If

        ' Builds a comma-separated id list over repeated calls. Starting from "", ids 5 and then 8
        ' give "5" and then "5,8".
        If Not SubSubjectTrialEntryId = -1 Then
            If strSubSubjectTrialEntryId <> "" Then
                strSubSubjectTrialEntryId = strSubSubjectTrialEntryId & "," & SubSubjectTrialEntryId
            Else
                strSubSubjectTrialEntryId = SubSubjectTrialEntryId
            End If
        End If

    End Sub

    ''' <summary>
    ''' Takes the first CourseSubjectTrialId for the assessment, term and trial picked in the
    ''' combos. If no row matches, the field keeps its previous value. The form-level dt is
    ''' overwritten.
    ''' </summary>
    Private Sub getCourseSubjectTrialId(Optional tranObj As OleDbTransaction = Nothing)
        Dim sqlStr As String
        sqlStr = "Select USACourseSubjectTrial.CourseSubjectTrialId From USACourseSubjectTrial Where  USACourseSubjectTrial.CourseSubjectAssessmentId =" & courseSubAssessmentId & " And USACourseSubjectTrial.TermId =" & cboTerm.SelectedValue & " And USACourseSubjectTrial.TrialId =" & cboTrial.SelectedValue

        If tranObj Is Nothing Then
            dt = getDataTable(sqlStr, conSchool)
        Else
            dt = getDataTable(sqlStr, conSchool, tranObj)
        End If

        If dt.Rows.Count > 0 Then
            courseSubjectTrialId = dt.Rows(0)("CourseSubjectTrialId")
        End If
    End Sub

    ''' <summary>
    ''' Looks up the sub-subject trial under the same assessment, term and trial, narrowed to
    ''' subSubjectId.
    ''' </summary>
    Private Sub getCourseSubSubjectTrialId(Optional tranObj As OleDbTransaction = Nothing)
        Dim sqlStr As String
        sqlStr = "SELECT USACourseSubSubjectTrial.CourseSubSubjectTrialId
                FROM USACourseSubjectTrial INNER JOIN USACourseSubSubjectTrial ON USACourseSubjectTrial.CourseSubjectTrialId = USACourseSubSubjectTrial.CourseSubjectTrialId
                WHERE (((USACourseSubjectTrial.CourseSubjectAssessmentId)=" & courseSubAssessmentId & ") AND ((USACourseSubjectTrial.TermId)=" & cboTerm.SelectedValue & ") AND ((USACourseSubjectTrial.TrialId)=" & cboTrial.SelectedValue & ") AND ((USACourseSubSubjectTrial.SubjectId)=?))"

        Dim cmd As OleDbCommand
        If tranObj Is Nothing Then
            cmd = New OleDbCommand(sqlStr, conSchool)
        Else
            cmd = New OleDbCommand(sqlStr, conSchool, tranObj)
        End If
        ' OleDb binds parameters by position, so this single value fills the only ? in the query.
        cmd.Parameters.AddWithValue("?", subSubjectId)

        dt = New DataTable
        Using da As New OleDbDataAdapter(cmd)
            da.Fill(dt)
        End Using

        If dt.Rows.Count > 0 Then
            courseSubSubjectTrialId = dt.Rows(0)("CourseSubSubjectTrialId")
        End If
    End Sub

    ''' <summary>
    ''' Inserts the entry row keyed by the id that getSubSubjectIds has just allocated. The
    ''' Hashtable maps column names to values for saveRecords.
    ''' </summary>
    Private Sub saveSubSubjectTrialMarkEntry(dtUploadDetails As DataTable, tranobj As OleDbTransaction)
        ht = New Hashtable
        ht.Add("SubSubjectTrialEntryId", SubSubjectTrialEntryId)
        ht.Add("CourseSubSubjectTrialId", courseSubSubjectTrialId)
        ht.Add("CourseSubjectId", courseSubid)
        ht.Add("TermId", cboTerm.SelectedValue)
        saveRecords("USASubSubjectTrialMarkEntry", ht, "", conSchool, tranobj)
    End Sub

    ''' <summary>
    ''' Delete-then-insert leaves exactly one entered-by row per entry and division. The commands
    ''' always take tranobj, so this expects an open transaction.
    ''' </summary>
    Private Sub saveSubSubjectTrialEntryBy(dtUploadDetails As DataTable, tranobj As OleDbTransaction)
        ht = New Hashtable
        Dim sqlstr As String = "SELECT SubSubjectTrialEntryById FROM USASubSubjectTrialEntryBy WHERE SubSubjectTrialEntryId=" & SubSubjectTrialEntryId & " AND DivisionId=" & DivisionId & ""
        cmd = New OleDbCommand(sqlstr, conSchool, tranobj)

        ' The delete runs only when a row exists, whether the scalar comes back as Nothing or
        ' DBNull. The scalar is executed twice.
        If Not IsDBNull(cmd.ExecuteScalar) And Not IsNothing(cmd.ExecuteScalar) Then
            sqlstr = "DELETE FROM USASubSubjectTrialEntryBy WHERE SubSubjectTrialEntryId=" & SubSubjectTrialEntryId & " AND DivisionId=" & DivisionId & ""
            cmd = New OleDbCommand(sqlstr, conSchool, tranobj)
            cmd.ExecuteNonQuery()
        End If

        ht.Add("SubSubjectTrialEntryId", SubSubjectTrialEntryId)
        ht.Add("DivisionId", DivisionId)
        ht.Add("StaffId", staffId)
        ht.Add("UserId", userId)
        ' Only the first element of entryDate is stored.
        ht.Add("EntryDate", strSQL(entryDate(0)))
        ' The checking staff member is left empty for sub-subject rows.
        ht.Add("CheckStaffId", DBNull.Value)
        ht.Add("SubSubjectTrialEntryById", getNewId("SubSubjectTrialEntryById", "USASubSubjectTrialEntryBy", conSchool, tranobj))
        saveRecords("USASubSubjectTrialEntryBy", ht, "", conSchool, tranobj)

    End Sub

    ''' <summary>
    ''' Results go to the percentage and gradeId fields. mark is ByVal, so the assignments to it
    ''' here stay local. An empty or "." mark clears the grade, and 0 is graded as 0 percent.
    ''' </summary>
    Private Sub getPercentage(mark As String, maxMark As String, tranObj As OleDbTransaction)
        If mark = Nothing Then
            mark = Nothing
            percentage = 0
            gradeId = Nothing
            Exit Sub

        ElseIf mark = "." Then
            mark = Nothing
            percentage = 0
            gradeId = Nothing
            Exit Sub

        ElseIf mark = 0 Then
            mark = 0
            percentage = 0
            Call setGrade(percentage, tranObj)
            Exit Sub

        ElseIf Val(mark) > Val(maxMark) Then
            Exit Sub
        End If

        mark = IIf(IsNumeric(mark), getTwoDecimals(mark), mark)

        ' For Part 1 the mark is scaled to a percentage before grading. For example, 45 out of 60
        ' gives 75, which ourRound then rounds. For other parts with entryMethod "Mark", the raw
        ' mark is graded directly.
        If cboPart.SelectedValue = gcnstPart1Id Then
            percentage = (Val(mark) / Val(maxMark)) * 100
            percentage = ourRound((percentage))
            mark = mark
            percentage = percentage
            Call setGrade(percentage, tranObj)
        ElseIf entryMethod = "Mark" Then
            mark = mark
            Call setGrade(mark, tranObj)
        End If

    End Sub

    ''' <summary>
    ''' getGrade runs first and replaces dt with the grade rows for the course part's grade type,
    ''' which the Select calls below filter.
    ''' </summary>
    Private Sub setGrade(ByVal percent As Decimal, ByVal tranObj As OleDbTransaction)
        Dim Row() As DataRow
        Call getGrade(tranObj)
        If cboPart.SelectedValue = gcnstPart1Id Then
            ' Part 1 picks the band whose MinPercentage..MaxPercentage range contains percent,
            ' bounds included.
            Row = dt.Select("MinPercentage<=" & percent & " AND MaxPercentage>=" & percent)
        Else
            If percent = 0 Or percent - Int(percent) > 0 Then
                percent = Int(percent) + 1
            End If
            ' Parts other than Part 1 match by the grade name held in the Grade field.
            Row = dt.Select("GradeName = '" & Grade & "'")
        End If

        ' If no grade matches, gradeId keeps whatever value it held before.
        If Row.Count > 0 Then
            gradeId = Row(0)("GradeId")
        End If
    End Sub

    ''' <summary>
    ''' getGradeTypeId must run first because the query needs gradeTypeId. Both methods assign dt,
    ''' and the grade list is written last. With gradeTypeId -1 the list is expected to be empty.
    ''' </summary>
    Private Sub getGrade(Optional tranObj As OleDbTransaction = Nothing)
        Call getGradeTypeId(tranObj)
        Dim sqlStr As String = "SELECT GradeId,USAGradeMaster.GradeName, USAGradeMaster.GradePoint, USAGradeMaster.MinPercentage, USAGradeMaster.MaxPercentage " & _
                                " FROM USAGradeMaster" & _
                                " WHERE USAGradeMaster.GradeTypeId=" & gradeTypeId
        dt = getDataTable(sqlStr, conSchool, tranObj)
    End Sub

    ''' <summary>
    ''' Reads the grade type from the course part that owns the current course subject. It stays -1
    ''' when no row matches.
    ''' </summary>
    Private Sub getGradeTypeId(Optional tranObj As OleDbTransaction = Nothing)
        gradeTypeId = -1
        Dim sqlStr As String = "SELECT USACoursePart.GradeTypeId
                    FROM USACoursePart INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId" & _
                        " WHERE USACourseSubject.CourseSubjectId=" & courseSubid & " AND USACourseSubject.SubjectId=" & subjectId & ""

        dt = getDataTable(sqlStr, conSchool, tranObj)
        If dt.Rows.Count > 0 Then
            gradeTypeId = dt.Rows(0)("GradeTypeId")
        End If
    End Sub

    ''' <summary>
    ''' Replaces the entered-by row for the trial entry and division with one built from the first
    ''' row of dtUploadDetails. That row must exist.
    ''' </summary>
    Private Sub saveTrialMarkentryBy(ByVal dtUploadDetails As DataTable, tranObj As OleDbTransaction)
        Dim sqlStr As String
        Dim ht As New Hashtable
        ' With an option subject, lookup and delete are also limited to subjectId, so rows for
        ' other option subjects in the division survive.
        If optionSubjectId <> 0 Then
            sqlStr = "SELECT TrialEntryById" & _
                    " FROM USATrialEntryBy" & _
                    " WHERE TrialEntryId=" & trialEntryId & " AND DivisionId=" & DivisionId & " AND SubjectId=" & subjectId & ""
        Else
            sqlStr = "SELECT TrialEntryById" & _
                    " FROM USATrialEntryBy" & _
                    " WHERE TrialEntryId=" & trialEntryId & " AND DivisionId=" & DivisionId & ""
        End If

        cmd = New OleDbCommand(sqlStr, conSchool, tranObj)

        If Not IsDBNull(cmd.ExecuteScalar) And Not IsNothing(cmd.ExecuteScalar) Then
            If optionSubjectId <> 0 Then
                sqlStr = "DELETE FROM USATrialEntryBy" & _
                        " WHERE TrialEntryId=" & trialEntryId & " AND DivisionId=" & DivisionId & " AND SubjectId=" & subjectId & ""
            Else
                sqlStr = "DELETE FROM USATrialEntryBy" & _
                        " WHERE TrialEntryId=" & trialEntryId & " AND DivisionId=" & DivisionId & ""
            End If

            cmd = New OleDbCommand(sqlStr, conSchool, tranObj)
            cmd.ExecuteNonQuery()
        End If

        ht.Add("TrialEntryId", trialEntryId)
        ht.Add("DivisionId", dtUploadDetails.Rows(0)("DivisionId"))
        ht.Add("StaffId", dtUploadDetails.Rows(0)("StaffId"))
        ' The staff member who entered the marks is also recorded as the checker.
        ht.Add("CheckStaffId", dtUploadDetails.Rows(0)("StaffId"))
        ht.Add("UserId", userId)
        ht.Add("EntryDate", strSQL(entryDate(0)))

        ' OptionSubjectId wins when it is not DBNull. Otherwise the main SubjectId is stored.
        If Not IsDBNull(dtUploadDetails.Rows(0)("OptionSubjectId")) Then
            ht.Add("SubjectId", dtUploadDetails.Rows(0)("OptionSubjectId"))
        Else
            ht.Add("SubjectId", dtUploadDetails.Rows(0)("SubjectId"))
        End If
        ht.Add("TrialEntryById", getNewId("TrialEntryById", "USATrialEntryBy", conSchool, tranObj))
        saveRecords("USATrialEntryBy", ht, "", conSchool, tranObj)
    End Sub

    ''' <summary>
    ''' Sends the uploaded ids and file details to the online service under the
    ''' "MARK_ENTRY_DOWNLOAD" action with tabulation type "UAS". The service's reply is kept in
    ''' strOnlineResponse. A return code of 0 means not confirmed, and any other value means
    ''' confirmed.
    ''' </summary>
    Private Function confirmDownload() As Boolean
        Dim ulrVar As Integer
        Dim onlineUpload As New telviLioOnline.UploadData

        onlineUpload.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg)
        onlineUpload.installationId = txtInstllationId.Text
        onlineUpload.academicYear = gAcademicYearDesc
        onlineUpload.baseAddress = strBaseAddress
        onlineUpload.bucketName = strBucketName
        onlineUpload.fileActionKey = "MARK_ENTRY_DOWNLOAD"
        onlineUpload.offlineUploadedIds = strUploadedIds
        onlineUpload.tabulationTypeCode = "UAS"
        onlineUpload.fileName = strFileName
        ulrVar = onlineUpload.ConfirmMarkEntry()
        strOnlineResponse = onlineUpload.onlineResponse
        onlineUpload = Nothing
        Return IIf(ulrVar = 0, False, True)
    End Function

    ''' <summary>
    ''' Collects the distinct staff ids of the chosen users into strStaffIds as a comma-separated
    ''' list. For example, rows 3 and 7 give "3,7", and no rows give "".
    ''' </summary>
    Private Sub getStaffIds()
        Dim strFromStaff As String = ""
        Dim sqlStr As String = ""
        Dim dt As New DataTable

        gDataPath = getPath()
        ' Uses the Access bracket syntax to read StaffRegister from Register.mdb under the data
        ' path inside the same query.
        strFromStaff = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].StaffRegister"

        ' With "all" users there is no filter. For the custom choice, cboUser.Tag is used as the
        ' IN list. Otherwise the single selected user id is used.
        If cboUser.SelectedValue <> gCnstAll Then
            If cboUser.SelectedValue = gCnstCustom Then
                sqlStr = sqlStr & " WHERE reg.UserId IN (" & cboUser.Tag & ")"
            Else
                sqlStr = sqlStr & " WHERE reg.UserId =" & cboUser.SelectedValue
            End If
        End If

        ' The filter built above goes into both halves. UNION returns a staff member who has both
        ' kinds of user power only once.
        sqlStr = "SELECT DISTINCT reg.StaffId FROM " & strFromStaff & " AS reg" & _
                " INNER JOIN USAUserPower ON USAUserPower.UserId=reg.UserID " & sqlStr & _
                " UNION" & _
                " SELECT DISTINCT reg.StaffId FROM " & strFromStaff & " AS reg" & _
                " INNER JOIN USAUserPowerSubSubject ON USAUserPowerSubSubject.UserId=reg.UserID " & sqlStr
        dt = getDataTable(sqlStr, Nothing)
        strStaffIds = ""
        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                If strStaffIds = "" Then
                    strStaffIds = dt.Rows(i)("StaffId")
                Else
                    strStaffIds = strStaffIds & "," & dt.Rows(i)("StaffId")
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the user fields for staffId. When several rows come back, the loop leaves the values
    ''' from the last row.
    ''' </summary>
    Private Sub getUserIds()
        Dim strFromStaff, sqlStr As String
        Dim strWhere As String = " 1=1"

        gDataPath = getPath()
        strFromStaff = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].StaffRegister"
        strWhere = strWhere & " AND ((Staffs.StaffId)= " & staffId & " )"

        sqlStr = "SELECT StaffRegister.UserID, FROM " & strFromStaff & "
                  WHERE " & strWhere

        dt = getDataTable(sqlStr, conReg)

        If dt.Rows.Count > 0 Then
            For i = 0 To dt.Rows.Count - 1
                userName = dt.Rows(i)("Name")
                userPswrd = Decrypt(dt.Rows(i)("UPassword"))
                userId = dt.Rows(i)("UserID")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Loads the name and decrypted password for the current userId. userId itself is not changed.
    ''' </summary>
    Private Sub getUser()
        Dim sqlStr As String
        Dim strWhere As String = " 1=1"

        strWhere = strWhere & " AND ((Users.UserId)= " & userId & " )"

        sqlStr = "SELECT Users.UserID, Users.Name, Users.UPassword FROM Users
                  WHERE " & strWhere

        dt = getDataTable(sqlStr, conReg)

        If dt.Rows.Count > 0 Then
            For i = 0 To dt.Rows.Count - 1
                userName = dt.Rows(i)("Name")
                userPswrd = Decrypt(dt.Rows(i)("UPassword"))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Flags the listed upload rows as downloaded, all with the same timestamp. Each id in
    ''' strIdtoUpdate gets its own positional parameter. For example, "12, 15" gives IN ( ?,? )
    ''' bound to "12" and "15".
    ''' </summary>
    Private Sub updateMarkEntry(ByVal tranObj As OleDbTransaction)
        Dim strUploadReference As String
        Dim sqlStr As String
        Dim Dtime As New DateTime
        Dim cmd As New OleDbCommand

        Dtime = DateTime.Now
        strUploadReference = Dtime.ToString("yyyy-MM-dd HH:mm:ss")


        ' Splitting an empty string yields one empty element, so the loop always adds at least one
        ' parameter.
        Dim ids() As String = strIdtoUpdate.Split(","c)
        Dim placeholders(ids.Length - 1) As String
        cmd = New OleDbCommand("", conSchool, tranObj)
        For n As Integer = 0 To ids.Length - 1
            placeholders(n) = "?"
            cmd.Parameters.AddWithValue("?", ids(n).Trim())
        Next

        sqlStr = "UPDATE USAUploadMarkEntryeSSOnline SET DownloadStatus = 'Y', DownloadDate=" & strSQL(strUploadReference) & " WHERE UploadId IN ( " & String.Join(",", placeholders) & " )"

        cmd.CommandText = sqlStr
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the item's state changes. So e.NewValue gives the toggled item's
    ''' coming state, while the other items are read as they stand. Select-all is ticked only when
    ''' every item will be checked.
    ''' </summary>
    Private Sub lstCustom_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstCustom.ItemCheck
        Try
            For i = 0 To lstCustom.Items.Count - 1
                If i = e.Index Then
                    If e.NewValue <> CheckState.Unchecked Then
                        Continue For
                    Else
                        ' chkLod is 1 only while this handler unticks the select-all box, and it
                        ' is set back to 0 right after.
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                Else
                    If lstCustom.Items.Item(i).Checked = False Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                End If
            Next
            chkCustomSelectAll.Checked = True
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a student with this admission number exists in the given division.
    ''' ExecuteScalar returns Nothing when no row matches. Pass tranObj to see rows inserted in the
    ''' caller's uncommitted transaction.
    ''' </summary>
    Private Function isStudentExists(ByVal admnNo As Integer, divId As Integer, tranObj As OleDb.OleDbTransaction) As Boolean
        Dim cmd As OleDbCommand
        Dim sqlStr As String = "SELECT AdmissionNo FROM Students WHERE AdmissionNo=" & admnNo & " AND DivisionID=" & divId & ""

        If tranObj Is Nothing Then
            cmd = New OleDbCommand(sqlStr, conSchool)
        Else
            cmd = New OleDbCommand(sqlStr, conSchool, tranObj)
        End If

        If cmd.ExecuteScalar Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
End Class
