' Sets up the form that downloads marks: on load it reads the installation and online settings
' from the registry, prepares the checkbox list, and fills a chain of combo boxes where each list
' is narrowed by the choice above it. The chain runs user, then course, then part, then
' assessment, with each fill method calling the next one at its end. A selection equal to gCnstAll
' or gCnstCustom is turned into a comma-separated id list kept in the combo's Tag and spliced into
' an SQL IN clause. A one-table DataSet of placeholder codes is rebuilt last.
Partial Public Class frmUASDownloadMarks
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both the success path and the Catch reset the cursor, so a failure inside init never leaves
    ''' the wait cursor showing; the error is then passed to errorTrap with "Item" as its context.
    ''' </summary>
    Private Sub frmUASDownloadMarks_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Cursor = Cursors.WaitCursor
            init()
            cboUser.Select()
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: refreshForm fills the combos and then clears the Staff and Course custom
    ''' arrays, and dsColAdd runs last so the placeholder table is rebuilt after everything else is
    ''' reset.
    ''' </summary>
    Private Sub init()
        initForm()
        clscustomarray.customok()
        listLoad()
        refreshForm()
        dsColAdd()
    End Sub

    Private Sub initForm()
        showTitleIcon(Me)
    End Sub

    ''' <summary>
    ''' The Id column has width 0, so it holds the hidden key while only the checkbox and Name show;
    ''' with HeaderStyle None the three columns appear as a plain checklist.
    ''' </summary>
    Private Sub listLoad()
        With lstCustom
            .Columns.Clear()
            .CheckBoxes = True
            .Columns.Add("Select", 18)
            .Columns.Add("Id", 0)
            .Columns.Add("Name", 180)
            .View = View.Details
            .GridLines = False
            .MultiSelect = False
            .FullRowSelect = True
            .HeaderStyle = ColumnHeaderStyle.None
        End With
    End Sub

    ''' <summary>
    ''' Used for the first load, and resets the form to its starting state: settings are re-read
    ''' through getParams on conReg, the custom panel and select-all box are cleared, and every
    ''' download progress label and the progress bar are hidden.
    ''' </summary>
    Private Sub refreshForm()
        txtInstllationId.Text = getParams("INSTALLATION-ID", conReg, Nothing)
        txteSSSchoolId.Text = geSSSchoolId
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg, Nothing)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg, Nothing)
        initCombo()
        pnlCustom.Visible = False
        chkCustomSelectAll.Checked = False
        ' These resets run after initCombo, so any custom staff or course picks from an earlier
        ' run are dropped after the combos are refilled.
        clscustomarray.contentDelete(clscustomarray.Staff)
        clscustomarray.contentDelete(clscustomarray.Course)
        strMasterKey = ""
        lblDownload.Visible = False
        lblStudCap.Visible = False
        lblStudPer.Visible = False
        lblName.Visible = False
        pgBarMarks.Visible = False
        lblCompleted.Visible = False
    End Sub

    ''' <summary>
    ''' Clearing all tables first keeps Tables(0) pointing at the fresh table when this runs again.
    ''' </summary>
    Private Sub dsColAdd()
        ds.Tables.Clear()
        ds.Tables.Add()
        ds.Tables(0).Columns.Add("Code")
        ds.Tables(0).Columns.Add("Code1")
        content()
    End Sub

    Private Sub initCombo()
        fillUser()
        fillCourse()
    End Sub

    ''' <summary>
    ''' Three rows are added, but only rows 0 and 1 get a Code placeholder; row 2 keeps no Code
    ''' value, while all three rows get an empty Code1.
    ''' </summary>
    Private Sub content()
        For i = 0 To 2
            ds.Tables(0).Rows.Add()
        Next
        ds.Tables(0).Rows(0).Item("Code") = "{Staff}"
        ds.Tables(0).Rows(1).Item("Code") = "{Course}"
        For i = 0 To 2
            ds.Tables(0).Rows(i).Item("Code1") = ""
        Next
    End Sub

    ''' <summary>
    ''' Lists only users tied to staff that have IsInsertedTELVILIOOnline set and have mark entries in
    ''' USAUploadMarkEntryeSSOnline. This covers users reached through USAUserPower or through
    ''' USAUserPowerSubSubject.
    ''' </summary>
    Private Sub fillUser()
        gDataPath = getPath()
        Dim strRegPath As String
        ' Refers to the StaffRegister table inside Register.mdb in the data folder as an external
        ' source, so the query on conSchool can join it with the school tables; the password comes
        ' from Decrypt at run time.
        strRegPath = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].StaffRegister"

        cboUser.DataSource = Nothing
        ' UNION matches columns by position, so the second SELECT's Id, DDD and SortOrder columns
        ' must stay in the same order as the columns built for the first half; "reg.StaffID" is
        ' passed as the sort field.
        ucboFillBySort("DISTINCT reg.UserID", "reg.Name", _
               "((USAUserPower INNER JOIN (SELECT *  FROM " & strRegPath & ")  AS reg ON USAUserPower.UserId = reg.UserId) INNER JOIN Staffs ON reg.StaffID = Staffs.StaffID) INNER JOIN USAUploadMarkEntryeSSOnline ON Staffs.StaffID = USAUploadMarkEntryeSSOnline.StaffId
                WHERE (((Staffs.IsInsertedTELVILIOOnline) Is Not Null))" & _
                "UNION
                SELECT DISTINCT reg1.UserID AS Id, reg1.Name AS DDD, reg1.StaffID AS SortOrder
                FROM ((USAUserPowerSubSubject INNER JOIN (SELECT *  FROM " & strRegPath & ")  AS reg1 ON USAUserPowerSubSubject.UserId = reg1.UserId) INNER JOIN Staffs ON reg1.StaffID = Staffs.StaffID) INNER JOIN USAUploadMarkEntryeSSOnline ON Staffs.StaffID = USAUploadMarkEntryeSSOnline.StaffId
                WHERE (((Staffs.IsInsertedTELVILIOOnline) Is Not Null))", cboUser, conSchool, True, True, False, False, False, "2", "Asc", "reg.StaffID", Nothing)
    End Sub

    Private Sub fillCourse()
        cboCourse.DataSource = Nothing
        cboCourse.Items.Clear()
        ' Each branch differs only in how the user filter is written: an IN list from cboUser.Tag
        ' for the all and custom choices, or a plain equality on the selected UserID; when Tag
        ' holds 3,7, the filter reads UserId IN (3,7) on either power table.
        If cboUser.SelectedValue = gCnstAll Then
            ' getStaffId is only called when the list has more than two entries. Otherwise every
            ' course with IsInsertedTELVILIOOnline set is listed, with no user filter.
            If cboUser.Items.Count > 2 Then
                getStaffId()
                ' getStaffId runs just before this query, which reads cboUser.Tag; the custom
                ' branch below reads Tag as it already stands, with no refresh here.
                ucboFillBySort("DISTINCT Courses.CourseID", "Description", "(((Courses INNER JOIN USACoursePart ON Courses.CourseId = USACoursePart.CourseId) INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) LEFT JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) LEFT JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId
                                WHERE (((Courses.IsInsertedTELVILIOOnline) Is Not Null) AND (((USAUserPower.UserId) IN (" & cboUser.Tag & ")) OR ((USAUserPowerSubSubject.UserId) IN (" & cboUser.Tag & "))))", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
            Else
                ucboFillBySort("CourseID", "Description", "Courses WHERE IsInsertedTELVILIOOnline Is Not Null", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
            End If
        ElseIf cboUser.SelectedValue = gCnstCustom Then
            ucboFillBySort("DISTINCT Courses.CourseID", "Description", "(((Courses INNER JOIN USACoursePart ON Courses.CourseId = USACoursePart.CourseId) INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) LEFT JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) LEFT JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId
                                WHERE (((Courses.IsInsertedTELVILIOOnline) Is Not Null) AND (((USAUserPower.UserId) IN (" & cboUser.Tag & ")) OR ((USAUserPowerSubSubject.UserId) IN (" & cboUser.Tag & "))))", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
        Else
            ucboFillBySort("DISTINCT Courses.CourseID", "Description", " (((Courses INNER JOIN USACoursePart ON Courses.CourseId = USACoursePart.CourseId) INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) LEFT JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) LEFT JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId
                            WHERE (((Courses.IsInsertedTELVILIOOnline) Is Not Null) AND (((USAUserPower.UserId)=" & cboUser.SelectedValue & ") OR ((USAUserPowerSubSubject.UserId)=" & cboUser.SelectedValue & ")))", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
        End If
        ' Refilling the parts here keeps the part list in step whenever the course list changes.
        fillPart()
    End Sub

    ''' <summary>
    ''' strPartName holds the joins and the user filter, and the course filter is added after it
    ''' with AND, so each of the three user cases combines with each of the three course cases.
    ''' </summary>
    Private Sub fillPart()
        cboPart.DataSource = Nothing
        cboPart.Items.Clear()
        Dim strPartName As String = ""

        If cboUser.SelectedValue = gCnstAll Then
            getStaffId()
            ' Because the WHERE clause tests the user columns of both LEFT JOINed power tables, a
            ' course subject with no match in either table is still dropped, which makes the joins
            ' act like inner joins for this filter.
            strPartName = "(USAPartMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) LEFT JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) ON USAPartMaster.PartId = USACoursePart.PartId) LEFT JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId " & _
                            " WHERE USAPartMaster.IsInsertedeSSOnline Is Not Null AND (((USAUserPower.UserId) IN (" & cboUser.Tag & ")) OR ((USAUserPowerSubSubject.UserId) IN (" & cboUser.Tag & ")))"
        ElseIf cboUser.SelectedValue = gCnstCustom Then
            strPartName = "(USAPartMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) LEFT JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) ON USAPartMaster.PartId = USACoursePart.PartId) LEFT JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId " & _
                            " WHERE USAPartMaster.IsInsertedeSSOnline Is Not Null AND (((USAUserPower.UserId) IN (" & cboUser.Tag & ")) OR ((USAUserPowerSubSubject.UserId) IN (" & cboUser.Tag & ")))"
        Else
            strPartName = "(USAPartMaster INNER JOIN ((USACoursePart INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) LEFT JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) ON USAPartMaster.PartId = USACoursePart.PartId) LEFT JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId " & _
                            " WHERE USAPartMaster.IsInsertedeSSOnline Is Not Null AND (((USAUserPower.UserId) =" & cboUser.SelectedValue & ") OR ((USAUserPowerSubSubject.UserId) =" & cboUser.SelectedValue & "))"
        End If

        ' With more than two course entries, getCourseId runs first and its Tag list limits the
        ' parts.
        If cboCourse.SelectedValue = gCnstAll Then
            If cboCourse.Items.Count > 2 Then
                getCourseId()
                ucboFillBySort("DISTINCT USAPartMaster.PartId", "USAPartMaster.PartName", strPartName & " AND USACoursePart.CourseId IN (" & cboCourse.Tag & ")", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "PartOrder", Nothing)
            Else
                ' Otherwise no user or course filter applies, and only the three fixed part ids
                ' gcnstPart1Id, gcnstPart2Id and gcnstPart3Id are listed if they are marked
                ' online.
                ucboFillBySort("DISTINCT USAPartMaster.PartId", "USAPartMaster.PartName", "USAPartMaster INNER JOIN USACoursePart ON USAPartMaster.PartId = USACoursePart.PartId WHERE USAPartMaster.PartId In (" & gcnstPart1Id & "," & gcnstPart2Id & "," & gcnstPart3Id & ") AND USAPartMaster.IsInsertedeSSOnline Is Not Null", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "PartOrder", Nothing)
            End If
        ElseIf cboCourse.SelectedValue = gCnstCustom Then
            ucboFillBySort("DISTINCT USAPartMaster.PartId", "USAPartMaster.PartName", strPartName & " AND USACoursePart.CourseId IN (" & cboCourse.Tag & ")", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "PartOrder", Nothing)
        Else
            ucboFillBySort("DISTINCT USAPartMaster.PartId", "USAPartMaster.PartName", strPartName & " AND USACoursePart.CourseId=" & cboCourse.SelectedValue & "", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "PartOrder", Nothing)
        End If
        ' Keeps the cascade going so the assessment list always follows the part list just filled.
        fillAssessment()
    End Sub

End Class
