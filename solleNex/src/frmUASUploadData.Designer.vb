<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmUASUploadData
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.gbTop = New System.Windows.Forms.GroupBox()
        Me.btnView = New System.Windows.Forms.Button()
        Me.gbUpload = New System.Windows.Forms.GroupBox()
        Me.rbtReupload = New System.Windows.Forms.RadioButton()
        Me.rbtNewUpload = New System.Windows.Forms.RadioButton()
        Me.txteSSSchoolId = New System.Windows.Forms.TextBox()
        Me.lbleSSSchoolId = New System.Windows.Forms.Label()
        Me.txtInstllationId = New System.Windows.Forms.TextBox()
        Me.lblInstallationId = New System.Windows.Forms.Label()
        Me.dgvToeSSOnlineData = New System.Windows.Forms.DataGridView()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnUpload = New System.Windows.Forms.Button()
        Me.gbTop.SuspendLayout()
        Me.gbUpload.SuspendLayout()
        CType(Me.dgvToeSSOnlineData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbTop
        '
        Me.gbTop.Controls.Add(Me.btnView)
        Me.gbTop.Controls.Add(Me.gbUpload)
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
        'btnView
        '
        Me.btnView.BackColor = System.Drawing.Color.GhostWhite
        Me.btnView.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnView.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnView.Location = New System.Drawing.Point(832, 76)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(80, 30)
        Me.btnView.TabIndex = 13
        Me.btnView.Text = "&View"
        Me.btnView.UseVisualStyleBackColor = False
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
        Me.rbtReupload.TabIndex = 9
        Me.rbtReupload.Text = "Reupload"
        '
        'rbtNewUpload
        '
        Me.rbtNewUpload.AutoSize = True
        Me.rbtNewUpload.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.rbtNewUpload.Location = New System.Drawing.Point(19, 19)
        Me.rbtNewUpload.Name = "rbtNewUpload"
        Me.rbtNewUpload.TabIndex = 8
        Me.rbtNewUpload.Text = "New Upload"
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
        Me.lblInstallationId.TabIndex = 0
        Me.lblInstallationId.Text = "Installation Id"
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
        Me.dgvToeSSOnlineData.ColumnHeadersHeight = 25
        Me.dgvToeSSOnlineData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvToeSSOnlineData.Location = New System.Drawing.Point(3, 142)
        Me.dgvToeSSOnlineData.Name = "dgvToeSSOnlineData"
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
        Me.btnClose.Location = New System.Drawing.Point(847, 515)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 30)
        Me.btnClose.TabIndex = 16
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnRefresh
        '
        Me.btnRefresh.BackColor = System.Drawing.Color.GhostWhite
        Me.btnRefresh.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnRefresh.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnRefresh.Location = New System.Drawing.Point(753, 515)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(90, 30)
        Me.btnRefresh.TabIndex = 15
        Me.btnRefresh.Text = "&Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = False
        '
        'btnUpload
        '
        Me.btnUpload.BackColor = System.Drawing.Color.GhostWhite
        Me.btnUpload.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.btnUpload.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnUpload.Location = New System.Drawing.Point(660, 515)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(88, 30)
        Me.btnUpload.TabIndex = 14
        Me.btnUpload.Text = "&Upload"
        Me.btnUpload.UseVisualStyleBackColor = False
        '
        'frmUASUploadData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(188, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(926, 548)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnUpload)
        Me.Controls.Add(Me.dgvToeSSOnlineData)
        Me.Controls.Add(Me.gbTop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmUASUploadData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Upload UAS Data"
        Me.gbTop.ResumeLayout(False)
        Me.gbTop.PerformLayout()
        Me.gbUpload.ResumeLayout(False)
        Me.gbUpload.PerformLayout()
        CType(Me.dgvToeSSOnlineData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbTop As GroupBox
    Friend WithEvents btnView As Button
    Friend WithEvents gbUpload As GroupBox
    Friend WithEvents rbtReupload As RadioButton
    Friend WithEvents rbtNewUpload As RadioButton
    Friend WithEvents txteSSSchoolId As TextBox
    Friend WithEvents lbleSSSchoolId As Label
    Friend WithEvents txtInstllationId As TextBox
    Friend WithEvents lblInstallationId As Label
    Friend WithEvents dgvToeSSOnlineData As DataGridView
    Friend WithEvents btnClose As Button
    Friend WithEvents btnRefresh As Button
    Friend WithEvents btnUpload As Button
End Class
