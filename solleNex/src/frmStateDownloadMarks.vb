' Fetches mark entries that were uploaded to an online service for a chosen set of staff, course,
' part and term, and writes them into the local school database as score-entry masters with
' per-student detail rows. Four cascading combo boxes narrow the selection: each change refills
' the combos below it, and each combo's Tag holds the comma-separated id list that later queries
' splice into their SQL. A pop-up panel with a checked list lets the user pick a custom subset of
' staff or courses, which clscustomarray keeps and which is re-ticked when the panel reopens. A
' download asks the service for the pending uploads and parses the returned JSON file inside one
' OleDb transaction. It then confirms with the service and commits only when the reply reports
' synchronisation, flagging the local upload rows as downloaded in the same transaction.
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Drawing 'for scale
Imports solleNex.mdlCombo
Imports telviLioOnline
Imports Newtonsoft
Imports Newtonsoft.Json

Public Class frmStateDownloadMarks
    ''' <summary>
    ''' Holds the saved custom selections in dsCustom, one row per kind with Name, Condition and
    ''' comma-separated Id columns; listCheck reads it to re-tick the pick list and customAdd
    ''' appends to it.
    ''' </summary>
    Dim clscustomarray As New clsCustomArray
    Dim ds As New DataSet
    ''' <summary>
    ''' The combo whose Custom entry opened the pick panel; the OK and Cancel handlers focus it,
    ''' reset its value and re-enable the controls around it.
    ''' </summary>
    Dim ctrl As ComboBox
    ''' <summary>
    ''' Ids split from the saved custom row for the combo being edited; listCheck uses them to tick
    ''' matching list items and clears them before each reuse.
    ''' </summary>
    Dim arrayId As Array
    ''' <summary>
    ''' Which saved-selection kind the open panel is editing, equal to clscustomarray.Staff or
    ''' clscustomarray.Course; every panel handler branches on it.
    ''' </summary>
    Dim cmbString As String

    'Variables for getting IDS for WHERE CONDITIONS					
    Dim customUserId As String
    ''' <summary>
    ''' customUserId and customCourseId hold the comma-separated ids last built by customAdd;
    ''' getStaffId and getCourseId copy them into the combo Tag whenever Custom is the selected
    ''' value.
    ''' </summary>
    Dim customCourseId As String


    'Variables for check box
    Dim chkLod As Integer

    'VARIABLES FOR CUSTOM
    Dim Index As Integer
    ''' <summary>
    ''' There are 51 slots (0 to 50) at first. collectCheckedIds enlarges the array when the list holds more
    ''' items.
    ''' </summary>
    Dim checkedIds(50) As Integer
    Dim chkCustomSelectAllStatus As Integer

    'Variables for OnlineUpload
    Dim strBaseAddress As String
    ''' <summary>
    ''' strBaseAddress and strBucketName are read from the parameter store in refreshForm;
    ''' isValidDownload refuses to run while either is empty, and both are passed to every
    ''' UploadData call.
    ''' </summary>
    Dim strBucketName As String
    Dim strMasterKey As String
    ''' <summary>
    ''' Folder where the service's reply file is saved; downLoad sets and creates it, and readMarks
    ''' opens the reply file from it.
    ''' </summary>
    Dim downloadFolder As String
    Dim strFileName As String
    ''' <summary>
    ''' Last reply text from UploadData. After downloadMarks it names the downloaded JSON file;
    ''' after confirmDownload it is searched for Synchronized and shown in failure messages.
    ''' </summary>
    Dim strOnlineResponse As String
    ''' <summary>
    ''' Comma-separated upload ids in the form the service uses, each being the installation id text
    ''' followed by the local UploadId. getUploadedIds builds it for the request and readMarks
    ''' rebuilds it from the reply for the confirmation.
    ''' </summary>
    Dim strUploadedIds As String
    ''' <summary>
    ''' Comma-separated local UploadId values, the service ids with their first character removed;
    ''' readMarks fills it and updateUploadMarkEntryeSSOnline flags those rows.
    ''' </summary>
    Dim strIdtoUpload As String
    ''' <summary>
    ''' StaffID list built by getStaffIds from the chosen users; getUploadedIds splices it into its
    ''' IN clause.
    ''' </summary>
    Dim strStaffIds As String
    Dim dt As DataTable
    Dim dtUploadDetails As DataTable
    Dim dtCourse As DataTable
    Dim dtGeade As DataTable
    ''' <summary>
    ''' Part chosen in cboPart, copied by fillTerm; readMarks reads it to decide how attendance and
    ''' grades are stored for part 1 and for other parts.
    ''' </summary>
    Dim PartId As Long
    Dim cmd As OleDbCommand
    ''' <summary>
    ''' Maximum-score row read per student inside readMarks; Rows(0) supplies the CE, TE, theory and
    ''' PE maxima used to turn marks into percentages.
    ''' </summary>
    Dim dtMax As New DataTable

    ''' <summary>
    ''' Shows a wait cursor while init builds the list, reads settings and fills every combo; the
    ''' cursor is restored on both paths so a failure does not leave it busy.
    ''' </summary>
    Private Sub frmStateDownloadMarks_Load(sender As Object, e As EventArgs) Handles Me.Load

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
    ''' Sets up the pick list: a narrow checkbox column, an Id column of width 0 so it stays hidden
    ''' yet readable as SubItems(1), and a Name column. listCheck and collectCheckedIds both rely on
    ''' the Id being SubItems(1).
    ''' </summary>
    Private Sub listLoad()

        'ADD COLUMN TO LIST
        lstCustom.Columns.Clear()
        lstCustom.CheckBoxes = True
        lstCustom.Columns.Add("Select", 18)
        lstCustom.Columns.Add("Id", 0)
        lstCustom.Columns.Add("Name", 180)
        lstCustom.View = View.Details
        lstCustom.GridLines = False
        lstCustom.MultiSelect = False
        lstCustom.FullRowSelect = True
        lstCustom.HeaderStyle = ColumnHeaderStyle.None
    End Sub

    ''' <summary>
    ''' Rebuilds ds as one table with Code and Code1 columns, then content adds its rows; clearing
    ''' first keeps repeated calls from stacking tables.
    ''' </summary>
    Private Sub dsColAdd()

        ds.Tables.Clear()
        ds.Tables.Add()
        ds.Tables(0).Columns.Add("Code")
        ds.Tables(0).Columns.Add("Code1")
        content()
    End Sub

    ''' <summary>
    ''' Adds three rows: the first two get the codes {Staff} and {Course}, the third keeps a null
    ''' Code, and every Code1 is set to an empty string.
    ''' </summary>
    Private Sub content()
        For ctr = 0 To 2
            ds.Tables(0).Rows.Add()
        Next
        ds.Tables(0).Rows(0)("Code") = "{Staff}"
        ds.Tables(0).Rows(1)("Code") = "{Course}"

        For ctr = 0 To 2
            ds.Tables(0).Rows(ctr)("Code1") = ""
        Next
    End Sub

    ''' <summary>
    ''' The list columns are built before refreshForm, which fills the combos and clears the saved
    ''' Staff and Course selections; dsColAdd runs last.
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
    ''' Filling users first starts the cascade: fillCourse calls fillPart, which calls fillTerm, so
    ''' this one call refreshes all four combos.
    ''' </summary>
    Private Sub initCombo()

        fillUser()
        fillCourse()
    End Sub

    ''' <summary>
    ''' Lists users by joining TabUserPowerSettings to the StaffRegister table held in a separate
    ''' password-protected Register.mdb, reached with the bracketed external-database syntax of the
    ''' Jet/ACE SQL dialect. Because every join is inner, only users whose staff are marked inserted
    ''' online and who have at least one row in TabUploadMarkEntryeSSOnline appear.
    ''' </summary>
    Private Sub fillUser()
        Dim sectionConnection As String
        gDataPath = getPath()
        sectionConnection = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].StaffRegister"
        cboUser.DataSource = Nothing

        ucboFillBySort("DISTINCT reg.UserID", "reg.Name", "((TabUserPowerSettings INNER JOIN (SELECT *  FROM " & sectionConnection & ")  AS reg ON TabUserPowerSettings.UserId = reg.UserId) INNER JOIN Staffs ON reg.StaffID = Staffs.StaffID) INNER JOIN TabUploadMarkEntryeSSOnline ON Staffs.StaffId = TabUploadMarkEntryeSSOnline.StaffId
        WHERE(((Staffs.IsInsertedTELVILIOOnline) Is Not Null))", cboUser, conSchool, True, True, False, False, False, "2", "Asc", "reg.StaffID", Nothing)
    End Sub


    ''' <summary>
    ''' Courses are limited to those marked inserted online and linked to the chosen users through
    ''' TabUserPowerSettings. All applies no user filter, Custom splices the id list from
    ''' cboUser.Tag, and any other value is matched as one UserId, so getStaffId must have set the
    ''' Tag first. Ends by refreshing parts and, through them, terms.
    ''' </summary>
    Private Sub fillCourse()
        cboCourse.DataSource = Nothing
        cboCourse.Items.Clear()
        If cboUser.SelectedValue = gCnstAll Then
            ucboFillBySort("DISTINCT Courses.CourseID", "Description", "TabUserPowerSettings INNER JOIN (Courses INNER JOIN TabCourseSubject ON Courses.CourseID = TabCourseSubject.CourseID) ON TabUserPowerSettings.TabCourseSubjectId = TabCourseSubject.TabcourseSubjectId
                        WHERE  Courses.IsInsertedTELVILIOOnline Is Not Null", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
        ElseIf cboUser.SelectedValue = gCnstCustom Then
            ucboFillBySort("DISTINCT Courses.CourseID", "Description", "TabUserPowerSettings INNER JOIN (Courses INNER JOIN TabCourseSubject ON Courses.CourseID = TabCourseSubject.CourseID) ON TabUserPowerSettings.TabCourseSubjectId = TabCourseSubject.TabcourseSubjectId
                        WHERE  Courses.IsInsertedTELVILIOOnline Is Not Null AND TabUserPowerSettings.UserId IN (" & cboUser.Tag & ")", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)

        Else
            ucboFillBySort("DISTINCT Courses.CourseID", "Description", "TabUserPowerSettings INNER JOIN (Courses INNER JOIN TabCourseSubject ON Courses.CourseID = TabCourseSubject.CourseID) ON TabUserPowerSettings.TabCourseSubjectId = TabCourseSubject.TabcourseSubjectId
             WHERE  Courses.IsInsertedTELVILIOOnline Is Not Null AND TabUserPowerSettings.UserId=" & cboUser.SelectedValue & "", cboCourse, conSchool, True, True, False, False, False, "2", "Asc", "CourseOrder", Nothing)
        End If
        fillPart()
    End Sub
    ''' <summary>
    ''' Chooses one of nine queries from the user and course selections, each joining Part through
    ''' TabCourseSubject to TabUserPowerSettings and keeping parts with IsInsertedeSSOnline set.
    ''' Custom selections splice the comma lists from the combo Tags into IN clauses; single
    ''' selections use an equality. Ends with fillTerm so the term list is rebuilt for the new part.
    ''' </summary>
    Private Sub fillPart()

        cboPart.DataSource = Nothing
        cboPart.Items.Clear()

        If cboUser.SelectedValue = gCnstAll Then

            If cboCourse.SelectedValue = gCnstAll Then
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description", " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                             Where Part.IsInsertedeSSOnline Is Not Null", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            ElseIf cboCourse.SelectedValue = gCnstCustom Then
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description", " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                            WHERE Part.IsInsertedeSSOnline Is Not Null AND TabCourseSubject.CourseId IN (" & cboCourse.Tag & ")", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

            Else
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description", " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                            WHERE Part.IsInsertedeSSOnline Is Not Null AND TabCourseSubject.CourseId=" & cboCourse.SelectedValue & "", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

            End If
        ElseIf cboUser.SelectedValue = gCnstCustom Then

            If cboCourse.SelectedValue = gCnstAll Then
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description", " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                             Where Part.IsInsertedeSSOnline Is Not Null and TabUserPowerSettings.UserId In (" & cboUser.Tag & ")", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)


            ElseIf cboCourse.SelectedValue = gCnstCustom Then
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description", " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                            WHERE Part.IsInsertedeSSOnline Is Not Null AND TabUserPowerSettings.UserId In (" & cboUser.Tag & ") And TabCourseSubject.CourseId IN (" & cboCourse.Tag & ")", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

            Else
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description", " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                            WHERE Part.IsInsertedeSSOnline Is Not Null AND TabUserPowerSettings.UserId In (" & cboUser.Tag & ") And TabCourseSubject.CourseId=" & cboCourse.SelectedValue & "", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

            End If
        Else
            If cboCourse.SelectedValue = gCnstAll Then
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description", " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                             Where TabUserPowerSettings.UserId= " & cboUser.SelectedValue & " And Part.IsInsertedeSSOnline Is Not Null ", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)


            ElseIf cboCourse.SelectedValue = gCnstCustom Then
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description", " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                            WHERE Part.IsInsertedeSSOnline Is Not Null  AND TabUserPowerSettings.UserId= " & cboUser.SelectedValue & " And TabUserPowerSettings.UserId In (" & cboUser.Tag & ") And TabCourseSubject.CourseId IN (" & cboCourse.Tag & ")", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

            Else
                ucboFillBySort("DISTINCT Part.PartId", "Part.Description", " Part INNER JOIN (Courses INNER JOIN (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabcourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) ON Courses.CourseID = TabCourseSubject.CourseID) ON Part.PartId = TabCourseSubject.PartId
                            WHERE Part.IsInsertedeSSOnline Is Not Null AND TabUserPowerSettings.UserId= " & cboUser.SelectedValue & " And TabUserPowerSettings.UserId In (" & cboUser.Tag & ") And TabCourseSubject.CourseId=" & cboCourse.SelectedValue & "", cboPart, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            End If
        End If

        fillTerm()
    End Sub
    ''' <summary>
    ''' Rebuilds the term list from the selected part and course. With no part chosen, the WHERE 1=2
    ''' query returns no rows, leaving the list without evaluations. Part 1 reads terms through
    ''' EvalutionMehtod and TabScoreSettings, part 2 through TabScoreSettings alone, and any other
    ''' part lists every Evaluation row. Course All drops the course filter, Custom uses
    ''' cboCourse.Tag, otherwise one CourseId is matched.
    ''' </summary>
    Private Sub fillTerm()
        cboTerm.DataSource = Nothing
        cboTerm.Items.Clear()
        ' PartId is copied here and later read by readMarks, so it reflects the part in effect
        ' when the term list was last built.
        PartId = cboPart.SelectedValue
        If cboPart.SelectedValue = gCnstSelect Then

            ucboFillBySort(" EvaluationID", "Description", "Evaluation WHERE 1=2", cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

        ElseIf cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then
                If PartId = 1 Then
                    ucboFillBySort("DISTINCT Evaluation.EvaluationID", "Evaluation.Description", "TabUserPowerSettings INNER JOIN ((Evaluation INNER JOIN (TabCourseSubject INNER JOIN EvalutionMehtod ON TabCourseSubject.CourseID = EvalutionMehtod.CourseId) ON Evaluation.EvaluationID = EvalutionMehtod.EvaluationID) INNER JOIN TabScoreSettings ON (TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId) AND (Evaluation.EvaluationId = TabScoreSettings.EvaluationId)) ON TabUserPowerSettings.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId
                                    WHERE (((TabCourseSubject.CourseId)In ( " & cboCourse.Tag & ")) AND ((TabCourseSubject.PartId)=1))", cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

                ElseIf PartId = 2 Then
                    ucboFillBySort("DISTINCT Evaluation.EvaluationID", "Evaluation.Description", "TabCourseSubject INNER JOIN (Evaluation INNER JOIN TabScoreSettings ON Evaluation.EvaluationId = TabScoreSettings.EvaluationId) ON TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId Where  TabCourseSubject.CourseId IN (" & cboCourse.Tag & ") AND TabCourseSubject.PartId=" & cboPart.SelectedValue, cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
                Else
                    ucboFillBySort("EvaluationID", "Description", "Evaluation", cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
                End If
            Else
                If PartId = 1 Then

                    ucboFillBySort("DISTINCT Evaluation.EvaluationID", "Evaluation.Description", "TabUserPowerSettings INNER JOIN ((Evaluation INNER JOIN (TabCourseSubject INNER JOIN EvalutionMehtod ON TabCourseSubject.CourseID = EvalutionMehtod.CourseId) ON Evaluation.EvaluationID = EvalutionMehtod.EvaluationID) INNER JOIN TabScoreSettings ON (TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId) AND (Evaluation.EvaluationId = TabScoreSettings.EvaluationId)) ON TabUserPowerSettings.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId
                                    WHERE (((TabCourseSubject.CourseId)=" & cboCourse.SelectedValue & ") AND ((TabCourseSubject.PartId)=1))", cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

                ElseIf PartId = 2 Then
                    ucboFillBySort("DISTINCT Evaluation.EvaluationID", "Evaluation.Description", "TabCourseSubject INNER JOIN (Evaluation INNER JOIN TabScoreSettings ON Evaluation.EvaluationId = TabScoreSettings.EvaluationId) ON TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId Where  TabCourseSubject.CourseId=" & cboCourse.SelectedValue & "AND TabCourseSubject.PartId=" & cboPart.SelectedValue, cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
                Else
                    ucboFillBySort("EvaluationID", "Description", "Evaluation", cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
                End If
            End If
        Else
            If PartId = 1 Then

                ucboFillBySort("DISTINCT Evaluation.EvaluationID", "Evaluation.Description", "TabUserPowerSettings INNER JOIN ((Evaluation INNER JOIN (TabCourseSubject INNER JOIN EvalutionMehtod ON TabCourseSubject.CourseID = EvalutionMehtod.CourseId) ON Evaluation.EvaluationID = EvalutionMehtod.EvaluationID) INNER JOIN TabScoreSettings ON (TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId) AND (Evaluation.EvaluationId = TabScoreSettings.EvaluationId)) ON TabUserPowerSettings.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId
                                WHERE (((TabCourseSubject.PartId)=1)) ", cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)

            ElseIf PartId = 2 Then
                ucboFillBySort("DISTINCT Evaluation.EvaluationID", "Evaluation.Description", "TabCourseSubject INNER JOIN (Evaluation INNER JOIN TabScoreSettings ON Evaluation.EvaluationId = TabScoreSettings.EvaluationId) ON TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId Where  TabCourseSubject.PartId=" & cboPart.SelectedValue, cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            Else
                ucboFillBySort("EvaluationID", "Description", "Evaluation", cboTerm, conSchool, False, False, True, False, False, "2", "Asc", "", Nothing)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Reloads the installation id, school id, service address and bucket name, refills all combos,
    ''' hides the pick panel and discards the saved Staff and Course selections, returning the form
    ''' to its starting state.
    ''' </summary>
    Private Sub refreshForm()
        txtInstllationId.Text = getParams("INSTALLATION-ID", conReg, Nothing)
        txteSSSchoolId.Text = geSSSchoolId
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg, Nothing)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg, Nothing)
        initCombo()
        pnlCustom.Visible = False
        chkCustomSelectAll.Checked = False
        clscustomarray.contentDelete(clscustomarray.Staff)
        clscustomarray.contentDelete(clscustomarray.Course)
        strMasterKey = ""

    End Sub

    ''' <summary>
    ''' Acts only while cboUser is the active control, so value changes made by code while focus is
    ''' elsewhere do not restart the cascade. The Select placeholder and a null value are ignored.
    ''' </summary>
    Private Sub cboUser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboUser.SelectedIndexChanged

        Try
            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboUser" Then
                    If cboUser.SelectedValue <> gCnstSelect And cboUser.SelectedValue <> Nothing Then

                        ctrl = cboUser

                        ' For Custom, listCheck first ticks the previously saved staff, then the
                        ' saved Staff and Course rows are removed, so the OK handler stores a
                        ' fresh staff selection and any course subset has to be picked again.
                        If cboUser.SelectedValue = gCnstCustom Then
                            chkCustomSelectAll.Checked = False
                            listCheck(clscustomarray.Staff, cboUser)
                            showSelectCustom(cboUser)
                            cmbString = clscustomarray.Staff
                            clscustomarray.contentDelete(clscustomarray.Staff)
                            clscustomarray.contentDelete(clscustomarray.Course)
                            cboUser.Focus()


                        Else
                            ' A concrete or All choice closes any open panel, re-enables the
                            ' controls and discards saved selections. getStaffId has to set
                            ' cboUser.Tag before fillCourse reads it, and getCourseId then records
                            ' the refreshed course choice.
                            If Not IsNothing(arrayId) Then Array.Clear(arrayId, 0, arrayId.Length)
                            pnlCustom.Visible = False
                            uEnableControls(True, cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnDownload, btnClose)
                            clscustomarray.contentDelete(clscustomarray.Staff)
                            clscustomarray.contentDelete(clscustomarray.Course)
                            getStaffId()
                            fillCourse()
                            getCourseId()

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    Private Sub cboCourse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCourse.SelectedIndexChanged

        Try

            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboCourse" Then
                    If cboCourse.SelectedValue <> gCnstSelect And cboCourse.SelectedValue <> Nothing Then
                        ctrl = cboCourse

                        ' Unlike the user combo, the saved Course row stays in place while the
                        ' panel is open; btnCustomOK replaces it and btnCustomCancel looks for it.
                        If cboCourse.SelectedValue = gCnstCustom Then
                            chkCustomSelectAll.Checked = False
                            listCheck(clscustomarray.Course, cboCourse)
                            showSelectCustom(cboCourse)
                            cmbString = clscustomarray.Course
                            cboCourse.Focus()

                        Else

                            ' Both Tags are recomputed before fillPart and fillTerm, because their
                            ' queries splice the Tag lists into SQL.
                            If Not IsNothing(arrayId) Then Array.Clear(arrayId, 0, arrayId.Length)
                            pnlCustom.Visible = False
                            uEnableControls(True, cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnDownload, btnClose)
                            clscustomarray.contentDelete(clscustomarray.Course)
                            getStaffId()
                            getCourseId()
                            fillPart()
                            fillTerm()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Copies combo rows from index 2 onward into the pick list, skipping the first two entries,
    ''' with column 0 of each row as the hidden Id and column 1 as the Name. It then finds the saved
    ''' row whose Name matches, splits its Id text on commas and ticks each item with a matching Id:
    ''' saved Id 4,9 ticks the items whose Id is 4 and 9.
    ''' </summary>
    Private Sub listCheck(ByVal Name As String, ByVal cbo As ComboBox)

        Dim listItem As ListViewItem
        Dim ctr As Integer


        If Not IsNothing(arrayId) Then Array.Clear(arrayId, 0, arrayId.Length)
        lstCustom.Items.Clear()


        If cbo.Name = cboUser.Name Then
            For ctr = 2 To cbo.Items.Count - 1
                listItem = New ListViewItem
                listItem.SubItems.Add(cbo.Items(ctr)(0))
                listItem.SubItems.Add(cbo.Items(ctr)(1))
                lstCustom.Items.Add(listItem)
            Next
        ElseIf cbo.Name = cboCourse.Name Then
            For ctr = 2 To cbo.Items.Count - 1
                listItem = New ListViewItem
                listItem.SubItems.Add(cbo.Items(ctr)(0))
                listItem.SubItems.Add(cbo.Items(ctr)(1))
                lstCustom.Items.Add(listItem)
            Next
        End If
        For ctr = 0 To clscustomarray.dsCustom.Tables(0).Rows.Count - 1
            If clscustomarray.dsCustom.Tables(0).Rows(ctr)("Name") = Name Then
                arrayId = Split(clscustomarray.dsCustom.Tables(0).Rows(ctr)("Id"), ",")
            End If
        Next
        If Not IsNothing(arrayId) Then
            For ctr = 0 To arrayId.Length - 1
                For ctr1 = 0 To lstCustom.Items.Count - 1
                    If arrayId(ctr) = lstCustom.Items(ctr1).SubItems(1).Text Then
                        lstCustom.Items(ctr1).Checked = True
                    End If
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Fills cboUser.Tag with the UserId list that later queries splice into IN clauses. All joins
    ''' the Id column of every item from index 1 onward with ", ", for example 3, 5, 8; Custom
    ''' copies customUserId; otherwise the Tag is the single selected value.
    ''' </summary>
    Private Sub getStaffId()
        cboUser.Tag = ""
        Dim dr As DataRowView
        If cboUser.SelectedValue = gCnstAll Then
            For ctr = 1 To cboUser.Items.Count - 1
                If ctr = 1 Then
                    dr = cboUser.Items(ctr)
                    cboUser.Tag = dr.Item("Id").ToString
                Else
                    dr = cboUser.Items(ctr)
                    cboUser.Tag += ", " & dr.Item("Id").ToString
                End If
            Next ctr
        ElseIf cboUser.SelectedValue = gCnstCustom Then
            cboUser.Tag = customUserId
        Else
            cboUser.Tag = cboUser.SelectedValue
        End If

    End Sub
    ''' <summary>
    ''' Same rules as getStaffId, applied to cboCourse with customCourseId for the Custom case.
    ''' </summary>
    Private Sub getCourseId()
        cboCourse.Tag = ""
        Dim dr As DataRowView
        If cboCourse.SelectedValue = gCnstAll Then
            For ctr = 1 To cboCourse.Items.Count - 1
                If ctr = 1 Then
                    dr = cboCourse.Items(ctr)
                    cboCourse.Tag = dr.Item("Id").ToString
                Else
                    dr = cboCourse.Items(ctr)
                    cboCourse.Tag += ", " & dr.Item("Id").ToString
                End If
            Next ctr
        ElseIf cboCourse.SelectedValue = gCnstCustom Then
            cboCourse.Tag = customCourseId
        Else
            cboCourse.Tag = cboCourse.SelectedValue
        End If

    End Sub


    ''' <summary>
    ''' This fills checkedIds with the checked ids in list order and leaves their count in Index.
    ''' customAdd relies on both.
    ''' </summary>
    Private Sub collectCheckedIds()

        Dim ctr As Integer
        Dim boolCheck As Boolean

        ' Grows the buffer to the list size when the list is larger and never shrinks it: a
        ' 60-item list with 51 slots gets 60. ReDim without Preserve also starts the buffer
        ' zeroed.
        ReDim checkedIds(Math.Max(lstCustom.Items.Count, checkedIds.Length) - 1)
        Array.Clear(checkedIds, 0, checkedIds.Length)
        Index = 0
        For ctr = 0 To lstCustom.Items.Count - 1
            boolCheck = lstCustom.Items(ctr).Checked
            If boolCheck = True Then
                ' The hidden Id text is converted to Integer on assignment, and Index ends as the
                ' number of ticked items, for example 2 when items 1 and 4 of 5 are ticked.
                checkedIds(Index) = lstCustom.Items(ctr).SubItems(1).Text
                Index = Index + 1
            End If
        Next ctr

    End Sub
    ''' <summary>
    ''' This must run after collectCheckedIds, because it reads the module-level Index. For example, picks 4
    ''' and 9 store Id "4,9" and Condition "Name IN(4,9) ".
    ''' </summary>
    Private Sub customAdd(ByVal Name As String, ByVal value() As Integer)
        Dim id As String
        Dim ctr As Integer
        ' AcceptChanges commits any pending edits in dsCustom before the new row is appended.
        clscustomarray.dsCustom.AcceptChanges()

        If cmbString = clscustomarray.Staff Then
            ' Only the first Index slots are read; slots after them are zero because
            ' collectCheckedIds cleared the buffer.
            For ctr = 0 To Index - 1
                If ctr = 0 Then
                    customUserId = value(ctr)
                Else
                    customUserId += "," & value(ctr)
                End If
            Next
            id = Name & " IN(" & customUserId & ") "
        ElseIf cmbString = clscustomarray.Course Then
            For ctr = 0 To Index - 1
                If ctr = 0 Then
                    customCourseId = value(ctr)
                Else
                    customCourseId += "," & value(ctr)
                End If
            Next
            id = Name & " IN(" & customCourseId & ") "
        End If

        ' ctr is reused as the index of the row about to be added, so the three fields land on the
        ' new last row.
        ctr = clscustomarray.dsCustom.Tables(0).Rows.Count
        clscustomarray.dsCustom.Tables(0).Rows.Add()
        clscustomarray.dsCustom.Tables(0).Rows(ctr)("Name") = Name
        clscustomarray.dsCustom.Tables(0).Rows(ctr)("Condition") = id

        If cmbString = clscustomarray.Staff Then
            clscustomarray.dsCustom.Tables(0).Rows(ctr)("Id") = customUserId
        ElseIf cmbString = clscustomarray.Course Then
            clscustomarray.dsCustom.Tables(0).Rows(ctr)("Id") = customCourseId
        End If
    End Sub

    ''' <summary>
    ''' Opens the pick panel just below the combo, adding gbTop's offset to the combo's position,
    ''' and disables the main combos and buttons so only the panel is usable until OK or Cancel
    ''' re-enables them.
    ''' </summary>
    Private Sub showSelectCustom(ByVal cbo As ComboBox)

        pnlCustom.Visible = True
        checkCustomSelection()

        If ctrl.Name = "cboUser" Then
            uEnableControls(False, cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnDownload, btnClose)
        ElseIf ctrl.Name = "cboCourse" Then
            uEnableControls(False, cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnDownload, btnClose)
        End If
        pnlCustom.Focus()
        pnlCustom.Location = New Point(cbo.Left + gbTop.Left, cbo.Top + cbo.Height + gbTop.Top)
        pnlCustom.BringToFront()
    End Sub
    ''' <summary>
    ''' Sets the select-all box checked only when the list is non-empty and every item is ticked; an
    ''' empty list hides the box and leaves it unchecked.
    ''' </summary>
    Private Sub checkCustomSelection()
        Dim ctr As Integer
        Dim blnStatus As Boolean = True
        For ctr = 0 To lstCustom.Items.Count - 1
            If Not lstCustom.Items(ctr).Checked Then
                blnStatus = False
                Exit For
            End If
        Next ctr
        chkCustomSelectAll.Visible = True
        If lstCustom.Items.Count = 0 Then
            blnStatus = False
            chkCustomSelectAll.Visible = False
        End If
        chkCustomSelectAll.Checked = blnStatus
    End Sub

    ''' <summary>
    ''' Applies the panel's ticks. With at least one tick the saved row for the edited kind is
    ''' replaced and the dependent combos are refilled; with none the combo falls back to All and
    ''' the saved row is dropped.
    ''' </summary>
    Private Sub btnCustomOK_Click(sender As Object, e As EventArgs) Handles btnCustomOK.Click
        Try
            collectCheckedIds()


            If Index > 0 Then
                If cmbString = clscustomarray.Staff Then
                    clscustomarray.contentDelete(clscustomarray.Staff)
                    customAdd(clscustomarray.Staff, checkedIds)

                    getStaffId()
                    fillCourse()


                ElseIf cmbString = clscustomarray.Course Then
                    clscustomarray.contentDelete(clscustomarray.Course)
                    customAdd(clscustomarray.Course, checkedIds)
                    getCourseId()
                    fillPart()
                    fillTerm()


                End If
            Else
                ' Setting SelectedValue here does not run the combo handler's cascade because the
                ' OK button, not the combo, is the active control; the refresh is done explicitly
                ' below.
                ctrl.SelectedValue = gCnstAll
                If cmbString = clscustomarray.Staff Then

                    clscustomarray.contentDelete(clscustomarray.Staff)

                    getStaffId()
                    ' Count > 2 checks that the combo has entries beyond its first two before
                    ' refilling the dependants.
                    If cboUser.Items.Count > 2 Then
                        fillCourse()
                    End If

                ElseIf cmbString = clscustomarray.Course Then
                    clscustomarray.contentDelete(clscustomarray.Course)


                    getCourseId()
                    If cboCourse.Items.Count > 2 Then
                        fillPart()
                        fillTerm()
                    End If
                End If
            End If
            ' When every item is ticked the combo is set back to Custom and its Tag recomputed;
            ' customUserId or customCourseId still hold the full list built by customAdd above.
            If chkCustomSelectAll.Checked Then
                ctrl.SelectedValue = gCnstCustom

                If cmbString = clscustomarray.Staff Then

                    getStaffId()
                    If cboUser.Items.Count > 2 Then
                        fillCourse()
                    End If
                ElseIf cmbString = clscustomarray.Course Then
                    getCourseId()
                    If cboCourse.Items.Count > 2 Then
                        fillPart()
                        fillTerm()
                    End If
                End If
            End If

            ctrl.Focus()
            pnlCustom.Visible = False


            If ctrl.Name = "cboUser" Then
                uEnableControls(True, cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnDownload, btnClose)
            ElseIf ctrl.Name = "cboCourse" Then
                uEnableControls(True, cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnDownload, btnClose)
            End If

        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Closes the panel without saving. If dsCustom still has a row for the edited kind the combo
    ''' keeps its value; otherwise the combo is set back to All.
    ''' </summary>
    Private Sub btnCustomCancel_Click(sender As Object, e As EventArgs) Handles btnCustomCancel.Click
        Dim ctr As Integer
        Dim checkFlag As Integer
        pnlCustom.Visible = False

        uEnableControls(True, cboUser, cboCourse, cboPart, cboTerm, btnRefresh, btnDownload, btnClose)
        If clscustomarray.dsCustom.Tables(0).Rows.Count > 0 Then
            For ctr = 0 To clscustomarray.dsCustom.Tables(0).Rows.Count - 1
                ' Column 0 is the Name column; checkFlag stays 0 unless a matching row exists, and
                ' comparing it with Nothing tests for 0.
                If clscustomarray.dsCustom.Tables(0).Rows(ctr)(0) = cmbString Then
                    checkFlag = 1
                End If
            Next ctr
        End If
        If checkFlag = Nothing Then
            ctrl.Focus()
            If cmbString = clscustomarray.Staff Then
                If ctrl.SelectedIndex = -1 Then
                    clscustomarray.contentDelete(clscustomarray.Staff)
                End If
            ElseIf cmbString = clscustomarray.Course Then

                If ctrl.SelectedIndex = -1 Then
                    clscustomarray.contentDelete(clscustomarray.Course)
                End If
            End If

            ctrl.SelectedValue = gCnstAll
        End If


        chkCustomSelectAll.Checked = False
    End Sub

    ''' <summary>
    ''' Rebuilds terms only when the user changed the part directly; a null value is ignored.
    ''' </summary>
    Private Sub cboPart_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPart.SelectedIndexChanged
        Try

            If Not IsNothing(Me.ActiveControl) Then
                If Me.ActiveControl.Name = "cboPart" Then
                    If cboPart.SelectedValue <> Nothing Then

                        fillTerm()
                        cboPart.Focus()
                    End If
                End If
            End If


        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Checks settings before selections, stopping at the first gap with one message and moving
    ''' focus to the part or term combo when that is what is missing. User and course are not
    ''' checked here.
    ''' </summary>
    Private Function isValidDownload() As Boolean

        If txtInstllationId.Text = "" Then
            uMsgE("Set Installation Id")
            Return False
        ElseIf txteSSSchoolId.Text = "" Then
            uMsgE("Set telviLio School Id")
            Return False
        ElseIf strBaseAddress = "" Then
            uMsgE("Set telviLio Base Address ")
            Return False
        ElseIf strBucketName = "" Then
            uMsgE("Set telviLio Bucket Name ")
            Return False
        ElseIf cboPart.SelectedValue = gCnstSelect Then
            uMsgE(" Select Part")
            cboPart.Focus()
            Return False
        ElseIf cboTerm.SelectedValue = gCnstSelect Then
            uMsgE(" Select Term")
            cboTerm.Focus()
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' Finds local upload rows for the chosen staff, course, part and term and builds
    ''' strUploadedIds for the request. Each id is the installation id text joined directly to
    ''' UploadId: installation id 7 with uploads 12 and 15 gives 712,715. Returns False when no row
    ''' matches, which downLoad reports as nothing to download.
    ''' </summary>
    Private Function getUploadedIds() As Boolean

        Dim strWhere As String = ""
        Dim dtLoad As New DataTable
        Dim sectionConnection As String
        gDataPath = getPath()
        sectionConnection = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].StaffRegister"


        ' getStaffIds runs first; its StaffID list, not the user ids in cboUser.Tag, filters the
        ' upload rows.
        getStaffIds()
        strWhere = " WHERE TabUploadMarkEntryeSSOnline.StaffId IN (" & strStaffIds & ")"
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then
                strWhere += " AND TabCourseSubject.CourseID IN (" & cboCourse.Tag & ")"
            Else
                strWhere += " AND TabCourseSubject.CourseID =" & cboCourse.SelectedValue
            End If
        End If
        If cboPart.SelectedValue <> gCnstSelect Then
            strWhere += " AND ((TabCourseSubject.PartId)= " & cboPart.SelectedValue & " )"

        End If
        If cboTerm.SelectedValue <> gCnstSelect Then
            strWhere += " AND ((TabUploadMarkEntryeSSOnline.EvaluationId)= " & cboTerm.SelectedValue & " )"

        End If

        ' Only rows reported COMPLETED and still flagged N are requested, so a batch already set
        ' to Y by updateUploadMarkEntryeSSOnline is not fetched again.
        strWhere &= " AND  (TabUploadMarkEntryeSSOnline.DownloadStatus='N' AND TabUploadMarkEntryeSSOnline.UploadStatus='COMPLETED') "

        Dim strQuery As String = "SELECT TabUploadMarkEntryeSSOnline.UploadId 
                  FROM TabUploadMarkEntryeSSOnline INNER JOIN TabCourseSubject ON TabCourseSubject.TabCourseSubjectId = TabUploadMarkEntryeSSOnline.TabCourseSubjectId " & strWhere

        dtLoad = getDataTable(strQuery, Nothing, Nothing)

        strUploadedIds = ""

        If dtLoad.Rows.Count > 0 Then
            For ctr = 0 To dtLoad.Rows.Count - 1
                If strUploadedIds = "" Then

                    strUploadedIds = txtInstllationId.Text & dtLoad.Rows(ctr)("UploadId").ToString

                Else
                    strUploadedIds += "," & txtInstllationId.Text & dtLoad.Rows(ctr)("UploadId").ToString
                End If
            Next
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Asks the service, through UploadData with the DOWNLOAD_MARKS action, for the marks of every
    ''' id in strUploadedIds. A non-zero result counts as success; the reply text is kept both as
    ''' the file name readMarks opens and as the message shown on failure.
    ''' </summary>
    Private Function downloadMarks() As Boolean
        Dim udae As New UploadData
        udae.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        udae.installationId = txtInstllationId.Text
        udae.academicYear = gAcademicYearDesc
        udae.baseAddress = strBaseAddress
        udae.bucketName = strBucketName
        udae.fileActionKey = "DOWNLOAD_MARKS"
        udae.markUploadedId = strUploadedIds
        udae.tabulationTypeCode = "STATE"
        udae.password = isAuthenticatedUser
        Dim intValue = udae.DownloadMarks()
        strFileName = udae.onlineResponse
        strOnlineResponse = udae.onlineResponse
        udae = Nothing
        Return IIf(intValue = 0, False, True)

    End Function
    ''' <summary>
    ''' Tells the service which uploads were read, sending the strUploadedIds rebuilt by readMarks
    ''' and the file name kept by downloadMarks. Non-zero counts as success, but downLoad still
    ''' requires the reply to contain Synchronized before it commits.
    ''' </summary>
    Private Function confirmDownload() As Boolean

        Dim uMark As New UploadData
        uMark.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        uMark.installationId = txtInstllationId.Text
        uMark.academicYear = gAcademicYearDesc
        uMark.baseAddress = strBaseAddress
        uMark.bucketName = strBucketName
        uMark.fileActionKey = "MARK_ENTRY_DOWNLOAD"
        uMark.offlineUploadedIds = strUploadedIds
        uMark.tabulationTypeCode = "STATE"
        uMark.fileName = strFileName


        Dim intValue = uMark.ConfirmMarkEntry()
        strOnlineResponse = uMark.onlineResponse
        uMark = Nothing
        Return IIf(intValue = 0, False, True)


    End Function
    ''' <summary>
    ''' Resolves the chosen users to StaffID values through the external StaffRegister table and
    ''' joins them with commas into strStaffIds, for example 14,22. All adds no user filter and
    ''' Custom uses cboUser.Tag; with no match strStaffIds stays empty.
    ''' </summary>
    Private Sub getStaffIds()

        Dim strWhere As String = ""
        Dim dtLoad As New DataTable
        Dim sectionConnection As String
        gDataPath = getPath()
        sectionConnection = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].StaffRegister"


        If cboUser.SelectedValue <> gCnstAll Then
            If cboUser.SelectedValue = gCnstCustom Then

                strWhere += " AND reg.UserId IN (" & cboUser.Tag & ")"
            Else
                strWhere += " AND reg.UserId =" & cboUser.SelectedValue
            End If
        End If
        Dim strQuery As String = "SELECT DISTINCT reg.UserID as Id,reg.Name ,reg.StaffID  FROM (TabUserPowerSettings INNER Join (SELECT *  FROM " & sectionConnection & ") AS reg ON TabUserPowerSettings.UserId=reg.UserId) INNER JOIN Staffs ON Staffs.StaffID=reg.StaffID WHERE Staffs.IsInsertedTELVILIOOnline Is Not Null " & strWhere
        dtLoad = getDataTable(strQuery, Nothing, Nothing)
        strStaffIds = ""

        If dtLoad.Rows.Count > 0 Then
            For ctr = 0 To dtLoad.Rows.Count - 1
                If strStaffIds = "" Then
                    strStaffIds = dtLoad.Rows(ctr)("StaffId")
                Else
                    strStaffIds = strStaffIds & "," & dtLoad.Rows(ctr)("StaffId")
                End If
            Next

        End If


    End Sub
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Close()
            cboUser.Focus()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub
    ''' <summary>
    ''' Sets DownloadStatus to Y and DownloadDate to the current time, formatted yyyy-MM-dd HH:mm:ss
    ''' and quoted by strSQL, for the local ids in strIdtoUpload. It runs inside the caller's
    ''' transaction, so the flag is committed or rolled back together with the marks written by
    ''' readMarks.
    ''' </summary>
    Private Sub updateUploadMarkEntryeSSOnline(ByVal tranObj As OleDbTransaction)

        Dim strQuery As String
        Dim cmd As New OleDbCommand


        Dim dtmCurrentDate As Date = Date.Now
        Dim strCurrentDate As String
        strCurrentDate = dtmCurrentDate.ToString("yyyy-MM-dd HH:mm:ss")


        strQuery = "UPDATE TabUploadMarkEntryeSSOnline SET  DownloadStatus= 'Y', DownloadDate=" & strSQL(strCurrentDate) & "  WHERE UploadId in (" & strIdtoUpload & ")"
        cmd = New OleDbCommand(strQuery, conSchool, tranObj)
        cmd.ExecuteNonQuery()
        cmd.Dispose()

    End Sub
    ''' <summary>
    ''' Parses the downloaded JSON into StudMarkList entries and, for each one, replaces the local
    ''' score sheet it belongs to. Entries tied to a sub-subject go to TabSubSubjectScoreEntryMaster
    ''' and its details; the rest go to TabMaster and TabDetails. Every statement uses the caller's
    ''' transaction, so downLoad can roll all of them back. Returns False only when the file holds
    ''' no entries.
    ''' </summary>
    Private Function readMarks(ByVal con As OleDbConnection, ByVal tranObj As OleDbTransaction) As String


        Dim str As String
        Dim uploadId As String
        Dim UploadId1 As Long
        Dim TabCourseSubjectId As Long
        Dim EvaluationId As Long
        Dim StaffId As Long
        Dim CourseId As Long
        Dim DivisionId As Long
        Dim SubjectId As Long
        Dim SubSubjectId As String
        Dim peMark As Integer
        Dim entryMethod As String
        Dim Attendance As String

        Dim CeGradeNew As String
        Dim TeGradeNew As String
        Dim GradeNew As String
        Dim TabMasterId As Long
        Dim paramTab As Hashtable

        Dim Theory, Practical As Integer
        Dim CeMax As Integer
        Dim TeMax As Integer
        Dim TheoryMax As Integer
        Dim peMax As Integer
        Dim totalMark As Integer
        Dim tabScoreEntryID As Long
        Dim scoreTabCourseSubjectId As Long
        ' Both id lists are rebuilt from the reply, so the confirmation and the downloaded flag
        ' cover the uploads the service actually returned.
        strUploadedIds = ""
        strIdtoUpload = ""


        ' The file name is the reply text that downloadMarks kept in strOnlineResponse, resolved
        ' inside downloadFolder.
        Dim scoreEntryDetails As List(Of solleNex.StudMarkList) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of solleNex.StudMarkList))(System.IO.File.ReadAllText(downloadFolder & "\" & strOnlineResponse))

        If scoreEntryDetails.Count > 0 Then
            For i = 0 To scoreEntryDetails.Count - 1
                uploadId = scoreEntryDetails(i).OfflineUploadedId
                ' Drops the first character, the installation-id prefix added in getUploadedIds;
                ' this recovers UploadId only when that prefix is one character long. Converting
                ' the rest to Long turns 712 into 12.
                UploadId1 = uploadId.Remove(0, 1)
                If strIdtoUpload = "" Then
                    strIdtoUpload = UploadId1.ToString
                Else
                    strIdtoUpload += "," + UploadId1.ToString
                End If
                If strUploadedIds = "" Then

                    strUploadedIds = uploadId

                Else
                    strUploadedIds += "," & uploadId
                End If

                entryMethod = scoreEntryDetails(i).EntryMethod


                ' Looks up who uploaded the sheet and for which course-subject, division,
                ' sub-subject and term. An entry with no local upload row writes nothing, though
                ' its ids were already added to both lists.
                str = "SELECT TabUploadMarkEntryeSSOnline.StaffId,TabUploadMarkEntryeSSOnline.TabCourseSubjectId As TabCourseSubjectId, TabUploadMarkEntryeSSOnline.DivisionId,  TabUploadMarkEntryeSSOnline.SubSubjectId, TabUploadMarkEntryeSSOnline.EvaluationId,TabCourseSubject.SubjectId
                        FROM TabCourseSubject INNER JOIN TabUploadMarkEntryeSSOnline ON TabCourseSubject.TabCourseSubjectId = TabUploadMarkEntryeSSOnline.TabCourseSubjectId WHERE UploadId= " & UploadId1 & ""
                dtUploadDetails = getDataTable(str, con, tranObj)

                If dtUploadDetails.Rows.Count > 0 Then
                    TabCourseSubjectId = dtUploadDetails.Rows(0)("TabCourseSubjectId")
                    EvaluationId = dtUploadDetails.Rows(0)("EvaluationId")
                    DivisionId = dtUploadDetails.Rows(0)("DivisionId")
                    SubjectId = dtUploadDetails.Rows(0)("SubjectId")
                    scoreTabCourseSubjectId = dtUploadDetails.Rows(0)("TabCourseSubjectId")

                    StaffId = dtUploadDetails.Rows(0)("StaffId")
                    str = "Select CourseId from TabCourseSubject Where TabCourseSubjectid=" & TabCourseSubjectId
                    dtCourse = getDataTable(str, con, tranObj)
                    If dtCourse.Rows.Count > 0 Then
                        CourseId = dtCourse.Rows(0)("CourseId")

                    End If
                    ' A non-null SubSubjectId selects the sub-subject tables; otherwise the
                    ' subject-level TabMaster path further down is used.
                    If Not IsDBNull(dtUploadDetails.Rows(0)("SubSubjectId")) Then


                        SubSubjectId = dtUploadDetails.Rows(0)("SubSubjectId")

                        ' Any earlier sheet for the same term, division and sub-subject is
                        ' deleted, details first and then the master they point to, so the reply
                        ' replaces it instead of adding a second copy.
                        str = "DELETE FROM  TabSubSubjectScoreEntryDetails WHERE TabSubSubjectScoreEntryID = ( SELECT TabSubSubjectScoreEntryID FROM TabSubSubjectScoreEntryMaster  WHERE  EvaluationId=" & EvaluationId & " AND DivisionId=" & DivisionId & " AND SubsubjectID=" & SubSubjectId & ")"
                        cmd = New OleDbCommand(str, conSchool, tranObj)
                        cmd.ExecuteNonQuery()

                        str = "DELETE FROM TabSubSubjectScoreEntryMaster WHERE EvaluationId=" & EvaluationId & " AND DivisionId=" & DivisionId & "AND SubSubjectid=" & SubSubjectId
                        cmd = New OleDbCommand(str, conSchool, tranObj)
                        cmd.ExecuteNonQuery()
                        ' getNewId supplies the new master key within the same transaction; PartId
                        ' and EvaluationId are taken from the combos, not from the upload row.
                        tabScoreEntryID = getNewId("TabSubSubjectScoreEntryID", "TabSubSubjectScoreEntryMaster", conSchool, tranObj)
                        paramTab = New Hashtable
                        paramTab.Add("TabSubSubjectScoreEntryID", tabScoreEntryID)
                        paramTab.Add("PartId", cboPart.SelectedValue)
                        paramTab.Add("EvaluationId", cboTerm.SelectedValue)
                        paramTab.Add("CourseId", CourseId)
                        paramTab.Add("DivisionId", DivisionId)
                        paramTab.Add("SubSubjectId", SubSubjectId)
                        ' Keeps the text before the first T, which is the date part when EntryDate
                        ' renders as yyyy-MM-ddTHH:mm:ss.
                        Dim arrDate() = Split(scoreEntryDetails(i).EntryDate.ToString, "T")
                        paramTab.Add("TabDate", strSQL(arrDate(0)))
                        paramTab.Add("EnteredBy", StaffId)
                        saveRecords("TabSubSubjectScoreEntryMaster", paramTab, "", conSchool, tranObj)
                        For d = 0 To scoreEntryDetails(i).StudentMarkDetails.Count - 1
                            ' Student ids carry a one-character prefix like the upload ids; the
                            ' rest is the AdmissionNo, and students not found in the upload's
                            ' division are skipped.
                            str = scoreEntryDetails(i).StudentMarkDetails(d).OfflineStudentId.ToString.Remove(0, 1)
                            If isStudentExists(str, DivisionId, tranObj) Then


                                paramTab = New Hashtable
                                paramTab.Add("TabSubSubjectScoreEntryID", tabScoreEntryID)
                                paramTab.Add("AdmissionNo", str)
                                ' Reads the CE and TE maxima for this sub-subject, division and
                                ' term from TabSubSubjectMaxScore; Rows(0) is read directly, so a
                                ' matching row is expected.
                                str = "SELECT TabSubSubjectMaxScore.CEMaxScore, TabSubSubjectMaxScore.TEMaxScore " & _
                                                " FROM (TabCourseSubject INNER JOIN TabUserPowerSettings ON TabCourseSubject.TabCourseSubjectId = TabUserPowerSettings.TabCourseSubjectId) INNER JOIN TabSubSubjectMaxScore ON TabCourseSubject.TabCourseSubjectId = TabSubSubjectMaxScore.TabCourseSubjectId " & _
                        "WHERE (((TabUserPowerSettings.DivisionId)=" & DivisionId & ") AND ((TabSubSubjectMaxScore.EvaluationId)=" & cboTerm.SelectedValue & ") AND ((TabCourseSubject.PartId)=1) AND ((TabSubSubjectMaxScore.TabcourseSubjectId)=" & scoreTabCourseSubjectId & ") AND ((TabUserPowerSettings.SubjectId)=" & SubSubjectId & "))"

                                dtMax = getDataTable(str, conSchool, tranObj)

                                CeMax = dtMax.Rows(0)("CEMAXScore")
                                TeMax = dtMax.Rows(0)("TEMAXScore")
                                str = "SELECT DISTINCT GradeMaster.SectionID, Courses.CourseID, GradeMaster.PartId, GradeMaster.Score, GradeMaster.Grade
                                                        FROM GradeMaster INNER JOIN Courses ON GradeMaster.SectionID = Courses.SectionID
                                                        WHERE (((Courses.CourseID)=" & CourseId & ") AND ((GradeMaster.PartId)=" & cboPart.SelectedValue & "))
                                                        ORDER BY GradeMaster.Score DESC"
                                getDataTable(str, conSchool, tranObj)
                                Dim Total As Integer = 0
                                Total = CeMax + TeMax


                                ' Grades come from percentages of the maxima: CE 18 of CeMax 20
                                ' gives 90 for calcGrade, and TE 45 of TeMax 50 also gives 90; a
                                ' zero maximum yields E without dividing. The overall grade uses
                                ' CE plus TE over CeMax plus TeMax, here 63 of 70, again 90.
                                Theory = scoreEntryDetails(i).StudentMarkDetails(d).CeMark
                                Practical = scoreEntryDetails(i).StudentMarkDetails(d).TeMark
                                totalMark = Theory + Practical
                                If CeMax <> 0 Then
                                    CeGradeNew = calcGrade((Theory / CeMax) * 100, CourseId, "Grademaster", cboPart.SelectedValue, con, tranObj)
                                Else
                                    CeGradeNew = "E"
                                End If
                                If TeMax <> 0 Then
                                    TeGradeNew = calcGrade((Practical / TeMax) * 100, CourseId, "Grademaster", cboPart.SelectedValue, con, tranObj)
                                Else
                                    TeGradeNew = "E"
                                End If
                                GradeNew = calcGrade(100 * totalMark / Total, CourseId, "Grademaster", cboPart.SelectedValue, con, tranObj)
                                ' A missing CE or TE mark stores a null score and an empty grade
                                ' instead of the computed grade.
                                If scoreEntryDetails(i).StudentMarkDetails(d).CeMark IsNot Nothing Then
                                    paramTab.Add("CEScore", scoreEntryDetails(i).StudentMarkDetails(d).CeMark)
                                    paramTab.Add("CEGrade", strSQL(CeGradeNew))
                                Else
                                    paramTab.Add("CEScore", DBNull.Value)
                                    paramTab.Add("CEGrade", "")
                                End If
                                If scoreEntryDetails(i).StudentMarkDetails(d).TeMark IsNot Nothing Then

                                    ' When a PE mark exists it is added into the stored TE score
                                    ' with Val, so TE 40 and PE 8 store 48, while TeGradeNew above
                                    ' was computed from the TE mark only.
                                    If scoreEntryDetails(i).StudentMarkDetails(d).PeMark IsNot Nothing Then
                                        paramTab.Add("TEScore", Val(scoreEntryDetails(i).StudentMarkDetails(d).PeMark) + Val(scoreEntryDetails(i).StudentMarkDetails(d).TeMark))
                                    Else
                                        paramTab.Add("TEScore", scoreEntryDetails(i).StudentMarkDetails(d).TeMark)
                                    End If
                                    paramTab.Add("TEGrade", strSQL(TeGradeNew))
                                Else
                                    paramTab.Add("TEScore", DBNull.Value)
                                    paramTab.Add("TEGrade", "")
                                End If
                                paramTab.Add("Grade", strSQL(GradeNew))

                                saveRecords("TabSubSubjectScoreEntryDetails", paramTab, "", conSchool, tranObj)

                            End If
                        Next

                    Else

                        ' Subject-level path: the earlier TabMaster sheet for this term, division
                        ' and subject and its TabDetails rows are deleted before a new master is
                        ' written.
                        str = "DELETE FROM TabDetails WHERE TabMasterId=( SELECT TabMasterId FROM TabMaster WHERE  EvaluationId=" & EvaluationId & " AND DivisionId=" & DivisionId & "AND Subjectid=" & SubjectId & ")"
                        cmd = New OleDbCommand(str, conSchool, tranObj)
                        cmd.ExecuteNonQuery()

                        str = "DELETE FROM TabMaster WHERE EvaluationId=" & EvaluationId & " AND DivisionId=" & DivisionId & "AND Subjectid=" & SubjectId
                        cmd = New OleDbCommand(str, conSchool, tranObj)
                        cmd.ExecuteNonQuery()
                        TabMasterId = getNewId("TabMasterId", "Tabmaster", conSchool, tranObj)
                        paramTab = New Hashtable
                        paramTab.Add("TabmasterId", TabMasterId)
                        paramTab.Add("PartId", cboPart.SelectedValue)
                        paramTab.Add("EvaluationId", cboTerm.SelectedValue)
                        paramTab.Add("CourseId", CourseId)
                        paramTab.Add("DivisionId", DivisionId)
                        paramTab.Add("SubjectId", SubjectId)
                        Dim arrDate() = Split(scoreEntryDetails(i).EntryDate.ToString, "T")
                        paramTab.Add("TabDate", strSQL(arrDate(0)))
                        paramTab.Add("EnteredBy", StaffId)
                        saveRecords("TabMaster", paramTab, "", conSchool, tranObj)
                        For d = 0 To scoreEntryDetails(i).StudentMarkDetails.Count - 1
                            str = scoreEntryDetails(i).StudentMarkDetails(d).OfflineStudentId.ToString.Remove(0, 1)
                            If isStudentExists(str, DivisionId, tranObj) Then

                                paramTab = New Hashtable
                                paramTab.Add("TabMasterId", TabMasterId)
                                paramTab.Add("AdmissionNo", str)

                                ' For grade entry the grades from the reply are stored as given
                                ' and both scores stay null. Attendance is kept only for part 1;
                                ' the overall Grade is blank for part 1 and copies the TE grade
                                ' for other parts.
                                If entryMethod = "Grade" Then
                                    paramTab.Add("CEScore", DBNull.Value)
                                    If scoreEntryDetails(i).StudentMarkDetails(d).CeGrade IsNot Nothing Then
                                        paramTab.Add("CEGrade", strSQL(scoreEntryDetails(i).StudentMarkDetails(d).CeGrade))
                                    Else
                                        paramTab.Add("CEGrade", "")
                                    End If
                                    If PartId = 1 Then

                                        If scoreEntryDetails(i).StudentMarkDetails(d).Attendance IsNot Nothing Then
                                            Attendance = scoreEntryDetails(i).StudentMarkDetails(d).Attendance
                                            paramTab.Add("Attendance", strSQL(Attendance))

                                        Else
                                            paramTab.Add("Attendance", "")
                                        End If
                                    Else
                                        paramTab.Add("Attendance", "")
                                    End If
                                    paramTab.Add("TEScore", DBNull.Value)
                                    paramTab.Add("TEGrade", strSQL(scoreEntryDetails(i).StudentMarkDetails(d).TeGrade))
                                    If PartId = 1 Then
                                        paramTab.Add("Grade", "")
                                    Else
                                        paramTab.Add("Grade", strSQL(scoreEntryDetails(i).StudentMarkDetails(d).TeGrade))
                                    End If
                                    paramTab.Add("Theory", DBNull.Value)
                                    paramTab.Add("Practical", DBNull.Value)

                                Else

                                    ' Mark entry reads CEMAX, TEMAX, TheoryMax and PEMax for this
                                    ' course-subject, division, term and part; Rows(0) is read
                                    ' directly, so a matching TabScoreSettings row is expected.
                                    str = "SELECT TabScoreSettings.CEMAX, TabScoreSettings.TEMAX,TabScoreSettings.TheoryMax,TabScoreSettings.PEMax" & _
                                                " FROM (TabUserPowerSettings INNER JOIN TabCourseSubject ON TabUserPowerSettings.TabCourseSubjectId = TabCourseSubject.TabcourseSubjectId) INNER JOIN TabScoreSettings ON TabCourseSubject.TabCourseSubjectId = TabScoreSettings.TabCourseSubjectId " & _
            " WHERE (((TabUserPowerSettings.DivisionId)=" & DivisionId & ") AND ((TabScoreSettings.TabCourseSubjectId)=" & scoreTabCourseSubjectId & ") AND ((TabScoreSettings.EvaluationId)=" & cboTerm.SelectedValue & ") AND ((TabCourseSubject.PartId)=" & cboPart.SelectedValue & "))"

                                    dtMax = getDataTable(str, conSchool, tranObj)

                                    TheoryMax = dtMax.Rows(0)("TheoryMax")

                                    CeMax = dtMax.Rows(0)("CEMAX")

                                    peMax = dtMax.Rows(0)("PEMAX")

                                    Dim tabTotalMax As Integer = 0

                                    ' A PE mark is folded into Practical and its maximum into the
                                    ' total. Example: CE 15, TE 50 and PE 10 with CeMax 20,
                                    ' TheoryMax 60 and PEMax 20 give Practical 60 and 75 of 100,
                                    ' so the overall grade is looked up for 75. Without PE the
                                    ' total maximum is CeMax plus TheoryMax.
                                    Theory = scoreEntryDetails(i).StudentMarkDetails(d).CeMark
                                    Practical = scoreEntryDetails(i).StudentMarkDetails(d).TeMark
                                    If scoreEntryDetails(i).StudentMarkDetails(d).PeMark IsNot Nothing Then
                                        peMark = scoreEntryDetails(i).StudentMarkDetails(d).PeMark
                                        tabTotalMax = CeMax + TheoryMax + peMax
                                        Practical = Practical + peMark
                                    Else
                                        tabTotalMax = CeMax + TheoryMax
                                    End If
                                    totalMark = Theory + Practical
                                    If CeMax <> 0 Then
                                        CeGradeNew = calcGrade((Theory / CeMax) * 100, CourseId, "Grademaster", cboPart.SelectedValue, con, tranObj)
                                    Else
                                        CeGradeNew = "E"
                                    End If
                                    ' A TheoryMax of zero gives E. Part 1 grades Practical as a
                                    ' percentage of TEMAX, while other parts pass the raw
                                    ' Practical value to calcGrade.
                                    If TheoryMax <> 0 Then
                                        If PartId = 1 Then
                                            TeGradeNew = calcGrade((100 * (Practical / dtMax.Rows(0)("TEMAX"))), CourseId, "Grademaster", 1, con, tranObj)
                                        Else
                                            TeGradeNew = calcGrade((Practical), CourseId, "Grademaster", cboPart.SelectedValue, con, tranObj)
                                        End If
                                    Else
                                        TeGradeNew = "E"
                                    End If
                                    GradeNew = calcGrade(100 * (totalMark / tabTotalMax), CourseId, "Grademaster", cboPart.SelectedValue, con, tranObj)
                                    If scoreEntryDetails(i).StudentMarkDetails(d).CeMark IsNot Nothing Then
                                        paramTab.Add("CEScore", scoreEntryDetails(i).StudentMarkDetails(d).CeMark)
                                        paramTab.Add("CEGrade", strSQL(CeGradeNew))
                                    Else
                                        ' In this path a missing CE or TE mark stores 0 and an
                                        ' empty grade, whereas the sub-subject path stores null.
                                        paramTab.Add("CEScore", 0)
                                        paramTab.Add("CEGrade", "")
                                    End If
                                    If scoreEntryDetails(i).StudentMarkDetails(d).Attendance IsNot Nothing Then
                                        Attendance = scoreEntryDetails(i).StudentMarkDetails(d).Attendance
                                        paramTab.Add("Attendance", strSQL(Attendance))

                                    Else
                                        paramTab.Add("Attendance", "")
                                    End If
                                    If scoreEntryDetails(i).StudentMarkDetails(d).TeMark IsNot Nothing Then
                                        If scoreEntryDetails(i).StudentMarkDetails(d).PeMark IsNot Nothing Then
                                            paramTab.Add("TEScore", Practical)
                                        Else
                                            paramTab.Add("TEScore", scoreEntryDetails(i).StudentMarkDetails(d).TeMark)
                                        End If

                                        paramTab.Add("TEGrade", strSQL(TeGradeNew))
                                    Else
                                        paramTab.Add("TEScore", 0)

                                        paramTab.Add("TEGrade", "")
                                    End If
                                    paramTab.Add("Grade", strSQL(GradeNew))
                                    ' The Theory and Practical columns get the TE and PE marks
                                    ' only when a PE mark exists; otherwise both are 0.
                                    If scoreEntryDetails(i).StudentMarkDetails(d).PeMark IsNot Nothing Then
                                        paramTab.Add("Theory", scoreEntryDetails(i).StudentMarkDetails(d).TeMark)
                                        paramTab.Add("Practical", peMark)
                                    Else
                                        paramTab.Add("Theory", 0)
                                        paramTab.Add("Practical", 0)
                                    End If
                                End If
                                saveRecords("TabDetails", paramTab, "", conSchool, tranObj)
                            End If

                        Next


                    End If
                End If
            Next


            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Validates first, then compares a stored parameter with a fixed value: on a match downLoad
    ''' runs at once, otherwise the login form is shown modally with this form's name in
    ''' strFormName.
    ''' </summary>
    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            If isValidDownload() = False Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If

            If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
                frmUserLogin.strFormName = Me.Name
                downLoad()
            Else
                frmUserLogin.strFormName = Me.Name
                frmUserLogin.BringToFront()
                frmUserLogin.ShowDialog()
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")

        End Try

    End Sub
    ''' <summary>
    ''' Runs the whole exchange: find pending uploads, fetch their marks, write them in one
    ''' transaction, confirm with the service, then commit. The local rows are committed only after
    ''' the confirmation reply contains Synchronized; every other outcome rolls the transaction
    ''' back.
    ''' </summary>
    Sub downLoad()

        ' The folder path ends with the installation id and a MARKS folder, so each installation
        ' has its own download area.
        downloadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" & txtInstllationId.Text & "\" & "MARKS" & "\"
        ' CreateDirectory makes any missing parent folders and does nothing when the folder
        ' already exists.
        My.Computer.FileSystem.CreateDirectory(downloadFolder)
        strFileName = ""
        strOnlineResponse = ""
        Dim tranObj As OleDbTransaction = Nothing
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim blnUpload = getUploadedIds()

            If blnUpload Then
                ' The button is disabled so a second click cannot start another run while this one
                ' is in progress. It is re-enabled below, or in the handler when an exception occurs.
                btnDownload.Enabled = False
                Dim blnValue As Boolean
                blnValue = downloadMarks()
                If blnValue Then
                    Dim readoutput As Boolean
                    ' The transaction begins only after the download succeeded, so a failed
                    ' request leaves no transaction open.
                    tranObj = conSchool.BeginTransaction
                    readoutput = readMarks(conSchool, tranObj)
                    If readoutput Then
                        blnValue = confirmDownload()
                        If blnValue = True Then
                            ' Success is a substring test on the service's confirmation reply.
                            If strOnlineResponse.Contains("Synchronized") Then
                                updateUploadMarkEntryeSSOnline(tranObj)
                                tranObj.Commit()
                                uMsgI("Marks saved successfully")
                            Else
                                tranObj.Rollback()
                                uMsgI("Download Failed" & vbCrLf & strOnlineResponse)
                            End If
                        Else
                            tranObj.Rollback()
                            uMsgI("Download Failed" & vbCrLf & strOnlineResponse)
                        End If
                    Else
                        tranObj.Rollback()
                        uMsgI("No Data")
                    End If
                    ' UpdateParams and startTimer run after each attempt that reached the
                    ' transaction, whether it was committed or rolled back.
                    UpdateParams("z†‰‰|z‹")
                    startTimer()

                Else
                    showFailedMessage(strOnlineResponse)
                End If
                btnDownload.Enabled = True
            Else

                uMsgE("Exams Or Marks not uploaded with specified critera/Already Downloaded  ")
                frmUserLogin.Close()
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Rollback is wrapped because the transaction may already be finished when a later
            ' step throws, and ADO.NET raises an error on rolling back a completed transaction;
            ' that second error must not replace the first.
            If tranObj IsNot Nothing Then
                Try
                    tranObj.Rollback()
                Catch
                End Try
            End If
            btnDownload.Enabled = True
            errorTrap(ex.Message, "Item")
        End Try

    End Sub

    ''' <summary>
    ''' Looks up a grade in tableName for the course's section and the given part, with rows sorted
    ''' by Score descending. The mark is first rounded half up: 74.5 becomes 75 and 74.4 becomes 74.
    ''' </summary>
    Private Function calcGrade(ByVal actualMark As Double, ByVal courseId As Long, ByVal tableName As String, ByVal PartId As Integer, ByVal con As OleDbConnection, ByVal tranObj As OleDbTransaction) As String
        ' Any error jumps to errHandler, which resumes at Fin and exits, so the caller gets
        ' Nothing instead of an exception.
        On Error GoTo errHandler
        Dim grade As String
        Dim dtTemp As New DataTable
        dtTemp = getDataTable("Select Score,Grade From " & tableName & " Where partid=" & PartId & " and sectionID=(Select SectionId from Courses where Courseid=" & courseId & ") Order By Score DESC", con, tranObj)
        If (actualMark - Int(actualMark)) >= 0.5 Then
            actualMark = Int(actualMark) + 1
        Else
            actualMark = Int(actualMark)
        End If
        ' Each Score acts as an upper bound: the result is the grade of the lowest Score not below
        ' the mark. With rows 90 A, 75 B, 60 C, mark 80 takes A at 90 and stops at 75 because 80
        ' is greater, returning A; mark 75 matches and returns B. A mark above the top Score stops
        ' on the first row and returns Nothing, and one below every Score returns the last row's
        ' grade.
        For i = 0 To dtTemp.Rows.Count - 1
            If actualMark = dtTemp.Rows(i)("Score") Then
                grade = dtTemp.Rows(i)("grade")
                Exit For
            ElseIf actualMark > dtTemp.Rows(i)("Score") Then
                Exit For
            End If
            grade = dtTemp.Rows(i)("grade")
        Next
        Return grade
Fin:

        Exit Function

errHandler:
        Resume Fin
    End Function

    ''' <summary>
    ''' Resets the form through refreshForm, which also discards the saved custom selections.
    ''' </summary>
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
    ''' Ticks or unticks every list item to match the box, unless chkLod is 1, which marks a change
    ''' made by lstCustom_ItemCheck only to mirror the list; chkLod is reset to 0 either way.
    ''' </summary>
    Private Sub chkCustomSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkCustomSelectAll.CheckedChanged
        Dim ctr As Integer
        Try
            If chkLod = 0 Then

                If chkCustomSelectAll.Checked Then
                    For ctr = 0 To lstCustom.Items.Count - 1
                        lstCustom.Items(ctr).Checked = True
                    Next ctr
                Else
                    For ctr = 0 To lstCustom.Items.Count - 1
                        lstCustom.Items(ctr).Checked = False
                    Next ctr
                End If
            End If
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")

        End Try
    End Sub


    ''' <summary>
    ''' ItemCheck fires before the item's state changes, so the item being toggled is judged by
    ''' e.NewValue and the others by their current Checked. If any item would be unticked, the
    ''' select-all box is cleared with chkLod set so the list is not unticked wholesale; otherwise
    ''' the box is set checked.
    ''' </summary>
    Private Sub lstCustom_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lstCustom.ItemCheck
        Dim ctr As Integer
        Try
            For ctr = 0 To lstCustom.Items.Count - 1
                If ctr = e.Index Then
                    If e.NewValue = CheckState.Unchecked Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                Else
                    If Not lstCustom.Items(ctr).Checked Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                End If
            Next ctr
            chkCustomSelectAll.Checked = True
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")

        End Try
    End Sub

    ''' <summary>
    ''' Returns whether a student with this AdmissionNo belongs to the division; the caller passes
    ''' the admission number as text, converted to Integer on the call. ExecuteScalar gives Nothing
    ''' when the query returns no row. A command on a connection with a pending transaction must
    ''' carry that transaction, hence the two constructors.
    ''' </summary>
    Private Function isStudentExists(ByVal admnNo As Integer, ByVal divId As Integer, ByVal tranObj As OleDbTransaction) As Boolean

        Dim strQuery As String = "SELECT AdmissionNo FROM Students WHERE AdmissionNo=" & admnNo & " AND DivisionID=" & divId & ""
        Dim cmd As OleDbCommand
        If tranObj Is Nothing Then
            cmd = New OleDbCommand(strQuery, conSchool)
        Else
            cmd = New OleDbCommand(strQuery, conSchool, tranObj)
        End If

        If cmd.ExecuteScalar Is Nothing Then
            Return False
        End If
        Return True
    End Function

End Class
