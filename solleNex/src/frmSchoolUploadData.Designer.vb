Partial Public Class frmSchoolUploadData
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSchoolUploadData))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.gbTop = New System.Windows.Forms.GroupBox()
        Me.cboDivision = New System.Windows.Forms.ComboBox()
        Me.cboCourse = New System.Windows.Forms.ComboBox()
        Me.rbtSiblings = New System.Windows.Forms.RadioButton()
        Me.btnView = New System.Windows.Forms.Button()
        Me.rbtStaffs = New System.Windows.Forms.RadioButton()
        Me.lblDivision = New System.Windows.Forms.Label()
        Me.lblCourse = New System.Windows.Forms.Label()
        Me.cboSection = New System.Windows.Forms.ComboBox()
        Me.lblSection = New System.Windows.Forms.Label()
        Me.gbUpload = New System.Windows.Forms.GroupBox()
        Me.rbtReupload = New System.Windows.Forms.RadioButton()
        Me.rbtNewUpload = New System.Windows.Forms.RadioButton()
        Me.rbtStudents = New System.Windows.Forms.RadioButton()
        Me.rbtMasters = New System.Windows.Forms.RadioButton()
        Me.txteSSSchoolId = New System.Windows.Forms.TextBox()
        Me.lbleSSSchoolId = New System.Windows.Forms.Label()
        Me.txtInstllationId = New System.Windows.Forms.TextBox()
        Me.lblInstallationId = New System.Windows.Forms.Label()
        Me.pnlCustom = New System.Windows.Forms.Panel()
        Me.chkCustomSelectAll = New System.Windows.Forms.CheckBox()
        Me.btnCustomCancel = New System.Windows.Forms.Button()
        Me.btnCustomOK = New System.Windows.Forms.Button()
        Me.lstCustom = New System.Windows.Forms.ListView()
        Me.dgvToeSSOnlineData = New System.Windows.Forms.DataGridView()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnUpload = New System.Windows.Forms.Button()
        Me.gbTop.SuspendLayout()
        Me.gbUpload.SuspendLayout()
        Me.pnlCustom.SuspendLayout()
        CType(Me.dgvToeSSOnlineData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbTop
        '
        Me.gbTop.Controls.Add(Me.cboDivision)
        Me.gbTop.Controls.Add(Me.cboCourse)
        Me.gbTop.Controls.Add(Me.rbtSiblings)
        Me.gbTop.Controls.Add(Me.btnView)
        Me.gbTop.Controls.Add(Me.rbtStaffs)
        Me.gbTop.Controls.Add(Me.lblDivision)
        Me.gbTop.Controls.Add(Me.lblCourse)
        Me.gbTop.Controls.Add(Me.cboSection)
        Me.gbTop.Controls.Add(Me.lblSection)
        Me.gbTop.Controls.Add(Me.gbUpload)
        Me.gbTop.Controls.Add(Me.rbtStudents)
        Me.gbTop.Controls.Add(Me.rbtMasters)
        Me.gbTop.Controls.Add(Me.txteSSSchoolId)
        Me.gbTop.Controls.Add(Me.lbleSSSchoolId)
        Me.gbTop.Controls.Add(Me.txtInstllationId)
        Me.gbTop.Controls.Add(Me.lblInstallationId)
        Me.gbTop.Location = New System.Drawing.Point(2, 3)
        Me.gbTop.Name = "gbTop"
        Me.gbTop.Size = New System.Drawing.Size(923, 133)
        Me.gbTop.TabIndex = 1
        Me.gbTop.TabStop = False
        '
        'cboDivision
        '
        Me.cboDivision.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDivision.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.cboDivision.FormattingEnabled = True
        Me.cboDivision.Location = New System.Drawing.Point(607, 89)
        Me.cboDivision.Name = "cboDivision"
        Me.cboDivision.Size = New System.Drawing.Size(202, 24)
        Me.cboDivision.TabIndex = 12
        '
        'cboCourse
        '
        Me.cboCourse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCourse.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.cboCourse.FormattingEnabled = True
        Me.cboCourse.Location = New System.Drawing.Point(607, 58)
        Me.cboCourse.Name = "cboCourse"
        Me.cboCourse.Size = New System.Drawing.Size(202, 24)
        Me.cboCourse.TabIndex = 11
        '
        'rbtSiblings
        '
        Me.rbtSiblings.AutoSize = True
        Me.rbtSiblings.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.rbtSiblings.Location = New System.Drawing.Point(275, 102)
        Me.rbtSiblings.Name = "rbtSiblings"
        Me.rbtSiblings.Size = New System.Drawing.Size(75, 21)
        Me.rbtSiblings.TabIndex = 7
        Me.rbtSiblings.TabStop = True
        Me.rbtSiblings.Text = "Siblings"
        Me.rbtSiblings.UseVisualStyleBackColor = True
        '
        'btnView
        '
        Me.btnView.BackColor = System.Drawing.Color.GhostWhite
        Me.btnView.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnView.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnView.Image = CType(resources.GetObject("btnView.Image"), System.Drawing.Image)
        Me.btnView.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnView.Location = New System.Drawing.Point(832, 76)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(80, 30)
        Me.btnView.TabIndex = 13
        Me.btnView.Text = "&View"
        Me.btnView.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnView.UseVisualStyleBackColor = False
        '
        'rbtStaffs
        '
        Me.rbtStaffs.AutoSize = True
        Me.rbtStaffs.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.rbtStaffs.Location = New System.Drawing.Point(275, 73)
        Me.rbtStaffs.Name = "rbtStaffs"
        Me.rbtStaffs.Size = New System.Drawing.Size(62, 21)
        Me.rbtStaffs.TabIndex = 6
        Me.rbtStaffs.TabStop = True
        Me.rbtStaffs.Text = "Staffs"
        Me.rbtStaffs.UseVisualStyleBackColor = True
        '
        'lblDivision
        '
        Me.lblDivision.AutoSize = True
        Me.lblDivision.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblDivision.Location = New System.Drawing.Point(539, 90)
        Me.lblDivision.Name = "lblDivision"
        Me.lblDivision.Size = New System.Drawing.Size(57, 17)
        Me.lblDivision.TabIndex = 11
        Me.lblDivision.Text = "Division"
        '
        'lblCourse
        '
        Me.lblCourse.AutoSize = True
        Me.lblCourse.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblCourse.Location = New System.Drawing.Point(539, 61)
        Me.lblCourse.Name = "lblCourse"
        Me.lblCourse.Size = New System.Drawing.Size(53, 17)
        Me.lblCourse.TabIndex = 9
        Me.lblCourse.Text = "Course"
        '
        'cboSection
        '
        Me.cboSection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSection.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.cboSection.FormattingEnabled = True
        Me.cboSection.Items.AddRange(New Object() {"All"})
        Me.cboSection.Location = New System.Drawing.Point(607, 28)
        Me.cboSection.Name = "cboSection"
        Me.cboSection.Size = New System.Drawing.Size(202, 24)
        Me.cboSection.TabIndex = 10
        '
        'lblSection
        '
        Me.lblSection.AutoSize = True
        Me.lblSection.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblSection.Location = New System.Drawing.Point(539, 32)
        Me.lblSection.Name = "lblSection"
        Me.lblSection.Size = New System.Drawing.Size(55, 17)
        Me.lblSection.TabIndex = 7
        Me.lblSection.Text = "Section"
        '
        'gbUpload
        '
        Me.gbUpload.Controls.Add(Me.rbtReupload)
        Me.gbUpload.Controls.Add(Me.rbtNewUpload)
        Me.gbUpload.Location = New System.Drawing.Point(384, 25)
        Me.gbUpload.Name = "gbUpload"
        Me.gbUpload.Size = New System.Drawing.Size(127, 86)
        Me.gbUpload.TabIndex = 6
        Me.gbUpload.TabStop = False
        '
        'rbtReupload
        '
        Me.rbtReupload.AutoSize = True
        Me.rbtReupload.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.rbtReupload.Location = New System.Drawing.Point(19, 57)
        Me.rbtReupload.Name = "rbtReupload"
        Me.rbtReupload.Size = New System.Drawing.Size(87, 21)
        Me.rbtReupload.TabIndex = 9
        Me.rbtReupload.TabStop = True
        Me.rbtReupload.Text = "Reupload"
        Me.rbtReupload.UseVisualStyleBackColor = True
        '
        'rbtNewUpload
        '
        Me.rbtNewUpload.AutoSize = True
        Me.rbtNewUpload.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.rbtNewUpload.Location = New System.Drawing.Point(19, 19)
        Me.rbtNewUpload.Name = "rbtNewUpload"
        Me.rbtNewUpload.Size = New System.Drawing.Size(102, 21)
        Me.rbtNewUpload.TabIndex = 8
        Me.rbtNewUpload.TabStop = True
        Me.rbtNewUpload.Text = "New Upload"
        Me.rbtNewUpload.UseVisualStyleBackColor = True
        '
        'rbtStudents
        '
        Me.rbtStudents.AutoSize = True
        Me.rbtStudents.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.rbtStudents.Location = New System.Drawing.Point(275, 44)
        Me.rbtStudents.Name = "rbtStudents"
        Me.rbtStudents.Size = New System.Drawing.Size(82, 21)
        Me.rbtStudents.TabIndex = 5
        Me.rbtStudents.TabStop = True
        Me.rbtStudents.Text = "Students"
        Me.rbtStudents.UseVisualStyleBackColor = True
        '
        'rbtMasters
        '
        Me.rbtMasters.AutoSize = True
        Me.rbtMasters.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.rbtMasters.Location = New System.Drawing.Point(275, 15)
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
        Me.txteSSSchoolId.Location = New System.Drawing.Point(110, 75)
        Me.txteSSSchoolId.Name = "txteSSSchoolId"
        Me.txteSSSchoolId.Size = New System.Drawing.Size(120, 20)
        Me.txteSSSchoolId.TabIndex = 3
        '
        'lbleSSSchoolId
        '
        Me.lbleSSSchoolId.AutoSize = True
        Me.lbleSSSchoolId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lbleSSSchoolId.Location = New System.Drawing.Point(9, 77)
        Me.lbleSSSchoolId.Name = "lbleSSSchoolId"
        Me.lbleSSSchoolId.Size = New System.Drawing.Size(96, 17)
        Me.lbleSSSchoolId.TabIndex = 2
        Me.lbleSSSchoolId.Text = "telviLio School Id"
        '
        'txtInstllationId
        '
        Me.txtInstllationId.Enabled = False
        Me.txtInstllationId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.txtInstllationId.Location = New System.Drawing.Point(110, 43)
        Me.txtInstllationId.Name = "txtInstllationId"
        Me.txtInstllationId.Size = New System.Drawing.Size(120, 23)
        Me.txtInstllationId.TabIndex = 1
        '
        'lblInstallationId
        '
        Me.lblInstallationId.AutoSize = True
        Me.lblInstallationId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblInstallationId.Location = New System.Drawing.Point(9, 46)
        Me.lblInstallationId.Name = "lblInstallationId"
        Me.lblInstallationId.Size = New System.Drawing.Size(90, 17)
        Me.lblInstallationId.TabIndex = 0
        Me.lblInstallationId.Text = "Installation Id"
        '
        'pnlCustom
        '
        Me.pnlCustom.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.pnlCustom.Controls.Add(Me.chkCustomSelectAll)
        Me.pnlCustom.Controls.Add(Me.btnCustomCancel)
        Me.pnlCustom.Controls.Add(Me.btnCustomOK)
        Me.pnlCustom.Controls.Add(Me.lstCustom)
        Me.pnlCustom.Location = New System.Drawing.Point(388, 228)
        Me.pnlCustom.Name = "pnlCustom"
        Me.pnlCustom.Size = New System.Drawing.Size(202, 211)
        Me.pnlCustom.TabIndex = 424
        '
        'chkCustomSelectAll
        '
        Me.chkCustomSelectAll.AutoSize = True
        Me.chkCustomSelectAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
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
        Me.btnCustomCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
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
        Me.btnCustomOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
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
        Me.lstCustom.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.lstCustom.HideSelection = False
        Me.lstCustom.Location = New System.Drawing.Point(-1, -2)
        Me.lstCustom.Name = "lstCustom"
        Me.lstCustom.Size = New System.Drawing.Size(202, 157)
        Me.lstCustom.TabIndex = 0
        Me.lstCustom.UseCompatibleStateImageBehavior = False
        Me.lstCustom.View = System.Windows.Forms.View.Details
        '
        'dgvToeSSOnlineData
        '
        Me.dgvToeSSOnlineData.AllowUserToAddRows = False
        Me.dgvToeSSOnlineData.AllowUserToDeleteRows = False
        Me.dgvToeSSOnlineData.AllowUserToResizeColumns = False
        Me.dgvToeSSOnlineData.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.dgvToeSSOnlineData.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvToeSSOnlineData.BackgroundColor = System.Drawing.Color.White
        Me.dgvToeSSOnlineData.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvToeSSOnlineData.ColumnHeadersHeight = 25
        Me.dgvToeSSOnlineData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvToeSSOnlineData.GridColor = System.Drawing.SystemColors.ButtonFace
        Me.dgvToeSSOnlineData.Location = New System.Drawing.Point(3, 142)
        Me.dgvToeSSOnlineData.Name = "dgvToeSSOnlineData"
        Me.dgvToeSSOnlineData.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvToeSSOnlineData.RowHeadersVisible = False
        Me.dgvToeSSOnlineData.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvToeSSOnlineData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvToeSSOnlineData.Size = New System.Drawing.Size(923, 367)
        Me.dgvToeSSOnlineData.TabIndex = 20
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.GhostWhite
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnClose.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(847, 515)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 30)
        Me.btnClose.TabIndex = 16
        Me.btnClose.Text = "&Close"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnRefresh
        '
        Me.btnRefresh.BackColor = System.Drawing.Color.GhostWhite
        Me.btnRefresh.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnRefresh.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRefresh.Location = New System.Drawing.Point(753, 515)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(90, 30)
        Me.btnRefresh.TabIndex = 15
        Me.btnRefresh.Text = "&Refresh"
        Me.btnRefresh.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnRefresh.UseVisualStyleBackColor = False
        '
        'btnUpload
        '
        Me.btnUpload.BackColor = System.Drawing.Color.GhostWhite
        Me.btnUpload.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnUpload.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnUpload.Image = CType(resources.GetObject("btnUpload.Image"), System.Drawing.Image)
        Me.btnUpload.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnUpload.Location = New System.Drawing.Point(660, 515)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(88, 30)
        Me.btnUpload.TabIndex = 14
        Me.btnUpload.Text = "&Upload"
        Me.btnUpload.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnUpload.UseVisualStyleBackColor = False
        '
        'frmSchoolUploadData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(188, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(926, 548)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.pnlCustom)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnUpload)
        Me.Controls.Add(Me.dgvToeSSOnlineData)
        Me.Controls.Add(Me.gbTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmSchoolUploadData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Upload School Data"
        Me.gbTop.ResumeLayout(False)
        Me.gbTop.PerformLayout()
        Me.gbUpload.ResumeLayout(False)
        Me.gbUpload.PerformLayout()
        Me.pnlCustom.ResumeLayout(False)
        Me.pnlCustom.PerformLayout()
        CType(Me.dgvToeSSOnlineData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbTop As GroupBox
    Friend WithEvents btnView As Button
    Friend WithEvents rbtStaffs As RadioButton
    Friend WithEvents lblDivision As Label
    Friend WithEvents lblCourse As Label
    Friend WithEvents cboSection As ComboBox
    Friend WithEvents lblSection As Label
    Friend WithEvents gbUpload As GroupBox
    Friend WithEvents rbtReupload As RadioButton
    Friend WithEvents rbtNewUpload As RadioButton
    Friend WithEvents rbtStudents As RadioButton
    Friend WithEvents rbtMasters As RadioButton
    Friend WithEvents txteSSSchoolId As TextBox
    Friend WithEvents lbleSSSchoolId As Label
    Friend WithEvents txtInstllationId As TextBox
    Friend WithEvents lblInstallationId As Label
    Friend WithEvents dgvToeSSOnlineData As DataGridView
    Friend WithEvents btnClose As Button
    Friend WithEvents btnRefresh As Button
    Friend WithEvents btnUpload As Button
    Friend WithEvents rbtSiblings As RadioButton
    Friend WithEvents pnlCustom As Panel
    Friend WithEvents chkCustomSelectAll As CheckBox
    Friend WithEvents btnCustomCancel As Button
    Friend WithEvents btnCustomOK As Button
    Friend WithEvents lstCustom As ListView
    Friend WithEvents cboCourse As ComboBox
    Friend WithEvents cboDivision As ComboBox
End Class
