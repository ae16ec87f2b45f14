' Prepares the exam-upload form when it opens. The load handler calls init, which builds the
' checkbox ListView, resets form state and controls through refreshForm, and then rebuilds the
' small code table held in ds. refreshForm fills the user combo before the course combo, and the
' course combo then fills the part list through fillPart. Form-level fields such as strMasterKey,
' strBaseAddress, strBucketName and ds are shared with the rest of the form, and cboUser.Tag
' serves as the id list for user-filtered course queries.
Imports Newtonsoft.Json
Imports System.Data.SqlClient

Partial Public Class frmUASUploadExams
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Restores the cursor on both the success and error paths, and passes only the exception
    ''' message to errorTrap.
    ''' </summary>
    Private Sub frmUASUploadExams_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Cursor = Cursors.WaitCursor
            init()
            cboUser.Select()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' listLoad runs before refreshForm, and dsColAdd runs last, after the combos and state are
    ''' reset.
    ''' </summary>
    Private Sub init()
        ' Initialize custom label and buttonS
        initForm()
        clscustomarray.customok()

        ' Setup ListView
        listLoad()

        ' Initialize variable & UI
        refreshForm()

        dsColAdd()

    End Sub

    Private Sub initForm()
        showTitleIcon(Me)
    End Sub

    ''' <summary>
    ''' Clearing all tables and adding one new table makes Tables(0) the only table in ds, so later
    ''' index-based access always hits this Code/Code1 table.
    ''' </summary>
    Private Sub dsColAdd()
        ds.Tables.Clear()
        ds.Tables.Add()
        ds.Tables(0).Columns.Add("Code")
        ds.Tables(0).Columns.Add("Code1")
        content()
    End Sub

    ''' <summary>
    ''' Adds three rows but sets Code on only the first two ("{Staff}" and "{Course}"). The third
    ''' row's Code keeps its default value, while Code1 is set to an empty string on all three rows.
    ''' </summary>
    Private Sub content()
        For i As Integer = 0 To 2

            ds.Tables(0).Rows.Add()
        Next

        ds.Tables(0).Rows(0).Item("Code") = "{Staff}"
        ds.Tables(0).Rows(1).Item("Code") = "{Course}"
        For i As Integer = 0 To 2
            ds.Tables(0).Rows(i).Item("Code1") = ""
        Next

    End Sub

    ' ---------------------------------------------------
    ' RefreshForm
    ' Set Initial Value to UI and Variable
    ' ---------------------------------------------------
    Private Sub refreshForm()

        ' Installation id, base address and S3 path all come from the register connection conReg
        ' through getParams.
        txtInstllationId.Text = getParams("INSTALLATION-ID", conReg, Nothing)
        txteSSSchoolId.Text = geSSSchoolId

        ' Set location value from equivalent register parameter
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg, Nothing)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg, Nothing)

        ' Fill in combo needed only
        ' ie: marking not yet completed
        initCombo()


        ' Disable custom-panel
        pnlCustom.Visible = False

        ' Reset select all button
        chkCustomSelectAll.Checked = False

        ' Delete array content
        clscustomarray.contentDelete(clscustomarray.Staff)
        ' Emptying both custom arrays keeps staff or course picks from an earlier session out of
        ' the next custom selection.
        clscustomarray.contentDelete(clscustomarray.Course)

        ' Init Master State
        strMasterKey = ""
        ' Resets the master key, division, upload id list and JSON counter so a refresh starts
        ' from a blank upload state.
        strDivisionID = ""
        strUploadIds = ""
        jsonCreated = 0
        isKeyAll = False

        ' Disable control - using grouping
        chkUploadMark.Enabled = False

        ' Enable control - using individual controls
        chkUploadMark.Checked = False

        ' After isEnableRemove, the result of isEnableUpload picks one of two mutually exclusive
        ' states. When it is true, only Confirm is enabled and the top group is locked. Otherwise,
        ' Upload and Refresh are enabled and Confirm is not.
        isEnableRemove()
        ' Disable/Enable control
        If isEnableUpload() Then
            uEnableControls(True, btnConfirm)
            uEnableControls(False, btnUpload)
            uEnableControls(False, btnRefresh)
            gbTop.Enabled = False
        Else
            uEnableControls(False, btnConfirm)
            uEnableControls(True, btnUpload)
            uEnableControls(True, btnRefresh)
            gbTop.Enabled = True
        End If


    End Sub

    Private Sub listLoad()
        ' Remove columns
        lstCustom.Columns.Clear()

        ' Set Property
        lstCustom.CheckBoxes = True

        ' Add columns
        lstCustom.Columns.Add("Select", 18)
        ' A width of 0 hides the Id column while keeping the id in each item's subitems, so
        ' checked rows can be mapped back to records.
        lstCustom.Columns.Add("Id", 0)
        lstCustom.Columns.Add("Name", 180)

        lstCustom.GridLines = False
        lstCustom.MultiSelect = False
        lstCustom.FullRowSelect = True
        ' With headers hidden, the 18-pixel Select column holds just the checkbox, next to a
        ' visible Name column.
        lstCustom.HeaderStyle = ColumnHeaderStyle.None

    End Sub

    ''' <summary>
    ''' Order matters: fillCourse reads cboUser.SelectedValue and cboUser.Tag, so the user combo
    ''' must be filled first.
    ''' </summary>
    Private Sub initCombo()
        fillUser()
        fillCourse()
    End Sub

    Private Sub fillUser()

        ' Fetch initial sessionId
        gDataPath = getPath()
        ' Staff List
        Dim regStaffLoc = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].StaffRegister"

        ' Detaching the DataSource before refilling lets ucboFillBySort bind fresh results instead
        ' of stacking them on the old binding.
        cboUser.DataSource = Nothing

        ' Unions users who hold USAUserPower rights with those who hold USAUserPowerSubSubject
        ' rights, joining the staff register in Register.mdb under gDataPath. It keeps only staff
        ' whose IsInsertedTELVILIOOnline is set and sorts by reg.StaffID ascending.
        ucboFillBySort("DISTINCT reg.UserID", "reg.Name", "(USAUserPower INNER Join(SELECT *  FROM " & regStaffLoc & ") AS reg ON USAUserPower.UserId=reg.UserId) INNER JOIN Staffs ON Staffs.StaffID=reg.StaffID
                    WHERE Staffs.IsInsertedTELVILIOOnline Is Not Null UNION 
                    SELECT  reg1.UserID as Id,reg1.Name as DDD ,reg1.StaffID FROM (USAUserPowerSubSubject  INNER Join(SELECT *  FROM " & regStaffLoc & ") AS reg1 
                    ON USAUserPowerSubSubject.UserId=reg1.UserId) INNER JOIN Staffs ON Staffs.StaffID=reg1.StaffID
                    WHERE Staffs.IsInsertedTELVILIOOnline Is Not Null", cboUser, conSchool, True, True, False, False, False, "2", "Asc", "reg.StaffID", Nothing)

    End Sub


    ''' <summary>
    ''' Picks one of three course queries by the selected user: the "all" constant, the "custom"
    ''' constant, or a single user id. Each query keeps only courses with IsInsertedTELVILIOOnline
    ''' set.
    ''' </summary>
    Private Sub fillCourse()
        ' -----------------------------------------------
        ' fetch course in course register
        ' -----------------------------------------------
        cboCourse.DataSource = Nothing
        ' The course combo is emptied both ways, through the binding and the item list, before it
        ' is refilled.
        cboCourse.Items.Clear()
        If cboUser.SelectedValue = gCnstAll Then
            ' With two or fewer user entries, the course list is not filtered by user. Every
            ' course with IsInsertedTELVILIOOnline set is listed.
            If cboUser.Items.Count > 2 Then

                ' getStaffId runs just before the query, which then uses cboUser.Tag as the IN
                ' list of user ids.
                getStaffId()

                ' fetch course in course register
                ' fetch course in student marks
                ucboFillBySort("DISTINCT Courses.CourseID", "Description", "(((Courses INNER JOIN USACoursePart ON Courses.CourseId = USACoursePart.CourseId) INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) LEFT JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) LEFT JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId
                                WHERE (((Courses.IsInsertedTELVILIOOnline) Is Not Null) AND (((USAUserPower.UserId) IN (" & cboUser.Tag & ")) OR ((USAUserPowerSubSubject.UserId) IN (" & cboUser.Tag & "))))", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)

            Else

                ' Applies only when the user combo holds two or fewer entries.
                ucboFillBySort("CourseID", "Description", "Courses WHERE IsInsertedTELVILIOOnline Is Not Null", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)

            End If
        ElseIf cboUser.SelectedValue = gCnstCustom Then

            ' fetch course in course register
            ' fetch course in student marks
            ucboFillBySort("DISTINCT Courses.CourseID", "Description", "(((Courses INNER JOIN USACoursePart ON Courses.CourseId = USACoursePart.CourseId) INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) LEFT JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) LEFT JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId
                                WHERE (((Courses.IsInsertedTELVILIOOnline) Is Not Null) AND (((USAUserPower.UserId) IN (" & cboUser.Tag & ")) OR ((USAUserPowerSubSubject.UserId) IN (" & cboUser.Tag & "))))", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)


        Else

            ' The IsInsertedTELVILIOOnline test applies to both the USAUserPower and the
            ' USAUserPowerSubSubject match, as in the other two user-filtered queries.
            ucboFillBySort("DISTINCT Courses.CourseID", "Description", " (((Courses INNER JOIN USACoursePart ON Courses.CourseId = USACoursePart.CourseId) INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) LEFT JOIN USAUserPower ON USACourseSubject.CourseSubjectId = USAUserPower.CourseSubjectId) LEFT JOIN USAUserPowerSubSubject ON USACourseSubject.CourseSubjectId = USAUserPowerSubSubject.CourseSubjectId
                            WHERE (((Courses.IsInsertedTELVILIOOnline) Is Not Null) AND (((USAUserPower.UserId)=" & cboUser.SelectedValue & ") OR ((USAUserPowerSubSubject.UserId)=" & cboUser.SelectedValue & ")))",
           cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)

        End If
        ' Refreshes the part list after the course combo changes, so the parts follow the current
        ' course selection.
        fillPart()


    End Sub

End Class
