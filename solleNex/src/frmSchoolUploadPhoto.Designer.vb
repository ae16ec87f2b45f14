<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSchoolUploadPhoto
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSchoolUploadPhoto))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.gpTop = New System.Windows.Forms.GroupBox()
        Me.lblInstllationId = New System.Windows.Forms.Label()
        Me.btnView = New System.Windows.Forms.Button()
        Me.txtInstllationId = New System.Windows.Forms.TextBox()
        Me.cboDivision = New System.Windows.Forms.ComboBox()
        Me.txteSSSchoolId = New System.Windows.Forms.TextBox()
        Me.lbleSSSchoolId = New System.Windows.Forms.Label()
        Me.cboCourse = New System.Windows.Forms.ComboBox()
        Me.cboSection = New System.Windows.Forms.ComboBox()
        Me.lblDivision = New System.Windows.Forms.Label()
        Me.lblCourse = New System.Windows.Forms.Label()
        Me.lblSection = New System.Windows.Forms.Label()
        Me.gpUpload = New System.Windows.Forms.GroupBox()
        Me.rbtReupload = New System.Windows.Forms.RadioButton()
        Me.rbtNewUpload = New System.Windows.Forms.RadioButton()
        Me.rbtStaffs = New System.Windows.Forms.RadioButton()
        Me.rbtGuardian = New System.Windows.Forms.RadioButton()
        Me.rbtMother = New System.Windows.Forms.RadioButton()
        Me.rbtFather = New System.Windows.Forms.RadioButton()
        Me.rbtStudents = New System.Windows.Forms.RadioButton()
        Me.dgvToeSSOnlineData = New System.Windows.Forms.DataGridView()
        Me.btnUpload = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlCustom = New System.Windows.Forms.Panel()
        Me.chkCustomSelectAll = New System.Windows.Forms.CheckBox()
        Me.btnCustomCancel = New System.Windows.Forms.Button()
        Me.btnCustomOK = New System.Windows.Forms.Button()
        Me.lstCustom = New System.Windows.Forms.ListView()
        Me.gpTop.SuspendLayout()
        Me.gpUpload.SuspendLayout()
        CType(Me.dgvToeSSOnlineData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCustom.SuspendLayout()
        Me.SuspendLayout()
        '
        'gpTop
        '
        Me.gpTop.Controls.Add(Me.lblInstllationId)
        Me.gpTop.Controls.Add(Me.btnView)
        Me.gpTop.Controls.Add(Me.txtInstllationId)
        Me.gpTop.Controls.Add(Me.cboDivision)
        Me.gpTop.Controls.Add(Me.txteSSSchoolId)
        Me.gpTop.Controls.Add(Me.lbleSSSchoolId)
        Me.gpTop.Controls.Add(Me.cboCourse)
        Me.gpTop.Controls.Add(Me.cboSection)
        Me.gpTop.Controls.Add(Me.lblDivision)
        Me.gpTop.Controls.Add(Me.lblCourse)
        Me.gpTop.Controls.Add(Me.lblSection)
        Me.gpTop.Controls.Add(Me.gpUpload)
        Me.gpTop.Controls.Add(Me.rbtStaffs)
        Me.gpTop.Controls.Add(Me.rbtGuardian)
        Me.gpTop.Controls.Add(Me.rbtMother)
        Me.gpTop.Controls.Add(Me.rbtFather)
        Me.gpTop.Controls.Add(Me.rbtStudents)
        Me.gpTop.Location = New System.Drawing.Point(2, 13)
        Me.gpTop.Margin = New System.Windows.Forms.Padding(4)
        Me.gpTop.Name = "gpTop"
        Me.gpTop.Padding = New System.Windows.Forms.Padding(4)
        Me.gpTop.Size = New System.Drawing.Size(1001, 173)
        Me.gpTop.TabIndex = 8
        Me.gpTop.TabStop = False
        '
        'lblInstllationId
        '
        Me.lblInstllationId.AutoSize = True
        Me.lblInstllationId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstllationId.Location = New System.Drawing.Point(12, 68)
        Me.lblInstllationId.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblInstllationId.Name = "lblInstllationId"
        Me.lblInstllationId.Size = New System.Drawing.Size(90, 17)
        Me.lblInstllationId.TabIndex = 0
        Me.lblInstllationId.Text = "Installation Id"
        '
        'btnView
        '
        Me.btnView.BackColor = System.Drawing.Color.GhostWhite
        Me.btnView.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnView.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnView.Image = CType(resources.GetObject("btnView.Image"), System.Drawing.Image)
        Me.btnView.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnView.Location = New System.Drawing.Point(913, 136)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(80, 30)
        Me.btnView.TabIndex = 14
        Me.btnView.Text = "&View"
        Me.btnView.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnView.UseVisualStyleBackColor = False
        '
        'txtInstllationId
        '
        Me.txtInstllationId.Enabled = False
        Me.txtInstllationId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInstllationId.Location = New System.Drawing.Point(111, 65)
        Me.txtInstllationId.Margin = New System.Windows.Forms.Padding(4)
        Me.txtInstllationId.Name = "txtInstllationId"
        Me.txtInstllationId.Size = New System.Drawing.Size(120, 23)
        Me.txtInstllationId.TabIndex = 1
        '
        'cboDivision
        '
        Me.cboDivision.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDivision.FormattingEnabled = True
        Me.cboDivision.Location = New System.Drawing.Point(711, 116)
        Me.cboDivision.Name = "cboDivision"
        Me.cboDivision.Size = New System.Drawing.Size(189, 24)
        Me.cboDivision.TabIndex = 13
        '
        'txteSSSchoolId
        '
        Me.txteSSSchoolId.Enabled = False
        Me.txteSSSchoolId.Location = New System.Drawing.Point(111, 96)
        Me.txteSSSchoolId.Margin = New System.Windows.Forms.Padding(4)
        Me.txteSSSchoolId.Name = "txteSSSchoolId"
        Me.txteSSSchoolId.Size = New System.Drawing.Size(120, 23)
        Me.txteSSSchoolId.TabIndex = 3
        '
        'lbleSSSchoolId
        '
        Me.lbleSSSchoolId.AutoSize = True
        Me.lbleSSSchoolId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbleSSSchoolId.Location = New System.Drawing.Point(12, 99)
        Me.lbleSSSchoolId.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbleSSSchoolId.Name = "lbleSSSchoolId"
        Me.lbleSSSchoolId.Size = New System.Drawing.Size(96, 17)
        Me.lbleSSSchoolId.TabIndex = 2
        Me.lbleSSSchoolId.Text = "telviLio School Id"
        '
        'cboCourse
        '
        Me.cboCourse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCourse.FormattingEnabled = True
        Me.cboCourse.Location = New System.Drawing.Point(711, 80)
        Me.cboCourse.Name = "cboCourse"
        Me.cboCourse.Size = New System.Drawing.Size(189, 24)
        Me.cboCourse.TabIndex = 12
        '
        'cboSection
        '
        Me.cboSection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSection.FormattingEnabled = True
        Me.cboSection.Location = New System.Drawing.Point(711, 44)
        Me.cboSection.Name = "cboSection"
        Me.cboSection.Size = New System.Drawing.Size(189, 24)
        Me.cboSection.TabIndex = 11
        '
        'lblDivision
        '
        Me.lblDivision.AutoSize = True
        Me.lblDivision.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDivision.Location = New System.Drawing.Point(633, 121)
        Me.lblDivision.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDivision.Name = "lblDivision"
        Me.lblDivision.Size = New System.Drawing.Size(57, 17)
        Me.lblDivision.TabIndex = 12
        Me.lblDivision.Text = "Division"
        '
        'lblCourse
        '
        Me.lblCourse.AutoSize = True
        Me.lblCourse.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCourse.Location = New System.Drawing.Point(633, 81)
        Me.lblCourse.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCourse.Name = "lblCourse"
        Me.lblCourse.Size = New System.Drawing.Size(53, 17)
        Me.lblCourse.TabIndex = 11
        Me.lblCourse.Text = "Course"
        '
        'lblSection
        '
        Me.lblSection.AutoSize = True
        Me.lblSection.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSection.Location = New System.Drawing.Point(633, 48)
        Me.lblSection.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSection.Name = "lblSection"
        Me.lblSection.Size = New System.Drawing.Size(55, 17)
        Me.lblSection.TabIndex = 10
        Me.lblSection.Text = "Section"
        '
        'gpUpload
        '
        Me.gpUpload.Controls.Add(Me.rbtReupload)
        Me.gpUpload.Controls.Add(Me.rbtNewUpload)
        Me.gpUpload.Location = New System.Drawing.Point(424, 36)
        Me.gpUpload.Margin = New System.Windows.Forms.Padding(4)
        Me.gpUpload.Name = "gpUpload"
        Me.gpUpload.Padding = New System.Windows.Forms.Padding(4)
        Me.gpUpload.Size = New System.Drawing.Size(142, 103)
        Me.gpUpload.TabIndex = 21
        Me.gpUpload.TabStop = False
        '
        'rbtReupload
        '
        Me.rbtReupload.AutoSize = True
        Me.rbtReupload.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtReupload.Location = New System.Drawing.Point(29, 60)
        Me.rbtReupload.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtReupload.Name = "rbtReupload"
        Me.rbtReupload.Size = New System.Drawing.Size(87, 21)
        Me.rbtReupload.TabIndex = 10
        Me.rbtReupload.TabStop = True
        Me.rbtReupload.Text = "Reupload"
        Me.rbtReupload.UseVisualStyleBackColor = True
        '
        'rbtNewUpload
        '
        Me.rbtNewUpload.AutoSize = True
        Me.rbtNewUpload.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtNewUpload.Location = New System.Drawing.Point(29, 22)
        Me.rbtNewUpload.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtNewUpload.Name = "rbtNewUpload"
        Me.rbtNewUpload.Size = New System.Drawing.Size(102, 21)
        Me.rbtNewUpload.TabIndex = 9
        Me.rbtNewUpload.TabStop = True
        Me.rbtNewUpload.Text = "New Upload"
        Me.rbtNewUpload.UseVisualStyleBackColor = True
        '
        'rbtStaffs
        '
        Me.rbtStaffs.AutoSize = True
        Me.rbtStaffs.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtStaffs.Location = New System.Drawing.Point(293, 139)
        Me.rbtStaffs.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtStaffs.Name = "rbtStaffs"
        Me.rbtStaffs.Size = New System.Drawing.Size(55, 21)
        Me.rbtStaffs.TabIndex = 8
        Me.rbtStaffs.TabStop = True
        Me.rbtStaffs.Text = "Staff"
        Me.rbtStaffs.UseVisualStyleBackColor = True
        '
        'rbtGuardian
        '
        Me.rbtGuardian.AutoSize = True
        Me.rbtGuardian.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtGuardian.Location = New System.Drawing.Point(293, 110)
        Me.rbtGuardian.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtGuardian.Name = "rbtGuardian"
        Me.rbtGuardian.Size = New System.Drawing.Size(85, 21)
        Me.rbtGuardian.TabIndex = 7
        Me.rbtGuardian.TabStop = True
        Me.rbtGuardian.Text = "Guardian"
        Me.rbtGuardian.UseVisualStyleBackColor = True
        '
        'rbtMother
        '
        Me.rbtMother.AutoSize = True
        Me.rbtMother.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtMother.Location = New System.Drawing.Point(293, 80)
        Me.rbtMother.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtMother.Name = "rbtMother"
        Me.rbtMother.Size = New System.Drawing.Size(70, 21)
        Me.rbtMother.TabIndex = 6
        Me.rbtMother.TabStop = True
        Me.rbtMother.Text = "Mother"
        Me.rbtMother.UseVisualStyleBackColor = True
        '
        'rbtFather
        '
        Me.rbtFather.AutoSize = True
        Me.rbtFather.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtFather.Location = New System.Drawing.Point(293, 50)
        Me.rbtFather.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtFather.Name = "rbtFather"
        Me.rbtFather.Size = New System.Drawing.Size(67, 21)
        Me.rbtFather.TabIndex = 5
        Me.rbtFather.TabStop = True
        Me.rbtFather.Text = "Father"
        Me.rbtFather.UseVisualStyleBackColor = True
        '
        'rbtStudents
        '
        Me.rbtStudents.AutoSize = True
        Me.rbtStudents.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtStudents.Location = New System.Drawing.Point(293, 21)
        Me.rbtStudents.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtStudents.Name = "rbtStudents"
        Me.rbtStudents.Size = New System.Drawing.Size(75, 21)
        Me.rbtStudents.TabIndex = 4
        Me.rbtStudents.TabStop = True
        Me.rbtStudents.Text = "Student"
        Me.rbtStudents.UseVisualStyleBackColor = True
        '
        'dgvToeSSOnlineData
        '
        Me.dgvToeSSOnlineData.AllowUserToAddRows = False
        Me.dgvToeSSOnlineData.AllowUserToDeleteRows = False
        Me.dgvToeSSOnlineData.AllowUserToResizeColumns = False
        Me.dgvToeSSOnlineData.AllowUserToResizeRows = False
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.dgvToeSSOnlineData.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvToeSSOnlineData.BackgroundColor = System.Drawing.Color.White
        Me.dgvToeSSOnlineData.ColumnHeadersHeight = 25
        Me.dgvToeSSOnlineData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvToeSSOnlineData.GridColor = System.Drawing.SystemColors.ButtonFace
        Me.dgvToeSSOnlineData.Location = New System.Drawing.Point(2, 193)
        Me.dgvToeSSOnlineData.Name = "dgvToeSSOnlineData"
        Me.dgvToeSSOnlineData.RowHeadersVisible = False
        Me.dgvToeSSOnlineData.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvToeSSOnlineData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvToeSSOnlineData.Size = New System.Drawing.Size(1001, 349)
        Me.dgvToeSSOnlineData.TabIndex = 20
        '
        'btnUpload
        '
        Me.btnUpload.BackColor = System.Drawing.Color.GhostWhite
        Me.btnUpload.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUpload.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnUpload.Image = CType(resources.GetObject("btnUpload.Image"), System.Drawing.Image)
        Me.btnUpload.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnUpload.Location = New System.Drawing.Point(743, 548)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(88, 30)
        Me.btnUpload.TabIndex = 15
        Me.btnUpload.Text = "&Upload"
        Me.btnUpload.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnUpload.UseVisualStyleBackColor = False
        '
        'btnRefresh
        '
        Me.btnRefresh.BackColor = System.Drawing.Color.GhostWhite
        Me.btnRefresh.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRefresh.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRefresh.Location = New System.Drawing.Point(834, 548)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(90, 30)
        Me.btnRefresh.TabIndex = 16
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
        Me.btnClose.Location = New System.Drawing.Point(927, 548)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 30)
        Me.btnClose.TabIndex = 17
        Me.btnClose.Text = "&Close"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'pnlCustom
        '
        Me.pnlCustom.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.pnlCustom.Controls.Add(Me.chkCustomSelectAll)
        Me.pnlCustom.Controls.Add(Me.btnCustomCancel)
        Me.pnlCustom.Controls.Add(Me.btnCustomOK)
        Me.pnlCustom.Controls.Add(Me.lstCustom)
        Me.pnlCustom.Location = New System.Drawing.Point(415, 217)
        Me.pnlCustom.Name = "pnlCustom"
        Me.pnlCustom.Size = New System.Drawing.Size(174, 211)
        Me.pnlCustom.TabIndex = 425
        '
        'chkCustomSelectAll
        '
        Me.chkCustomSelectAll.AutoSize = True
        Me.chkCustomSelectAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCustomSelectAll.Location = New System.Drawing.Point(6, 157)
        Me.chkCustomSelectAll.Name = "chkCustomSelectAll"
        Me.chkCustomSelectAll.Size = New System.Drawing.Size(83, 20)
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
        Me.btnCustomCancel.Location = New System.Drawing.Point(92, 180)
        Me.btnCustomCancel.Name = "btnCustomCancel"
        Me.btnCustomCancel.Size = New System.Drawing.Size(70, 25)
        Me.btnCustomCancel.TabIndex = 3
        Me.btnCustomCancel.Text = "Ca&ncel"
        Me.btnCustomCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCustomCancel.UseVisualStyleBackColor = False
        '
        'btnCustomOK
        '
        Me.btnCustomOK.BackColor = System.Drawing.Color.GhostWhite
        Me.btnCustomOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCustomOK.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnCustomOK.Image = CType(resources.GetObject("btnCustomOK.Image"), System.Drawing.Image)
        Me.btnCustomOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCustomOK.Location = New System.Drawing.Point(35, 180)
        Me.btnCustomOK.Name = "btnCustomOK"
        Me.btnCustomOK.Size = New System.Drawing.Size(55, 25)
        Me.btnCustomOK.TabIndex = 2
        Me.btnCustomOK.Text = "&OK"
        Me.btnCustomOK.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCustomOK.UseVisualStyleBackColor = False
        '
        'lstCustom
        '
        Me.lstCustom.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstCustom.HideSelection = False
        Me.lstCustom.Location = New System.Drawing.Point(-1, -2)
        Me.lstCustom.Name = "lstCustom"
        Me.lstCustom.Size = New System.Drawing.Size(175, 157)
        Me.lstCustom.TabIndex = 0
        Me.lstCustom.UseCompatibleStateImageBehavior = False
        Me.lstCustom.View = System.Windows.Forms.View.Details
        '
        'frmSchoolUploadPhoto
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(188, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1004, 577)
        Me.Controls.Add(Me.pnlCustom)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnUpload)
        Me.Controls.Add(Me.dgvToeSSOnlineData)
        Me.Controls.Add(Me.gpTop)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmSchoolUploadPhoto"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Upload Photo"
        Me.gpTop.ResumeLayout(False)
        Me.gpTop.PerformLayout()
        Me.gpUpload.ResumeLayout(False)
        Me.gpUpload.PerformLayout()
        CType(Me.dgvToeSSOnlineData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCustom.ResumeLayout(False)
        Me.pnlCustom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gpTop As System.Windows.Forms.GroupBox
    Friend WithEvents txteSSSchoolId As System.Windows.Forms.TextBox
    Friend WithEvents lbleSSSchoolId As System.Windows.Forms.Label
    Friend WithEvents txtInstllationId As System.Windows.Forms.TextBox
    Friend WithEvents lblInstllationId As System.Windows.Forms.Label
    Friend WithEvents rbtStaffs As System.Windows.Forms.RadioButton
    Friend WithEvents rbtGuardian As System.Windows.Forms.RadioButton
    Friend WithEvents rbtMother As System.Windows.Forms.RadioButton
    Friend WithEvents rbtFather As System.Windows.Forms.RadioButton
    Friend WithEvents rbtStudents As System.Windows.Forms.RadioButton
    Friend WithEvents gpUpload As System.Windows.Forms.GroupBox
    Friend WithEvents rbtReupload As System.Windows.Forms.RadioButton
    Friend WithEvents rbtNewUpload As System.Windows.Forms.RadioButton
    Friend WithEvents lblDivision As System.Windows.Forms.Label
    Friend WithEvents lblCourse As System.Windows.Forms.Label
    Friend WithEvents lblSection As System.Windows.Forms.Label
    Friend WithEvents cboDivision As System.Windows.Forms.ComboBox
    Friend WithEvents cboCourse As System.Windows.Forms.ComboBox
    Friend WithEvents cboSection As System.Windows.Forms.ComboBox
    Friend WithEvents btnView As System.Windows.Forms.Button
    Friend WithEvents dgvToeSSOnlineData As System.Windows.Forms.DataGridView
    Friend WithEvents btnUpload As System.Windows.Forms.Button
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents pnlCustom As System.Windows.Forms.Panel
    Friend WithEvents chkCustomSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents btnCustomCancel As System.Windows.Forms.Button
    Friend WithEvents btnCustomOK As System.Windows.Forms.Button
    Friend WithEvents lstCustom As System.Windows.Forms.ListView
End Class
