<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFeesUploadData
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFeesUploadData))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.cboDivision = New System.Windows.Forms.ComboBox()
        Me.cboCourse = New System.Windows.Forms.ComboBox()
        Me.btnView = New System.Windows.Forms.Button()
        Me.lblDivision = New System.Windows.Forms.Label()
        Me.lblCourse = New System.Windows.Forms.Label()
        Me.cboSection = New System.Windows.Forms.ComboBox()
        Me.lblSection = New System.Windows.Forms.Label()
        Me.gbUpload = New System.Windows.Forms.GroupBox()
        Me.rbtReupload = New System.Windows.Forms.RadioButton()
        Me.rbtNewUpload = New System.Windows.Forms.RadioButton()
        Me.rbtBusSchedule = New System.Windows.Forms.RadioButton()
        Me.rbtFeesSchedule = New System.Windows.Forms.RadioButton()
        Me.rbtMasters = New System.Windows.Forms.RadioButton()
        Me.txteSSSchoolId = New System.Windows.Forms.TextBox()
        Me.lbleSSSchoolId = New System.Windows.Forms.Label()
        Me.txtInstllationId = New System.Windows.Forms.TextBox()
        Me.lblInstallationId = New System.Windows.Forms.Label()
        Me.gbTop = New System.Windows.Forms.GroupBox()
        Me.chkFine = New System.Windows.Forms.CheckBox()
        Me.dgvUploadData = New System.Windows.Forms.DataGridView()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnUpload = New System.Windows.Forms.Button()
        Me.chkCustomSelectAll = New System.Windows.Forms.CheckBox()
        Me.btnCustomCancel = New System.Windows.Forms.Button()
        Me.btnCustomOK = New System.Windows.Forms.Button()
        Me.lstCustom = New System.Windows.Forms.ListView()
        Me.pnlCustom = New System.Windows.Forms.Panel()
        Me.gbUpload.SuspendLayout()
        Me.gbTop.SuspendLayout()
        CType(Me.dgvUploadData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCustom.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboDivision
        '
        Me.cboDivision.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDivision.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDivision.FormattingEnabled = True
        Me.cboDivision.Location = New System.Drawing.Point(643, 77)
        Me.cboDivision.Name = "cboDivision"
        Me.cboDivision.Size = New System.Drawing.Size(202, 24)
        Me.cboDivision.TabIndex = 425
        '
        'cboCourse
        '
        Me.cboCourse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCourse.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboCourse.FormattingEnabled = True
        Me.cboCourse.Location = New System.Drawing.Point(643, 46)
        Me.cboCourse.Name = "cboCourse"
        Me.cboCourse.Size = New System.Drawing.Size(202, 24)
        Me.cboCourse.TabIndex = 19
        '
        'btnView
        '
        Me.btnView.BackColor = System.Drawing.Color.GhostWhite
        Me.btnView.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnView.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnView.Image = CType(resources.GetObject("btnView.Image"), System.Drawing.Image)
        Me.btnView.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnView.Location = New System.Drawing.Point(878, 74)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(80, 30)
        Me.btnView.TabIndex = 17
        Me.btnView.Text = "&View"
        Me.btnView.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnView.UseVisualStyleBackColor = False
        '
        'lblDivision
        '
        Me.lblDivision.AutoSize = True
        Me.lblDivision.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDivision.Location = New System.Drawing.Point(583, 78)
        Me.lblDivision.Name = "lblDivision"
        Me.lblDivision.Size = New System.Drawing.Size(57, 17)
        Me.lblDivision.TabIndex = 11
        Me.lblDivision.Text = "Division"
        '
        'lblCourse
        '
        Me.lblCourse.AutoSize = True
        Me.lblCourse.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCourse.Location = New System.Drawing.Point(583, 49)
        Me.lblCourse.Name = "lblCourse"
        Me.lblCourse.Size = New System.Drawing.Size(53, 17)
        Me.lblCourse.TabIndex = 9
        Me.lblCourse.Text = "Course"
        '
        'cboSection
        '
        Me.cboSection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSection.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboSection.FormattingEnabled = True
        Me.cboSection.Items.AddRange(New Object() {"All"})
        Me.cboSection.Location = New System.Drawing.Point(643, 16)
        Me.cboSection.Name = "cboSection"
        Me.cboSection.Size = New System.Drawing.Size(202, 24)
        Me.cboSection.TabIndex = 8
        '
        'lblSection
        '
        Me.lblSection.AutoSize = True
        Me.lblSection.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSection.Location = New System.Drawing.Point(583, 20)
        Me.lblSection.Name = "lblSection"
        Me.lblSection.Size = New System.Drawing.Size(55, 17)
        Me.lblSection.TabIndex = 7
        Me.lblSection.Text = "Section"
        '
        'gbUpload
        '
        Me.gbUpload.Controls.Add(Me.rbtReupload)
        Me.gbUpload.Controls.Add(Me.rbtNewUpload)
        Me.gbUpload.Location = New System.Drawing.Point(416, 14)
        Me.gbUpload.Name = "gbUpload"
        Me.gbUpload.Size = New System.Drawing.Size(127, 86)
        Me.gbUpload.TabIndex = 6
        Me.gbUpload.TabStop = False
        '
        'rbtReupload
        '
        Me.rbtReupload.AutoSize = True
        Me.rbtReupload.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtReupload.Location = New System.Drawing.Point(19, 57)
        Me.rbtReupload.Name = "rbtReupload"
        Me.rbtReupload.Size = New System.Drawing.Size(87, 21)
        Me.rbtReupload.TabIndex = 7
        Me.rbtReupload.TabStop = True
        Me.rbtReupload.Text = "Reupload"
        Me.rbtReupload.UseVisualStyleBackColor = True
        '
        'rbtNewUpload
        '
        Me.rbtNewUpload.AutoSize = True
        Me.rbtNewUpload.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtNewUpload.Location = New System.Drawing.Point(19, 19)
        Me.rbtNewUpload.Name = "rbtNewUpload"
        Me.rbtNewUpload.Size = New System.Drawing.Size(102, 21)
        Me.rbtNewUpload.TabIndex = 6
        Me.rbtNewUpload.TabStop = True
        Me.rbtNewUpload.Text = "New Upload"
        Me.rbtNewUpload.UseVisualStyleBackColor = True
        '
        'rbtBusSchedule
        '
        Me.rbtBusSchedule.AutoSize = True
        Me.rbtBusSchedule.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtBusSchedule.Location = New System.Drawing.Point(268, 75)
        Me.rbtBusSchedule.Name = "rbtBusSchedule"
        Me.rbtBusSchedule.Size = New System.Drawing.Size(85, 21)
        Me.rbtBusSchedule.TabIndex = 12
        Me.rbtBusSchedule.TabStop = True
        Me.rbtBusSchedule.Text = "Bus Fees"
        Me.rbtBusSchedule.UseVisualStyleBackColor = True
        '
        'rbtFeesSchedule
        '
        Me.rbtFeesSchedule.AutoSize = True
        Me.rbtFeesSchedule.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtFeesSchedule.Location = New System.Drawing.Point(268, 46)
        Me.rbtFeesSchedule.Name = "rbtFeesSchedule"
        Me.rbtFeesSchedule.Size = New System.Drawing.Size(116, 21)
        Me.rbtFeesSchedule.TabIndex = 5
        Me.rbtFeesSchedule.TabStop = True
        Me.rbtFeesSchedule.Text = "General Fees "
        Me.rbtFeesSchedule.UseVisualStyleBackColor = True
        '
        'rbtMasters
        '
        Me.rbtMasters.AutoSize = True
        Me.rbtMasters.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtMasters.Location = New System.Drawing.Point(268, 17)
        Me.rbtMasters.Name = "rbtMasters"
        Me.rbtMasters.Size = New System.Drawing.Size(76, 21)
        Me.rbtMasters.TabIndex = 4
        Me.rbtMasters.TabStop = True
        Me.rbtMasters.Text = "Masters"
        Me.rbtMasters.UseVisualStyleBackColor = True
        '
        'txteSSSchoolId
        '
        Me.txteSSSchoolId.Enabled = False
        Me.txteSSSchoolId.Location = New System.Drawing.Point(107, 63)
        Me.txteSSSchoolId.Name = "txteSSSchoolId"
        Me.txteSSSchoolId.Size = New System.Drawing.Size(120, 20)
        Me.txteSSSchoolId.TabIndex = 3
        '
        'lbleSSSchoolId
        '
        Me.lbleSSSchoolId.AutoSize = True
        Me.lbleSSSchoolId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbleSSSchoolId.Location = New System.Drawing.Point(9, 65)
        Me.lbleSSSchoolId.Name = "lbleSSSchoolId"
        Me.lbleSSSchoolId.Size = New System.Drawing.Size(96, 17)
        Me.lbleSSSchoolId.TabIndex = 2
        Me.lbleSSSchoolId.Text = "telviLio School Id"
        '
        'txtInstllationId
        '
        Me.txtInstllationId.Enabled = False
        Me.txtInstllationId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInstllationId.Location = New System.Drawing.Point(107, 31)
        Me.txtInstllationId.Name = "txtInstllationId"
        Me.txtInstllationId.Size = New System.Drawing.Size(120, 23)
        Me.txtInstllationId.TabIndex = 1
        '
        'lblInstallationId
        '
        Me.lblInstallationId.AutoSize = True
        Me.lblInstallationId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstallationId.Location = New System.Drawing.Point(9, 34)
        Me.lblInstallationId.Name = "lblInstallationId"
        Me.lblInstallationId.Size = New System.Drawing.Size(90, 17)
        Me.lblInstallationId.TabIndex = 0
        Me.lblInstallationId.Text = "Installation Id"
        '
        'gbTop
        '
        Me.gbTop.Controls.Add(Me.chkFine)
        Me.gbTop.Controls.Add(Me.cboDivision)
        Me.gbTop.Controls.Add(Me.cboCourse)
        Me.gbTop.Controls.Add(Me.btnView)
        Me.gbTop.Controls.Add(Me.rbtBusSchedule)
        Me.gbTop.Controls.Add(Me.lblDivision)
        Me.gbTop.Controls.Add(Me.lblCourse)
        Me.gbTop.Controls.Add(Me.cboSection)
        Me.gbTop.Controls.Add(Me.lblSection)
        Me.gbTop.Controls.Add(Me.gbUpload)
        Me.gbTop.Controls.Add(Me.rbtFeesSchedule)
        Me.gbTop.Controls.Add(Me.rbtMasters)
        Me.gbTop.Controls.Add(Me.txteSSSchoolId)
        Me.gbTop.Controls.Add(Me.lbleSSSchoolId)
        Me.gbTop.Controls.Add(Me.txtInstllationId)
        Me.gbTop.Controls.Add(Me.lblInstallationId)
        Me.gbTop.Location = New System.Drawing.Point(-1, 1)
        Me.gbTop.Name = "gbTop"
        Me.gbTop.Size = New System.Drawing.Size(970, 110)
        Me.gbTop.TabIndex = 2
        Me.gbTop.TabStop = False
        '
        'chkFine
        '
        Me.chkFine.AutoSize = True
        Me.chkFine.Checked = True
        Me.chkFine.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFine.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFine.Location = New System.Drawing.Point(855, 27)
        Me.chkFine.Name = "chkFine"
        Me.chkFine.Size = New System.Drawing.Size(99, 20)
        Me.chkFine.TabIndex = 426
        Me.chkFine.Text = "Include Fine"
        Me.chkFine.UseVisualStyleBackColor = True
        Me.chkFine.Visible = False
        '
        'dgvUploadData
        '
        Me.dgvUploadData.AllowUserToAddRows = False
        Me.dgvUploadData.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.dgvUploadData.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvUploadData.BackgroundColor = System.Drawing.Color.White
        Me.dgvUploadData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvUploadData.GridColor = System.Drawing.SystemColors.ButtonFace
        Me.dgvUploadData.Location = New System.Drawing.Point(-1, 115)
        Me.dgvUploadData.Name = "dgvUploadData"
        Me.dgvUploadData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvUploadData.Size = New System.Drawing.Size(970, 359)
        Me.dgvUploadData.TabIndex = 3
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.GhostWhite
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(897, 477)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 30)
        Me.btnClose.TabIndex = 426
        Me.btnClose.Text = "&Close"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnRefresh
        '
        Me.btnRefresh.BackColor = System.Drawing.Color.GhostWhite
        Me.btnRefresh.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRefresh.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRefresh.Location = New System.Drawing.Point(803, 477)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(90, 30)
        Me.btnRefresh.TabIndex = 425
        Me.btnRefresh.Text = "&Refresh"
        Me.btnRefresh.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnRefresh.UseVisualStyleBackColor = False
        '
        'btnUpload
        '
        Me.btnUpload.BackColor = System.Drawing.Color.GhostWhite
        Me.btnUpload.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUpload.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnUpload.Image = CType(resources.GetObject("btnUpload.Image"), System.Drawing.Image)
        Me.btnUpload.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnUpload.Location = New System.Drawing.Point(710, 477)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(88, 30)
        Me.btnUpload.TabIndex = 424
        Me.btnUpload.Text = "&Upload"
        Me.btnUpload.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnUpload.UseVisualStyleBackColor = False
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
        Me.btnCustomCancel.Location = New System.Drawing.Point(129, 180)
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
        Me.btnCustomOK.Location = New System.Drawing.Point(72, 180)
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
        Me.lstCustom.Size = New System.Drawing.Size(202, 157)
        Me.lstCustom.TabIndex = 0
        Me.lstCustom.UseCompatibleStateImageBehavior = False
        Me.lstCustom.View = System.Windows.Forms.View.Details
        '
        'pnlCustom
        '
        Me.pnlCustom.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.pnlCustom.Controls.Add(Me.chkCustomSelectAll)
        Me.pnlCustom.Controls.Add(Me.btnCustomCancel)
        Me.pnlCustom.Controls.Add(Me.btnCustomOK)
        Me.pnlCustom.Controls.Add(Me.lstCustom)
        Me.pnlCustom.Location = New System.Drawing.Point(219, 163)
        Me.pnlCustom.Name = "pnlCustom"
        Me.pnlCustom.Size = New System.Drawing.Size(202, 211)
        Me.pnlCustom.TabIndex = 427
        '
        'frmFeesUploadData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(188, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(970, 506)
        Me.Controls.Add(Me.pnlCustom)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnUpload)
        Me.Controls.Add(Me.dgvUploadData)
        Me.Controls.Add(Me.gbTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmFeesUploadData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Upload Fees to telviLio Online"
        Me.gbUpload.ResumeLayout(False)
        Me.gbUpload.PerformLayout()
        Me.gbTop.ResumeLayout(False)
        Me.gbTop.PerformLayout()
        CType(Me.dgvUploadData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCustom.ResumeLayout(False)
        Me.pnlCustom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cboDivision As System.Windows.Forms.ComboBox
    Friend WithEvents cboCourse As System.Windows.Forms.ComboBox
    Friend WithEvents btnView As System.Windows.Forms.Button
    Friend WithEvents lblDivision As System.Windows.Forms.Label
    Friend WithEvents lblCourse As System.Windows.Forms.Label
    Friend WithEvents cboSection As System.Windows.Forms.ComboBox
    Friend WithEvents lblSection As System.Windows.Forms.Label
    Friend WithEvents gbUpload As System.Windows.Forms.GroupBox
    Friend WithEvents rbtReupload As System.Windows.Forms.RadioButton
    Friend WithEvents rbtNewUpload As System.Windows.Forms.RadioButton
    Friend WithEvents rbtBusSchedule As System.Windows.Forms.RadioButton
    Friend WithEvents rbtFeesSchedule As System.Windows.Forms.RadioButton
    Friend WithEvents rbtMasters As System.Windows.Forms.RadioButton
    Friend WithEvents txteSSSchoolId As System.Windows.Forms.TextBox
    Friend WithEvents lbleSSSchoolId As System.Windows.Forms.Label
    Friend WithEvents txtInstllationId As System.Windows.Forms.TextBox
    Friend WithEvents lblInstallationId As System.Windows.Forms.Label
    Friend WithEvents gbTop As System.Windows.Forms.GroupBox
    Friend WithEvents chkFine As System.Windows.Forms.CheckBox
    Friend WithEvents dgvUploadData As System.Windows.Forms.DataGridView
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents btnUpload As System.Windows.Forms.Button
    Friend WithEvents chkCustomSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents btnCustomCancel As System.Windows.Forms.Button
    Friend WithEvents btnCustomOK As System.Windows.Forms.Button
    Friend WithEvents lstCustom As System.Windows.Forms.ListView
    Friend WithEvents pnlCustom As System.Windows.Forms.Panel
End Class
