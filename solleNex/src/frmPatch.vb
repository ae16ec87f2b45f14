' Upgrades the schema of each academic-year database file: for every row of the AcademicYear table
' it opens that year's .mdb file and runs the version_* methods in a fixed order. Those methods
' add missing flag columns and, for enabled modules, whole upload tables with their foreign keys.
' After the loop, patch registers two fee parameters. Each schema step first probes whether its
' table or column exists, so rerunning the patch on an upgraded file only repeats the probes.
' Errors do not stop the run: helpers append messages to RtbMessage, and the click handler judges
' success solely by that box staying empty.
Imports System.Data.OleDb

Public Class frmPatch


    ''' <summary>
    ''' Starts with an empty message box, which the click handler uses as its success signal, and
    ''' gives focus to the patch button.
    ''' </summary>
    Private Sub frmPatch_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            showTitleIcon(Me)
            RtbMessage.Text = ""
            btnPatch.Select()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Success is judged only by RtbMessage staying empty. Messages are cleared at the start of
    ''' each click, so every run is judged on its own messages.
    ''' </summary>
    Private Sub btnPatch_Click() Handles btnPatch.Click
        RtbMessage.Text = ""
        Me.Cursor = Cursors.WaitCursor
        ' patch runs under On Error Resume Next, so an error inside it does not skip restoring the
        ' cursor on the next line.
        patch()
        Me.Cursor = Cursors.Default
        If RtbMessage.Text = "" Then
            MsgBox("Patch execution completed Successfully", MsgBoxStyle.Information)
        Else
            MsgBox("Some Problems in Patch execution", MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Walks the AcademicYear rows from the highest AcademicYearID down and patches each year's
    ''' file in turn, then updates parameters once. Under On Error Resume Next, an error raised in a
    ''' called method that has no handler of its own ends that method and resumes here at the next
    ''' statement. A failing step therefore skips only the rest of that step.
    ''' </summary>
    Private Sub patch()
        ' Discards any error left from an earlier run, so the first Err.Number check does not
        ' report a stale error.
        Err.Clear()
        On Error Resume Next

        Dim conCurrentYear As New OleDbConnection
        Dim strCon As String
        Dim yearDtTable As DataTable

        strCon = "SELECT AcademicYearID,Description FROM AcademicYear ORDER BY AcademicYearID DESC"
        ' The year list comes from conReg, not from the per-year files. If it is empty, the loop
        ' does nothing, but UpdateParams still runs.
        yearDtTable = getDataTable(strCon, conReg, Nothing)

        For i = 0 To yearDtTable.Rows.Count - 1
            ' One connection object is reused for every year. Its ConnectionString cannot be
            ' changed while it is open, so the previous year's file is closed first.
            If conCurrentYear IsNot Nothing AndAlso conCurrentYear.State = ConnectionState.Open Then
                conCurrentYear.Close()
            End If

            ' Each year has its own file under gDataPath, named from that year's Description
            ' through getConShort. If Open fails, execution moves on, and each step below fails
            ' against the closed connection and adds its own message.
            strCon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gDataPath & "SCHOOL" & getConShort(yearDtTable.Rows(i).Item("Description")) & ".mdb;Persist Security Info=False;Jet OLEDB:Database Password=" & Decrypt("§šj")

            conCurrentYear.ConnectionString = strCon
            conCurrentYear.Open()

            ' Order matters. version_1_0_0_1 creates USAUploadMarkEntryeSSOnline before
            ' Version_1_0_0_6 and version_1_0_0_27 add columns to it. version_1_0_0_5 creates
            ' TabUploadMarkEntryeSSOnline before version_1_0_0_27 extends it.
            version_1_0_0_1(conCurrentYear)
            version_1_0_0_4(conCurrentYear)
            version_1_0_0_5(conCurrentYear)
            Version_1_0_0_6(conCurrentYear)
            version_1_0_0_15(conCurrentYear)
            version_1_0_0_20(conCurrentYear)
            version_1_0_0_22(conCurrentYear)
            version_1_0_0_27(conCurrentYear)
        Next
        ' Closes the last year's file. Close on a connection that never opened, as when no years
        ' exist, does nothing.
        conCurrentYear.Close()
        UpdateParams()
    End Sub

    ''' <summary>
    ''' Adds one-character flag columns to master, student and staff tables through createNewField,
    ''' which skips columns that already exist. Err is checked after each call, so any error still
    ''' pending is written to RtbMessage. setErrorOut then clears Err so the next check starts
    ''' clean.
    ''' </summary>
    Private Sub version_1_0_0_1(concurrentyear As OleDbConnection)
        createNewField(concurrentyear, "Sections", "IsInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Courses", "IsInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Divisions", "IsInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "DisabilityMaster", "IsInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Languages", "IsInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "HouseGroups", "IsInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Relations", "IsInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Designation", "IsInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Students", "IsInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Staffs", "IsInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Students", "IsAttendanceInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Subjects", "IsInsertedeSSOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Part", "IsInsertedeSSOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Students", "IsStudentPhotoInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Students", "IsFatherPhotoInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Students", "IsMotherPhotoInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Students", "IsGuardianPhotoInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Staffs", "IsStaffPhotoInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If

        ' Fee tables are touched only when gIsFeesModule is set. The two collection tables get a
        ' 50-character id column instead of a flag.
        If gIsFeesModule Then
            createNewField(concurrentyear, "unBusMonths ", "IsInsertedTELVILIOOnline", "text(1) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
            createNewField(concurrentyear, "unInstallmentMaster", "IsInsertedTELVILIOOnline", "text(1) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
            createNewField(concurrentyear, "unFeesCollection", "TELVILIOOnlineId", "text(50) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
            createNewField(concurrentyear, "unBusFeesCollection", "TELVILIOOnlineId", "text(50) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
        End If

        ' The two upload tables are created first because IsJsonGenerated and UploadStatus are
        ' added below to USAUploadMarkEntryeSSOnline. If the tables already exist, the creators do
        ' nothing.
        If gIsUASModule Then
            tableUSAUploadMarkEntryeSSOnline(concurrentyear)
            tableUSAUploadReportCardeSSOnline(concurrentyear)
            createNewField(concurrentyear, "USASubjectMaster", "IsInsertedeSSOnline", "text(1) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
            createNewField(concurrentyear, "USAPartMaster", "IsInsertedeSSOnline", "text(1) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
            createNewField(concurrentyear, "USAToolMaster", "IsInsertedeSSOnline", "text(1) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
            createNewField(concurrentyear, "USAUploadMarkEntryeSSOnline", "IsJsonGenerated", "text(1) NOT NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
            createNewField(concurrentyear, "USAUploadMarkEntryeSSOnline", "UploadStatus", "text(20) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Runs only for the UAS module and adds one flag column to USACourseSubject.
    ''' </summary>
    Private Sub version_1_0_0_4(concurrentyear As OleDbConnection)
        If gIsUASModule Then
            createNewField(concurrentyear, "USACourseSubject", "IsInsertedeSSOnline", "text(1) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
        End If
    End Sub
    Private Sub version_1_0_0_5(concurrentyear As OleDbConnection)
        If gIsStateModule Then
            createNewField(concurrentyear, "TabCourseSubject", "IsInsertedeSSOnline", "text(1) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
        End If
        ' TabUploadMarkEntryeSSOnline must exist before its four extra columns are added, so its
        ' creator runs first inside the same gIsStateModule check.
        If gIsStateModule Then
            tableTabUploadMarkEntryeSSOnline(concurrentyear)
            createNewField(concurrentyear, "TabUploadMarkEntryeSSOnline", "IsJsonGenerated", "text(1) NOT NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
            createNewField(concurrentyear, "TabUploadMarkEntryeSSOnline", "UploadStatus", "text(20) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
            createNewField(concurrentyear, "TabUploadMarkEntryeSSOnline", "EntryMethod", "text(1) NOT NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
            createNewField(concurrentyear, "TabUploadMarkEntryeSSOnline", "OnlineBatchImportId", "text(50) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds OnlineBatchImportId to the UAS upload table, which version_1_0_0_1 created earlier in
    ''' the same pass for the same module flag.
    ''' </summary>
    Private Sub Version_1_0_0_6(concurrentyear As OleDbConnection)
        If gIsUASModule Then
            createNewField(concurrentyear, "USAUploadMarkEntryeSSOnline", "OnlineBatchImportId", "varchar(50) NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds fee-summary flags to Students for every install, with no module check.
    ''' </summary>
    Private Sub version_1_0_0_15(concurrentyear As OleDbConnection)
        createNewField(concurrentyear, "Students", "IsFeesSummaryInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Students", "IsDetailedFeesSummaryInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Students", "IsBusFeesSummaryInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "Students", "IsDetailedBusFeesSummaryInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
    End Sub
    ''' <summary>
    ''' Puts on del_Students the same ten flag columns that version_1_0_0_1 and version_1_0_0_15 put
    ''' on Students, so both tables carry matching flags.
    ''' </summary>
    Private Sub version_1_0_0_20(concurrentyear As OleDbConnection)
        createNewField(concurrentyear, "del_Students", "IsInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "del_Students", "IsAttendanceInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "del_Students", "IsStudentPhotoInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "del_Students", "IsFatherPhotoInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "del_Students", "IsMotherPhotoInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "del_Students", "IsGuardianPhotoInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "del_Students", "IsFeesSummaryInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "del_Students", "IsDetailedFeesSummaryInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "del_Students", "IsBusFeesSummaryInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
        createNewField(concurrentyear, "del_Students", "IsDetailedBusFeesSummaryInsertedTELVILIOOnline", "text(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
    End Sub

    ''' <summary>
    ''' Adds profile and photo sync flags to both Students and del_Students, keeping the two tables'
    ''' columns matched. These use char(1) where earlier steps use text(1).
    ''' </summary>
    Public Sub version_1_0_0_22(concurrentyear As OleDbConnection)
        createNewField(concurrentyear, "Students", "IsStudentProfileSyncedTELVILIOOnline", "char(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If

        createNewField(concurrentyear, "Students", "IsStudentPhotoSyncedTELVILIOOnline", "char(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If

        createNewField(concurrentyear, "del_Students", "IsStudentProfileSyncedTELVILIOOnline", "char(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If

        createNewField(concurrentyear, "del_Students", "IsStudentPhotoSyncedTELVILIOOnline", "char(1) NULL")
        If Err.Number <> 0 Then
            setErrorOut(Err.Description)
        End If
    End Sub

    ''' <summary>
    ''' Adds upload and download timestamps to whichever upload tables the enabled modules created.
    ''' Each module flag is checked separately, so both tables are extended when both modules are
    ''' on.
    ''' </summary>
    Public Sub version_1_0_0_27(concurrentyear As OleDbConnection)
        If gIsUASModule Then
            createNewField(concurrentyear, "USAUploadMarkEntryeSSOnline", "UploadDate", "datetime NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
            createNewField(concurrentyear, "USAUploadMarkEntryeSSOnline", "DownloadDate", "datetime NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
        End If
        If gIsStateModule Then
            createNewField(concurrentyear, "TabUploadMarkEntryeSSOnline", "UploadDate", "datetime NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
            createNewField(concurrentyear, "TabUploadMarkEntryeSSOnline", "DownloadDate", "datetime NULL")
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs once after all year files, against conReg. It passes two FEES-group parameter entries,
    ''' each with value FALSE, to parameterNewEntry.
    ''' </summary>
    Private Sub UpdateParams()
        parameterNewEntry("TELVILIO_ONLINE_FEES_UPLOAD", "FALSE", "telviLioOnline Fees Summary", "U", "FEES", conReg)
        parameterNewEntry("TELVILIO_ONLINE_BUSFEES_UPLOAD", "FALSE", "Bus Fees Uploded to telviLioConnect ", "U", "FEES", conReg)
    End Sub

    ''' <summary>
    ''' Creates the state-module upload table only when the probe finds it missing, then links it to
    ''' five master tables. Foreign keys are added only if CREATE TABLE succeeded; createNewTable
    ''' returns False after reporting a failure.
    ''' </summary>
    Private Sub tableTabUploadMarkEntryeSSOnline(con As OleDbConnection)
        Err.Clear()
        On Error Resume Next
        If Not isTableExists("TabUploadMarkEntryeSSOnline", con) Then
            Dim createQrey As String
            createQrey = " CREATE TABLE TabUploadMarkEntryeSSOnline (" &
                             " UploadId long not null PRIMARY KEY ," &
                             " StaffId long not null , " &
                             " DivisionId long not null , " &
                             " TabCourseSubjectId long not null , " &
                             " SubSubjectId long null , " &
                             " EvaluationId long not null , " &
                             " TEMax long null , " &
                             " PEMax long null , " &
                             " CEMax long null , " &
                             " TECaption text(15) null , " &
                             " PECaption text(15) null , " &
                             " CECaption text(15) null , " &
                             " DownloadStatus text(1) not null )"
            ' Each setRelation catches and reports its own failure, so a missing master table
            ' loses only that one relation. The Err checks pick up anything else still pending.
            If createNewTable(createQrey, con) Then
                setRelation("TabUploadMarkEntryeSSOnline", "Staffs", "StaffId", "StaffId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("TabUploadMarkEntryeSSOnline", "Divisions", "DivisionId", "DivisionId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("TabUploadMarkEntryeSSOnline", "TabCourseSubject", "TabCourseSubjectId", "TabCourseSubjectId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("TabUploadMarkEntryeSSOnline", "TabSubSubjectMaxScore", "SubSubjectId", "SubSubjectId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("TabUploadMarkEntryeSSOnline", "Evaluation", "EvaluationId", "EvaluationId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern for the UAS upload table, with eight foreign keys. OptionSubjectId
    ''' and SubSubjectId both point at USASubjectMaster. Their default constraint names differ only
    ''' through the master field, giving
    ''' FKUSASubjectMasterUSAUploadMarkEntryeSSOnlineOptionSubjectId and
    ''' FKUSASubjectMasterUSAUploadMarkEntryeSSOnlineSubSubjectId.
    ''' </summary>
    Private Sub tableUSAUploadMarkEntryeSSOnline(con As OleDbConnection)
        Err.Clear()
        On Error Resume Next
        If Not isTableExists("USAUploadMarkEntryeSSOnline", con) Then
            Dim createQrey As String
            createQrey = " CREATE TABLE USAUploadMarkEntryeSSOnline (" &
                             " UploadId long not null PRIMARY KEY ," &
                             " StaffId long not null , " &
                             " DivisionId long not null , " &
                             " CourseSubjectId long not null , " &
                             " OptionSubjectId long null , " &
                             " SubSubjectId long null , " &
                             " ToolId long null , " &
                             " TermId long not null , " &
                             " TrialId long not null , " &
                             " TEMax long null , " &
                             " PEMax long null , " &
                             " CEMax long null , " &
                             " TECaption text(15) null , " &
                             " PECaption text(15) null , " &
                             " CECaption text(15) null , " &
                             " DownloadStatus text(1) not null )"
            If createNewTable(createQrey, con) Then
                setRelation("USAUploadMarkEntryeSSOnline", "Staffs", "StaffId", "StaffId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("USAUploadMarkEntryeSSOnline", "Divisions", "DivisionId", "DivisionId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("USAUploadMarkEntryeSSOnline", "USACourseSubject", "CourseSubjectId", "CourseSubjectId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("USAUploadMarkEntryeSSOnline", "USASubjectMaster", "OptionSubjectId", "OptionSubjectId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("USAUploadMarkEntryeSSOnline", "USASubjectMaster", "SubSubjectId", "SubSubjectId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("USAUploadMarkEntryeSSOnline", "USAToolMaster", "ToolId", "ToolId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("USAUploadMarkEntryeSSOnline", "USATermMaster", "TermId", "TermId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("USAUploadMarkEntryeSSOnline", "USATrialMaster", "TrialId", "TrialId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates the report-card upload table when it is missing. RemarksCategoryId links to
    ''' USARemarksCategory.CategoryId, the only relation in this file whose child and master field
    ''' names differ. TrialId gets no relation.
    ''' </summary>
    Private Sub tableUSAUploadReportCardeSSOnline(con As OleDbConnection)
        Err.Clear()
        On Error Resume Next
        If Not isTableExists("USAUploadReportCardeSSOnline", con) Then
            Dim createQrey As String
            createQrey = " CREATE TABLE USAUploadReportCardeSSOnline (" &
                             " Id long not null PRIMARY KEY ," &
                             " AdmissionNo long Not null , " &
                             " UploadDate date not null , " &
                             " RemarksCategoryId long not null, " &
                             " TermId long null , " &
                             " TrialId text(100) null )"
            If createNewTable(createQrey, con) Then
                setRelation("USAUploadReportCardeSSOnline", "Students", "AdmissionNo", "AdmissionNo", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("USAUploadReportCardeSSOnline", "USARemarksCategory", "RemarksCategoryId", "CategoryId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
                setRelation("USAUploadReportCardeSSOnline", "USATermMaster", "TermId", "TermId", con)
                If Err.Number <> 0 Then
                    setErrorOut(Err.Description)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Probes the table with a query whose WHERE 1=2 returns no rows, so it succeeds only if the
    ''' table can be queried. Any exception, including one from a closed connection, gives False,
    ''' and the callers then try to create the table.
    ''' </summary>
    Private Function isTableExists(tableName As String, cn As OleDbConnection) As Boolean
        Try
            Dim strqry As String = "SELECT 1 FROM " & tableName & " WHERE 1=2"
            Dim cmd As OleDbCommand = New OleDbCommand(strqry, cn)
            Dim da As OleDbDataAdapter = New OleDbDataAdapter(cmd)
            Dim ds As DataSet = New DataSet()
            da.Fill(ds)
            ds.Dispose()
            da.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs a DDL statement. On failure the message goes to RtbMessage and the function returns
    ''' False, so callers do not add relations to a table that was not created.
    ''' </summary>
    Private Function createNewTable(createTableQry As String, cn As OleDbConnection) As Boolean
        Try
            ExecuteSqlQuery(createTableQry, cn)
            Return True
        Catch ex As Exception
            createNewTable = False
            setErrorOut(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' With no connection given, the statement runs on conSchool. Exceptions are not caught here;
    ''' callers either catch them or rely on On Error Resume Next and Err.
    ''' </summary>
    Private Sub ExecuteSqlQuery(sqlQry As String, Optional ByRef conVal As OleDbConnection = Nothing)
        Dim cmd As OleDbCommand = New OleDbCommand
        cmd.CommandText = sqlQry
        If IsNothing(conVal) Then
            cmd.Connection = conSchool
        Else
            cmd.Connection = conVal
        End If
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Adds a foreign key from childTable.childRelField to masterTable.masterRelField. The default
    ''' name is FK + master + child + master field: Staffs, TabUploadMarkEntryeSSOnline and StaffId
    ''' give FKStaffsTabUploadMarkEntryeSSOnlineStaffId. Failures are caught and reported here with
    ''' both tables and fields, and setErrorOut clears Err.
    ''' </summary>
    Private Sub setRelation(childTable As String, masterTable As String, childRelField As String, masterRelField As String, cn As OleDbConnection, Optional constraintName As String = "")
        Try
            If constraintName = "" Then
                constraintName = "FK" & masterTable & childTable & masterRelField
            End If
            Dim strSql As String = "ALTER TABLE " & childTable & " ADD CONSTRAINT " & constraintName & " FOREIGN KEY ( " & childRelField & ") REFERENCES " & masterTable & "(" & masterRelField & ")"
            ExecuteSqlQuery(strSql, cn)
        Catch ex As Exception
            setErrorOut(childTable & " and " & masterTable & " " & masterRelField & " <---> " & childRelField & " " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Appends the message on a new line and clears Err, so the next Err.Number check does not
    ''' report the same error again. The click handler treats any text here as failure.
    ''' </summary>
    Private Sub setErrorOut(errMsg As String)
        RtbMessage.Text = RtbMessage.Text & vbCrLf & errMsg
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Adds a column only when probing it fails: selecting the column with WHERE 1=2 errors if the
    ''' column or its table is missing. A fieldSize of -1 uses fieldType as given; otherwise the
    ''' size is appended, so text with 50 gives text(50). Every caller in this file passes the size
    ''' inside fieldType. Returns True only when a column was added; an existing column leaves the
    ''' default False.
    ''' </summary>
    Private Function createNewField(conval As OleDbConnection, tableName As String, FieldName As String, fieldType As String, Optional fieldSize As Integer = -1) As Boolean
        On Error Resume Next

        Dim strQuery As String
        getDataTable("SELECT " & FieldName & " FROM " & tableName & " WHERE 1=2", conval, Nothing)

        If Err.Number <> 0 Then
            ' The probe error is expected here. Clearing it means the check below sees only the
            ' ALTER statement's own error.
            Err.Clear()
            If fieldSize = -1 Then
                strQuery = "ALTER TABLE " & tableName & " ADD COLUMN " & FieldName & " " & fieldType
            Else
                strQuery = "ALTER TABLE " & tableName & " ADD COLUMN " & FieldName & " " & fieldType & "(" & fieldSize & ")"
            End If
            ExecuteSqlQuery(strQuery, conval)
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Works the reverse way from createNewField: it drops the column only if the probe succeeds. A
    ''' missing column is not treated as an error and is cleared silently.
    ''' </summary>
    Private Sub deleteField(cn As OleDbConnection, tableName As String, FieldName As String)
        On Error Resume Next
        Dim strQuery As String
        getDataTable("SELECT " & FieldName & " FROM " & tableName & " WHERE 1=2", cn, Nothing)
        If Err.Number <> 0 Then
            Err.Clear()
        Else
            strQuery = "ALTER TABLE " & tableName & " DROP COLUMN " & FieldName
            ExecuteSqlQuery(strQuery, cn)
            If Err.Number <> 0 Then
                setErrorOut(Err.Description)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Changes a column's type only if the probe reader succeeds, which means the column exists.
    ''' Returns True on success, or False after reporting a failed ALTER COLUMN. If the probe fails,
    ''' nothing is altered and the probe's error stays in Err for the caller.
    ''' </summary>
    Private Function ModifyFielldType(cn As OleDbConnection, tableName As String, FieldName As String, fieldType As String) As Boolean
        On Error Resume Next
        Dim strQuery As String

        Dim cmd As New OleDbCommand
        strQuery = "SELECT " & FieldName & " FROM " & tableName & " WHERE 1=2"
        cmd = New OleDbCommand(strQuery, cn)
        Dim rdr As OleDbDataReader = cmd.ExecuteReader
        rdr.Read()
        rdr.Close()
        If Err.Number = 0 Then
            strQuery = "ALTER TABLE " & tableName & " ALTER Column " & FieldName & " " & fieldType
            cmd = New OleDbCommand(strQuery, cn)
            cmd.ExecuteNonQuery()

            If Err.Number <> 0 Then
                ModifyFielldType = False
                setErrorOut(Err.Description)
                Err.Clear()
            Else
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Drops the named constraint from childTable. A failure is written to RtbMessage with its
    ''' error number and description and is not raised.
    ''' </summary>
    Private Sub DeleteRelation(childTable As String, cn As OleDbConnection, Optional constraintName As String = "")
        Try
            Dim strSql As String = "ALTER TABLE " & childTable & " DROP CONSTRAINT " & constraintName
            ExecuteSqlQuery(strSql, cn)
        Catch ex As Exception
            setErrorOut(CStr(Err.Number & "Relation Not Deleted - " & childTable & " " & Err.Description))
        End Try
    End Sub

    ''' <summary>
    ''' The default index name is IX_ + table + _ + field, so Students and AdmissionNo give
    ''' IX_Students_AdmissionNo. The index created here is not unique, whatever the command variable
    ''' is called.
    ''' </summary>
    Public Sub createIndex(tableName As String, FieldName As String, conVal As OleDbConnection, Optional indexname As String = "")
        On Error Resume Next
        Dim indexCreateQry As String
        Dim strIndexname As String

        If indexname = String.Empty Then
            strIndexname = "IX_" & tableName & "_" & FieldName
        Else
            strIndexname = indexname
        End If
        indexCreateQry = "CREATE INDEX " & strIndexname & " ON " & tableName & " ( " & FieldName & " )"

        Dim uniqueIndex As New OleDbCommand(indexCreateQry, conVal)
        uniqueIndex.ExecuteNonQuery()
        ' Only this one error number is cleared; any other error stays in Err for the caller to
        ' check.
        If Err.Number = -2147217900 Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Builds one unique index over all given fields, named IX_ + table, so every call for the same
    ''' table uses the same index name. Fields are joined with commas and the trailing comma is
    ''' trimmed: A and B give A,B, and then A,B.
    ''' </summary>
    Public Sub createUniqueIndex(tableName As String, conVal As OleDbConnection, ParamArray FieldName() As String)
        On Error Resume Next
        Dim indexCreateQry As String
        Dim strIndexname As String
        Dim indexFields As String = String.Empty

        strIndexname = "IX_" & tableName
        For Each field In FieldName
            indexFields = indexFields & field & ","
        Next
        indexFields = indexFields.TrimEnd(","c)
        indexCreateQry = "CREATE UNIQUE INDEX " & strIndexname & " ON " & tableName & " ( " & indexFields & " )"
        Dim uniqueIndex As New OleDbCommand(indexCreateQry, conVal)
        uniqueIndex.ExecuteNonQuery()

        ' As in createIndex, only this error number is cleared, and other errors remain in Err.
        If Err.Number = -2147217900 Then
            Err.Clear()
        End If
    End Sub

End Class
