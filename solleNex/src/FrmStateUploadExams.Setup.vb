' Prepares a form that uploads exam mark entries to an online service and decides which of its
' upload steps are offered. On load it sets the form icon, calls customok on the custom array,
' builds the checkbox list, refreshes the form and builds a small placeholder table. A refresh
' reads installation and service settings from parameters, refills the user, course and part
' combos, clears the Staff and Course custom entries and resets the shared upload globals. It then
' looks for queued rows whose JSON is already generated. If such rows exist and a batch id is
' found, the top group is locked and only confirmation is offered; otherwise upload and refresh
' are offered.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports telviLioOnline.Classes
Imports telviLioOnline.Controls
Imports telviLioOnline.Forms

Partial Public Class FrmStateUploadExams
    Inherits System.Windows.Forms.Form

    Private cnstFormCaption As String = "Mark Entry Upload To telviLioOnline"
    Private clscustomarray As New clsCustomArray
    Private ds As New DataSet
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds 51 slots, indices 0 to 50.
    ''' </summary>
    Private checkedIds(50) As Integer
    ''' <summary>
    ''' Read by isEnableRemove: when the confirm button is disabled, this flag alone decides whether
    ''' Cancel is enabled.
    ''' </summary>
    Private isKeyAll As Boolean = False
    Private dtStudent As New DataTable
    Private dtMaxMark As New DataTable
    Private dtTabMaster As New DataTable
    Private blnNewUpload As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The cursor is restored on both paths, and any exception is passed to errorTrap instead of
    ''' escaping the Load event.
    ''' </summary>
    Private Sub FrmStateUploadExams_Load(sender As Object, e As EventArgs) Handles Me.Load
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

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            refreshForm()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' refreshForm calls contentDelete on the custom array, so customok is called first. dsColAdd
    ''' runs after the refresh and is not repeated by later refreshes.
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

    Private Sub dsColAdd()
        ' Clearing first means a repeated call still leaves exactly one table at index 0, which
        ' content writes into.
        ds.Tables.Clear()
        ds.Tables.Add()
        ds.Tables(0).Columns.Add("Code")
        ds.Tables(0).Columns.Add("Code1")
        content()
    End Sub

    ''' <summary>
    ''' Three rows are added, but only rows 0 and 1 get a Code placeholder. Row 2 keeps a null Code,
    ''' while all three get an empty Code1.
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


    Private Sub listLoad()
        lstCustom.Columns.Clear()
        lstCustom.CheckBoxes = True
        lstCustom.Columns.Add("Select", 18)
        ' A zero width hides the Id column while each item still carries its id as a subitem.
        lstCustom.Columns.Add("Id", 0)
        lstCustom.Columns.Add("Name", 180)
        lstCustom.GridLines = False
        lstCustom.MultiSelect = False
        lstCustom.FullRowSelect = True
        lstCustom.HeaderStyle = ColumnHeaderStyle.None
    End Sub


    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The focus and cursor lines still run after Close returns, and an error there goes to
            ' errorTrap.
            Close()
            cboUser.Focus()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try

    End Sub

    Private Sub refreshForm()
        txtInstllationId.Text = getParams("INSTALLATION-ID", conReg, Nothing)
        txteSSSchoolId.Text = geSSSchoolId
        ' These values are stored in shared globals for later upload calls, not in this form's
        ' fields.
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg, Nothing)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg, Nothing)

        initCombo()

        pnlCustom.Visible = False
        chkCustomSelectAll.Checked = False
        clscustomarray.contentDelete(clscustomarray.Staff)
        clscustomarray.contentDelete(clscustomarray.Course)

        ' Clearing the master key, division, upload ids and JSON counter makes each refresh start
        ' a new upload pass without earlier values.
        strMasterKey = ""
        strDivisionID = ""
        strUploadIds = ""
        jsonCreated = 0
        chkUploadMark.Enabled = False
        chkUploadMark.Checked = False
        ' This runs before isEnableUpload changes the buttons, so it sees btnConfirm.Enabled as it
        ' stood before this refresh.
        isEnableRemove()
        ' Queued work that is ready blocks starting a new upload. Only Confirm stays usable until
        ' that work is settled.
        If isEnableUpload() Then
            uEnableControls(False, btnUpload)
            gbTop.Enabled = False
            uEnableControls(True, btnConfirm)
            uEnableControls(False, btnRefresh)

        Else
            uEnableControls(False, btnConfirm)
            uEnableControls(True, btnUpload)
            uEnableControls(True, btnRefresh)
            gbTop.Enabled = True
        End If
    End Sub
    Private Sub isEnableRemove()
        If btnConfirm.Enabled Then
            btnCancel.Enabled = False
        Else
            If isKeyAll = False Then
                btnCancel.Enabled = False
            Else
                btnCancel.Enabled = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns True when at least one upload row has ended, either FAILED or COMPLETED.
    ''' </summary>
    Private Function isEnableNewUpload() As Boolean
        Dim dt As New DataTable
        Dim strQuery As String
        strQuery = "Select UploadId FROM TabUploadMarkEntryeSSOnline WHERE (UploadStatus='FAILED' OR UploadStatus='COMPLETED') "

        dt = getDataTable(strQuery, Nothing, Nothing)
        If dt.Rows.Count > 0 Then
            isEnableNewUpload = True
        Else
            isEnableNewUpload = False
        End If
    End Function
    ''' <summary>
    ''' Builds two comma lists from the ready, queued rows. The installation id is prefixed to each
    ''' id in one list, and the plain ids go in the other. For example, installation "AB" with
    ''' UploadIds 5 and 7 gives strUploadIds "AB5,AB7" and strIdToUpdate "5,7".
    ''' </summary>
    Private Function isEnableUpload() As Boolean
        Dim dt As New DataTable
        Dim strQuery As String
        strUploadIds = ""
        strQuery = "Select UploadId FROM TabUploadMarkEntryeSSOnline WHERE IsJsonGenerated='Y' AND UploadStatus='QUEUED'"
        dt = getDataTable(strQuery, Nothing, Nothing)
        For i As Integer = 0 To dt.Rows.Count - 1
            If strUploadIds = "" Then
                strUploadIds = txtInstllationId.Text & dt.Rows(i).Item("UploadId").ToString
                strIdToUpdate = dt.Rows(i).Item("UploadId").ToString
            Else
                strUploadIds = strUploadIds & "," & txtInstllationId.Text & dt.Rows(i).Item("UploadId").ToString
                strIdToUpdate = strIdToUpdate & "," & dt.Rows(i).Item("UploadId").ToString
            End If
        Next
        ' getBatchId is only called when there is at least one id, and the next test reads
        ' strBatchId after that call.
        If strUploadIds <> "" Then
            getBatchId()
        End If
        ' Both tests must pass, so queued rows with an empty batch id still disable uploading.
        If dt.Rows.Count > 0 And strBatchId <> "" Then
            isEnableUpload = True
        Else
            isEnableUpload = False
        End If
    End Function
    Private Sub initCombo()
        fillUser()
        fillCourse()
        fillPart()
    End Sub

    Private Sub fillUser()
        gDataPath = getPath()
        ' The bracketed path lets the school connection join a table from Register.mdb in the data
        ' folder.
        Dim strRegisterPath As String = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].StaffRegister"
        cboUser.DataSource = Nothing
        ' Only staff already marked IsInsertedTELVILIOOnline are listed, joined through the
        ' StaffRegister table in Register.mdb under the data path and sorted by StaffID.
        ucboFillBySort("DISTINCT reg.UserID", "reg.Name", "(TabUserPowerSettings INNER Join(SELECT *  FROM " & strRegisterPath & ") AS reg ON TabUserPowerSettings.UserId=reg.UserId) INNER JOIN Staffs ON Staffs.StaffID=reg.StaffID
                    WHERE Staffs.IsInsertedTELVILIOOnline Is Not Null", cboUser, conSchool, True, True, False, False, False, "2", "Asc", "reg.StaffID", Nothing)

    End Sub

    Private Sub fillCourse()
        Dim strQuery As String
        cboCourse.DataSource = Nothing
        cboCourse.Items.Clear()

        ' Each branch filters courses the same way for the combo and for strQuery. "All" applies
        ' no user filter, "Custom" puts cboUser.Tag inside an IN list, and any other value is
        ' compared as a single UserId.
        If cboUser.SelectedValue = gCnstAll Then
            ucboFillBySort("DISTINCT Courses.CourseID", "Description", "TabUserPowerSettings INNER JOIN (Courses INNER JOIN TabCourseSubject ON Courses.CourseID = TabCourseSubject.CourseID) ON TabUserPowerSettings.TabCourseSubjectId = TabCourseSubject.TabcourseSubjectId
                        WHERE  Courses.IsInsertedTELVILIOOnline Is Not Null", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
            strQuery = " SELECT  DISTINCT Courses.CourseID as Id,Description   FROM TabUserPowerSettings INNER JOIN (Courses INNER JOIN TabCourseSubject ON Courses.CourseID = TabCourseSubject.CourseID) ON TabUserPowerSettings.TabCourseSubjectId = TabCourseSubject.TabcourseSubjectId  WHERE  Courses.IsInsertedTELVILIOOnline Is Not Null"
        ElseIf cboUser.SelectedValue = gCnstCustom Then
            ucboFillBySort("DISTINCT Courses.CourseID", "Description", "TabUserPowerSettings INNER JOIN (Courses INNER JOIN TabCourseSubject ON Courses.CourseID = TabCourseSubject.CourseID) ON TabUserPowerSettings.TabCourseSubjectId = TabCourseSubject.TabcourseSubjectId
                        WHERE  Courses.IsInsertedTELVILIOOnline Is Not Null AND TabUserPowerSettings.UserId IN (" & cboUser.Tag & ")", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
            strQuery = "SELECT  DISTINCT Courses.CourseID as Id,Description  FROM TabUserPowerSettings INNER JOIN (Courses INNER JOIN TabCourseSubject ON Courses.CourseID = TabCourseSubject.CourseID) ON TabUserPowerSettings.TabCourseSubjectId = TabCourseSubject.TabcourseSubjectId  WHERE  Courses.IsInsertedTELVILIOOnline Is Not Null AND TabUserPowerSettings.UserId IN (" & cboUser.Tag & ")"
        Else
            ucboFillBySort("DISTINCT Courses.CourseID", "Description", "TabUserPowerSettings INNER JOIN (Courses INNER JOIN TabCourseSubject ON Courses.CourseID = TabCourseSubject.CourseID) ON TabUserPowerSettings.TabCourseSubjectId = TabCourseSubject.TabcourseSubjectId
             WHERE  Courses.IsInsertedTELVILIOOnline Is Not Null AND TabUserPowerSettings.UserId=" & cboUser.SelectedValue & "", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
            strQuery = " SELECT DISTINCT Courses.CourseID as Id,Description  FROM TabUserPowerSettings INNER JOIN (Courses INNER JOIN TabCourseSubject ON Courses.CourseID = TabCourseSubject.CourseID) ON TabUserPowerSettings.TabCourseSubjectId = TabCourseSubject.TabcourseSubjectId  WHERE  Courses.IsInsertedTELVILIOOnline Is Not Null AND TabUserPowerSettings.UserId=" & cboUser.SelectedValue
        End If
        ' dtCourse gets the same filtered courses as plain Id and Description rows, separate from
        ' the combo's data source.
        dtCourse = New DataTable
        dtCourse = getDataTable(strQuery, conSchool, Nothing)

        ' Refilling parts here keeps the part list in step with the course list that was just
        ' rebuilt.
        fillPart()
    End Sub

End Class
