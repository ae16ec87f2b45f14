Option Explicit On
Imports telviLioOnline
Imports System.Data.OleDb

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmUASDownloadMarks
    Inherits System.Windows.Forms.Form

    Dim clscustomarray As New clsCustomArray
    Dim ds As New DataSet
    Dim ctrl As ComboBox
    Dim arrayId As Array
    Dim cmbString As String
    Dim customUserId As String
    Dim customCourseId As String
    Dim chkLod As Integer
    Dim Index As Integer
    ''' <summary>
    ''' Visual Basic array bounds are inclusive, so this holds 51 integers, indexes 0 through 50.
    ''' </summary>
    Dim checkedIds(50) As Integer
    Dim chkCustomSelectAllStatus As Integer

    Dim strBaseAddress As String
    Dim strBucketName As String
    Dim strMasterKey As String
    Dim downloadFolder As String
    Dim strFileName As String
    Dim strOnlineResponse As String
    Dim strResponseStatus As String
    Dim strUploadedIds As String
    Dim strStaffIds As String

    ''' <summary>
    ''' These start as Nothing and must be assigned before any member is used on them.
    ''' </summary>
    Dim dt As DataTable
    Dim dtUploadDetails As DataTable
    ''' <summary>
    ''' Shared by update and deleteMarks. Each builds a new command on conSchool and the caller's
    ''' transaction before running it, so the value left here is whichever query ran last.
    ''' </summary>
    Dim cmd As OleDbCommand
    ''' <summary>
    ''' update reads this right after its getPercentage call and writes it into MarkInPer, so that
    ''' call must come first.
    ''' </summary>
    Dim percentage As Decimal

    ''' <summary>
    ''' Held as text and written as it is into GradeId by update's mark-based update, which replaces
    ''' any grade already written from grade points.
    ''' </summary>
    Dim gradeId As String
    Dim entryMethod As String
    Dim gradeTypeId As Integer
    ''' <summary>
    ''' Declared without As, so its type is Object.
    ''' </summary>
    Dim tmpStudMarkList
    Dim trialEntryId As Long
    ''' <summary>
    ''' deleteMarks sets this back to 0 for each student and treats 0 as no detail row found, so
    ''' nothing is deleted for that student.
    ''' </summary>
    Dim trialEntryDetId As Long
    Dim SubSubjectTrialEntryId As Long
    Dim SubSubjectTrialEntryById As Long
    Dim courseSubjectTrialId As Long
    Dim courseSubSubjectTrialId As Long
    Dim courseSubjectTrialToolId As Long
    Dim ht As New Hashtable
    Dim userName As String
    Dim userPswrd As String
    Dim subName As String
    Dim divName As String
    Dim optsubname As String
    Dim subSubjectName As String
    Dim termName As String
    Dim assessmentName As String
    Dim dtCrtCount As DataTable
    Dim dttolCount As DataTable
    Dim dttrlCount As DataTable
    Dim userId As Integer
    ''' <summary>
    ''' Paired with optionSubjectId in deleteMarks' option filter and ignored there while
    ''' optionSubjectId is 0.
    ''' </summary>
    Dim courseSubid As Integer
    Dim staffId As Long
    ''' <summary>
    ''' Every student query in deleteMarks filters on this, whichever course choice is made.
    ''' </summary>
    Dim DivisionId As Long
    Dim subjectId As Long
    Dim admissionNo As String
    Dim termId As Long
    Dim trialEntryById As Long
    Dim courseSubAssessmentId As Long
    ''' <summary>
    ''' Though it is text, deleteMarks compares it with 0 as a number, so it must hold a numeric
    ''' value or the comparison throws.
    ''' </summary>
    Dim optionSubjectId As String
    Dim subSubjectId As String
    Dim trialId As String
    Dim entryDateTime As String
    ''' <summary>
    ''' Stays Nothing until an array is assigned, so its Length cannot be read before then.
    ''' </summary>
    Dim entryDate() As String
    ''' <summary>
    ''' deleteMarks deletes nothing while this is nonzero, even when a detail row is found.
    ''' </summary>
    Dim toolId As Long
    Dim subSubjectTrialEntryDetId As Long
    Dim courseSubSubjectTrialToolId As Long
    ''' <summary>
    ''' deleteMarks uses this field as its student loop counter, while update declares its own i.
    ''' Code called inside deleteMarks' loop that changed this field would skip or repeat students.
    ''' </summary>
    Dim i As Integer
    Dim Grade As String
    Dim strIdtoUpdate As String
    Dim toolEntryDetId As Long
    Dim SubSubjectToolEntryDetId As Long
    ''' <summary>
    ''' getOverAllGrade only adds to this and update clears it for each detail row. Because it is an
    ''' Integer, any fraction in a GradePoint is rounded as the sum is stored back.
    ''' </summary>
    Dim tot As Integer = 0
    ''' <summary>
    ''' 0 means no grade was found; update writes the grade-point grade only when this is above 0.
    ''' </summary>
    Dim overAllGradeId As Long
    ''' <summary>
    ''' Comma-separated trial entry ids that update splits and puts unquoted into SQL, so each piece
    ''' must be a numeric id.
    ''' </summary>
    Dim strTrialEntryId As String
    ''' <summary>
    ''' Same form as strTrialEntryId but for sub-subject trial entries, which update handles after
    ''' all subject entries.
    ''' </summary>
    Dim strSubSubjectTrialEntryId As String

    ''' <summary>
    ''' Controls are created inside InitializeComponent, so any code added here that touches a
    ''' control must come after this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components stays Nothing when the designer has added no non-visual components, so it
            ' is checked before disposing.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form still releases its handle and child controls even
            ' if disposing the component container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUASDownloadMarks))
        Me.gbTop = New System.Windows.Forms.GroupBox()
        Me.cboTrial = New System.Windows.Forms.ComboBox()
        Me.lblTrial = New System.Windows.Forms.Label()
        Me.cboTerm = New System.Windows.Forms.ComboBox()
        Me.lblTerm = New System.Windows.Forms.Label()
        Me.cboAssessment = New System.Windows.Forms.ComboBox()
        Me.lblAssessment = New System.Windows.Forms.Label()
        Me.cboPart = New System.Windows.Forms.ComboBox()
        Me.lblPart = New System.Windows.Forms.Label()
        Me.cboCourse = New System.Windows.Forms.ComboBox()
        Me.lblCourse = New System.Windows.Forms.Label()
        Me.cboUser = New System.Windows.Forms.ComboBox()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.txteSSSchoolId = New System.Windows.Forms.TextBox()
        Me.lbleSSSchoolId = New System.Windows.Forms.Label()
        Me.txtInstllationId = New System.Windows.Forms.TextBox()
        Me.lblInstallationId = New System.Windows.Forms.Label()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnDownload = New System.Windows.Forms.Button()
        Me.pnlCustom = New System.Windows.Forms.Panel()
        Me.chkCustomSelectAll = New System.Windows.Forms.CheckBox()
        Me.btnCustomCancel = New System.Windows.Forms.Button()
        Me.pgBarMarks = New System.Windows.Forms.ProgressBar()
        Me.btnCustomOK = New System.Windows.Forms.Button()
        Me.lstCustom = New System.Windows.Forms.ListView()
        Me.lblStudPer = New System.Windows.Forms.Label()
        Me.lblStudCap = New System.Windows.Forms.Label()
        Me.lblDownload = New System.Windows.Forms.Label()
        Me.lblCompleted = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.gbTop.SuspendLayout()
        Me.pnlCustom.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbTop
        '
        Me.gbTop.Controls.Add(Me.cboTrial)
        Me.gbTop.Controls.Add(Me.lblTrial)
        Me.gbTop.Controls.Add(Me.cboTerm)
        Me.gbTop.Controls.Add(Me.lblTerm)
        Me.gbTop.Controls.Add(Me.cboAssessment)
        Me.gbTop.Controls.Add(Me.lblAssessment)
        Me.gbTop.Controls.Add(Me.cboPart)
        Me.gbTop.Controls.Add(Me.lblPart)
        Me.gbTop.Controls.Add(Me.cboCourse)
        Me.gbTop.Controls.Add(Me.lblCourse)
        Me.gbTop.Controls.Add(Me.cboUser)
        Me.gbTop.Controls.Add(Me.lblUser)
        Me.gbTop.Controls.Add(Me.txteSSSchoolId)
        Me.gbTop.Controls.Add(Me.lbleSSSchoolId)
        Me.gbTop.Controls.Add(Me.txtInstllationId)
        Me.gbTop.Controls.Add(Me.lblInstallationId)
        Me.gbTop.Location = New System.Drawing.Point(0, -3)
        Me.gbTop.Name = "gbTop"
        Me.gbTop.Size = New System.Drawing.Size(701, 204)
        Me.gbTop.TabIndex = 0
        Me.gbTop.TabStop = False
        '
        'cboTrial
        '
        Me.cboTrial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTrial.FormattingEnabled = True
        Me.cboTrial.Location = New System.Drawing.Point(449, 135)
        Me.cboTrial.Name = "cboTrial"
        Me.cboTrial.Size = New System.Drawing.Size(246, 24)
        Me.cboTrial.TabIndex = 6
        '
        'lblTrial
        '
        Me.lblTrial.AutoSize = True
        Me.lblTrial.Location = New System.Drawing.Point(327, 139)
        Me.lblTrial.Name = "lblTrial"
        Me.lblTrial.Size = New System.Drawing.Size(84, 17)
        Me.lblTrial.TabIndex = 20
        Me.lblTrial.Text = "Assessment"
        '
        'cboTerm
        '
        Me.cboTerm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTerm.FormattingEnabled = True
        Me.cboTerm.Location = New System.Drawing.Point(449, 101)
        Me.cboTerm.Name = "cboTerm"
        Me.cboTerm.Size = New System.Drawing.Size(246, 24)
        Me.cboTerm.TabIndex = 5
        '
        'lblTerm
        '
        Me.lblTerm.AutoSize = True
        Me.lblTerm.Location = New System.Drawing.Point(327, 105)
        Me.lblTerm.Name = "lblTerm"
        Me.lblTerm.Size = New System.Drawing.Size(41, 17)
        Me.lblTerm.TabIndex = 18
        Me.lblTerm.Text = "Term"
        '
        'cboAssessment
        '
        Me.cboAssessment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAssessment.FormattingEnabled = True
        Me.cboAssessment.Location = New System.Drawing.Point(449, 68)
        Me.cboAssessment.Name = "cboAssessment"
        Me.cboAssessment.Size = New System.Drawing.Size(246, 24)
        Me.cboAssessment.TabIndex = 4
        '
        'lblAssessment
        '
        Me.lblAssessment.AutoSize = True
        Me.lblAssessment.Location = New System.Drawing.Point(327, 72)
        Me.lblAssessment.Name = "lblAssessment"
        Me.lblAssessment.Size = New System.Drawing.Size(120, 17)
        Me.lblAssessment.TabIndex = 16
        Me.lblAssessment.Text = "Assessment Type"
        '
        'cboPart
        '
        Me.cboPart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPart.FormattingEnabled = True
        Me.cboPart.Location = New System.Drawing.Point(110, 135)
        Me.cboPart.Name = "cboPart"
        Me.cboPart.Size = New System.Drawing.Size(206, 24)
        Me.cboPart.TabIndex = 3
        '
        'lblPart
        '
        Me.lblPart.AutoSize = True
        Me.lblPart.Location = New System.Drawing.Point(19, 139)
        Me.lblPart.Name = "lblPart"
        Me.lblPart.Size = New System.Drawing.Size(34, 17)
        Me.lblPart.TabIndex = 14
        Me.lblPart.Text = "Part"
        '
        'cboCourse
        '
        Me.cboCourse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCourse.FormattingEnabled = True
        Me.cboCourse.Location = New System.Drawing.Point(110, 101)
        Me.cboCourse.Name = "cboCourse"
        Me.cboCourse.Size = New System.Drawing.Size(206, 24)
        Me.cboCourse.TabIndex = 2
        '
        'lblCourse
        '
        Me.lblCourse.AutoSize = True
        Me.lblCourse.Location = New System.Drawing.Point(19, 105)
        Me.lblCourse.Name = "lblCourse"
        Me.lblCourse.Size = New System.Drawing.Size(53, 17)
        Me.lblCourse.TabIndex = 12
        Me.lblCourse.Text = "Course"
        '
        'cboUser
        '
        Me.cboUser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboUser.FormattingEnabled = True
        Me.cboUser.Location = New System.Drawing.Point(110, 68)
        Me.cboUser.Name = "cboUser"
        Me.cboUser.Size = New System.Drawing.Size(206, 24)
        Me.cboUser.TabIndex = 1
        '
        'lblUser
        '
        Me.lblUser.AutoSize = True
        Me.lblUser.Location = New System.Drawing.Point(19, 72)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(38, 17)
        Me.lblUser.TabIndex = 9
        Me.lblUser.Text = "User"
        '
        'txteSSSchoolId
        '
        Me.txteSSSchoolId.Enabled = False
        Me.txteSSSchoolId.Location = New System.Drawing.Point(449, 34)
        Me.txteSSSchoolId.Name = "txteSSSchoolId"
        Me.txteSSSchoolId.Size = New System.Drawing.Size(246, 23)
        Me.txteSSSchoolId.TabIndex = 8
        '
        'lbleSSSchoolId
        '
        Me.lbleSSSchoolId.AutoSize = True
        Me.lbleSSSchoolId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbleSSSchoolId.Location = New System.Drawing.Point(327, 37)
        Me.lbleSSSchoolId.Name = "lbleSSSchoolId"
        Me.lbleSSSchoolId.Size = New System.Drawing.Size(96, 17)
        Me.lbleSSSchoolId.TabIndex = 7
        Me.lbleSSSchoolId.Text = "telviLio School Id"
        '
        'txtInstllationId
        '
        Me.txtInstllationId.Enabled = False
        Me.txtInstllationId.Location = New System.Drawing.Point(110, 34)
        Me.txtInstllationId.Name = "txtInstllationId"
        Me.txtInstllationId.Size = New System.Drawing.Size(206, 23)
        Me.txtInstllationId.TabIndex = 1
        '
        'lblInstallationId
        '
        Me.lblInstallationId.AutoSize = True
        Me.lblInstallationId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstallationId.Location = New System.Drawing.Point(19, 37)
        Me.lblInstallationId.Name = "lblInstallationId"
        Me.lblInstallationId.Size = New System.Drawing.Size(90, 17)
        Me.lblInstallationId.TabIndex = 0
        Me.lblInstallationId.Text = "Installation Id"
        '
        'btnRefresh
        '
        Me.btnRefresh.BackColor = System.Drawing.Color.GhostWhite
        Me.btnRefresh.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRefresh.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRefresh.Location = New System.Drawing.Point(530, 207)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(90, 30)
        Me.btnRefresh.TabIndex = 8
        Me.btnRefresh.Text = "&Refresh"
        Me.btnRefresh.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnRefresh.UseVisualStyleBackColor = False
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.GhostWhite
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(623, 207)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 30)
        Me.btnClose.TabIndex = 9
        Me.btnClose.Text = "&Close"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnDownload
        '
        Me.btnDownload.BackColor = System.Drawing.Color.GhostWhite
        Me.btnDownload.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDownload.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnDownload.Image = CType(resources.GetObject("btnDownload.Image"), System.Drawing.Image)
        Me.btnDownload.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDownload.Location = New System.Drawing.Point(420, 207)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(107, 30)
        Me.btnDownload.TabIndex = 7
        Me.btnDownload.Text = "&Download"
        Me.btnDownload.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDownload.UseVisualStyleBackColor = False
        '
        'pnlCustom
        '
        Me.pnlCustom.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.pnlCustom.Controls.Add(Me.chkCustomSelectAll)
        Me.pnlCustom.Controls.Add(Me.btnCustomCancel)
        Me.pnlCustom.Controls.Add(Me.pgBarMarks)
        Me.pnlCustom.Controls.Add(Me.btnCustomOK)
        Me.pnlCustom.Controls.Add(Me.lstCustom)
        Me.pnlCustom.Location = New System.Drawing.Point(120, 220)
        Me.pnlCustom.Name = "pnlCustom"
        Me.pnlCustom.Size = New System.Drawing.Size(206, 120)
        Me.pnlCustom.TabIndex = 419
        '
        'chkCustomSelectAll
        '
        Me.chkCustomSelectAll.AutoSize = True
        Me.chkCustomSelectAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCustomSelectAll.Location = New System.Drawing.Point(5, 92)
        Me.chkCustomSelectAll.Name = "chkCustomSelectAll"
        Me.chkCustomSelectAll.Size = New System.Drawing.Size(70, 17)
        Me.chkCustomSelectAll.TabIndex = 1
        Me.chkCustomSelectAll.Text = "Selec&t All"
        Me.chkCustomSelectAll.UseVisualStyleBackColor = True
        '
        'btnCustomCancel
        '
        Me.btnCustomCancel.BackColor = System.Drawing.Color.GhostWhite
        Me.btnCustomCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCustomCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnCustomCancel.Image = CType(resources.GetObject("btnCustomCancel.Image"), System.Drawing.Image)
        Me.btnCustomCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCustomCancel.Location = New System.Drawing.Point(133, 89)
        Me.btnCustomCancel.Name = "btnCustomCancel"
        Me.btnCustomCancel.Size = New System.Drawing.Size(70, 25)
        Me.btnCustomCancel.TabIndex = 3
        Me.btnCustomCancel.Text = "Ca&ncel"
        Me.btnCustomCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCustomCancel.UseVisualStyleBackColor = False
        '
        'pgBarMarks
        '
        Me.pgBarMarks.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(43, Byte), Integer))
        Me.pgBarMarks.Location = New System.Drawing.Point(22, 20)
        Me.pgBarMarks.Name = "pgBarMarks"
        Me.pgBarMarks.Size = New System.Drawing.Size(202, 10)
        Me.pgBarMarks.TabIndex = 420
        '
        'btnCustomOK
        '
        Me.btnCustomOK.BackColor = System.Drawing.Color.GhostWhite
        Me.btnCustomOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCustomOK.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnCustomOK.Image = CType(resources.GetObject("btnCustomOK.Image"), System.Drawing.Image)
        Me.btnCustomOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCustomOK.Location = New System.Drawing.Point(81, 89)
        Me.btnCustomOK.Name = "btnCustomOK"
        Me.btnCustomOK.Size = New System.Drawing.Size(51, 25)
        Me.btnCustomOK.TabIndex = 2
        Me.btnCustomOK.Text = "&OK"
        Me.btnCustomOK.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCustomOK.UseVisualStyleBackColor = False
        '
        'lstCustom
        '
        Me.lstCustom.Dock = System.Windows.Forms.DockStyle.Top
        Me.lstCustom.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstCustom.HideSelection = False
        Me.lstCustom.Location = New System.Drawing.Point(0, 0)
        Me.lstCustom.Name = "lstCustom"
        Me.lstCustom.Size = New System.Drawing.Size(206, 86)
        Me.lstCustom.TabIndex = 0
        Me.lstCustom.UseCompatibleStateImageBehavior = False
        Me.lstCustom.View = System.Windows.Forms.View.Details
        '
        'lblStudPer
        '
        Me.lblStudPer.AutoSize = True
        Me.lblStudPer.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStudPer.Location = New System.Drawing.Point(401, 240)
        Me.lblStudPer.Name = "lblStudPer"
        Me.lblStudPer.Size = New System.Drawing.Size(59, 17)
        Me.lblStudPer.TabIndex = 422
        Me.lblStudPer.Text = "Label17"
        '
        'lblStudCap
        '
        Me.lblStudCap.AutoSize = True
        Me.lblStudCap.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStudCap.Location = New System.Drawing.Point(13, 240)
        Me.lblStudCap.Name = "lblStudCap"
        Me.lblStudCap.Size = New System.Drawing.Size(46, 17)
        Me.lblStudCap.TabIndex = 421
        Me.lblStudCap.Text = "Marks"
        '
        'lblDownload
        '
        Me.lblDownload.AutoSize = True
        Me.lblDownload.Location = New System.Drawing.Point(13, 207)
        Me.lblDownload.Name = "lblDownload"
        Me.lblDownload.Size = New System.Drawing.Size(89, 17)
        Me.lblDownload.TabIndex = 423
        Me.lblDownload.Text = "Downloading"
        '
        'lblCompleted
        '
        Me.lblCompleted.AutoSize = True
        Me.lblCompleted.Location = New System.Drawing.Point(333, 221)
        Me.lblCompleted.Name = "lblCompleted"
        Me.lblCompleted.Size = New System.Drawing.Size(32, 17)
        Me.lblCompleted.TabIndex = 424
        Me.lblCompleted.Text = "100"
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(139, 201)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(83, 17)
        Me.lblName.TabIndex = 425
        Me.lblName.Text = "Please Wait"
        '
        'frmUASDownloadMarks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(188, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(700, 236)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.lblCompleted)
        Me.Controls.Add(Me.lblDownload)
        Me.Controls.Add(Me.lblStudPer)
        Me.Controls.Add(Me.lblStudCap)
        Me.Controls.Add(Me.pnlCustom)
        Me.Controls.Add(Me.btnDownload)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.gbTop)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmUASDownloadMarks"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Download Marks[UAS]"
        Me.gbTop.ResumeLayout(False)
        Me.gbTop.PerformLayout()
        Me.pnlCustom.ResumeLayout(False)
        Me.pnlCustom.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' Handlers attach through Handles clauses on these WithEvents names, so renaming a control
    ''' field means renaming those clauses too.
    ''' </summary>
    Friend WithEvents gbTop As System.Windows.Forms.GroupBox
    Friend WithEvents lblInstallationId As System.Windows.Forms.Label
    Friend WithEvents txtInstllationId As System.Windows.Forms.TextBox
    Friend WithEvents txteSSSchoolId As System.Windows.Forms.TextBox
    Friend WithEvents lbleSSSchoolId As System.Windows.Forms.Label
    Friend WithEvents cboUser As System.Windows.Forms.ComboBox
    Friend WithEvents lblUser As System.Windows.Forms.Label
    ''' <summary>
    ''' deleteMarks reads SelectedValue to choose the course filter. When the custom entry is
    ''' selected it puts Tag straight into an IN list, so Tag must then hold comma-separated course
    ''' ids.
    ''' </summary>
    Friend WithEvents cboCourse As System.Windows.Forms.ComboBox
    Friend WithEvents lblCourse As System.Windows.Forms.Label
    Friend WithEvents cboPart As System.Windows.Forms.ComboBox
    Friend WithEvents lblPart As System.Windows.Forms.Label
    Friend WithEvents cboTrial As System.Windows.Forms.ComboBox
    Friend WithEvents lblTrial As System.Windows.Forms.Label
    Friend WithEvents cboTerm As System.Windows.Forms.ComboBox
    Friend WithEvents lblTerm As System.Windows.Forms.Label
    Friend WithEvents cboAssessment As System.Windows.Forms.ComboBox
    Friend WithEvents lblAssessment As System.Windows.Forms.Label
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnDownload As System.Windows.Forms.Button
    ''' <summary>
    ''' Holds the custom list, the select-all box, its OK and Cancel buttons and the progress bar,
    ''' so hiding or moving it affects all five.
    ''' </summary>
    Friend WithEvents pnlCustom As System.Windows.Forms.Panel
    Friend WithEvents chkCustomSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents btnCustomCancel As System.Windows.Forms.Button
    Friend WithEvents btnCustomOK As System.Windows.Forms.Button
    Friend WithEvents lstCustom As System.Windows.Forms.ListView
    Friend WithEvents pgBarMarks As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStudPer As System.Windows.Forms.Label
    Friend WithEvents lblStudCap As System.Windows.Forms.Label
    Friend WithEvents lblDownload As System.Windows.Forms.Label
    Friend WithEvents lblCompleted As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
End Class
