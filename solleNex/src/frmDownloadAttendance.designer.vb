<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDownloadAttendance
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDownloadAttendance))
        Me.gbSchoolDetails = New System.Windows.Forms.GroupBox()
        Me.dtpToAttendance = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpFromAttendance = New System.Windows.Forms.DateTimePicker()
        Me.lblAttendance = New System.Windows.Forms.Label()
        Me.txteSSSchoolId = New System.Windows.Forms.TextBox()
        Me.lbleSSSchoolId = New System.Windows.Forms.Label()
        Me.txtInstllationId = New System.Windows.Forms.TextBox()
        Me.lblInstallationId = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnDownload = New System.Windows.Forms.Button()
        Me.gbSchoolDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbSchoolDetails
        '
        Me.gbSchoolDetails.Controls.Add(Me.dtpToAttendance)
        Me.gbSchoolDetails.Controls.Add(Me.Label1)
        Me.gbSchoolDetails.Controls.Add(Me.dtpFromAttendance)
        Me.gbSchoolDetails.Controls.Add(Me.lblAttendance)
        Me.gbSchoolDetails.Controls.Add(Me.txteSSSchoolId)
        Me.gbSchoolDetails.Controls.Add(Me.lbleSSSchoolId)
        Me.gbSchoolDetails.Controls.Add(Me.txtInstllationId)
        Me.gbSchoolDetails.Controls.Add(Me.lblInstallationId)
        Me.gbSchoolDetails.Location = New System.Drawing.Point(0, -1)
        Me.gbSchoolDetails.Name = "gbSchoolDetails"
        Me.gbSchoolDetails.Size = New System.Drawing.Size(632, 71)
        Me.gbSchoolDetails.TabIndex = 0
        Me.gbSchoolDetails.TabStop = False
        '
        'dtpToAttendance
        '
        Me.dtpToAttendance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpToAttendance.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpToAttendance.Location = New System.Drawing.Point(501, 45)
        Me.dtpToAttendance.Name = "dtpToAttendance"
        Me.dtpToAttendance.Size = New System.Drawing.Size(124, 22)
        Me.dtpToAttendance.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(449, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(25, 16)
        Me.Label1.TabIndex = 430
        Me.Label1.Text = "To"
        '
        'dtpFromAttendance
        '
        Me.dtpFromAttendance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFromAttendance.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFromAttendance.Location = New System.Drawing.Point(501, 19)
        Me.dtpFromAttendance.Name = "dtpFromAttendance"
        Me.dtpFromAttendance.Size = New System.Drawing.Size(124, 22)
        Me.dtpFromAttendance.TabIndex = 1
        '
        'lblAttendance
        '
        Me.lblAttendance.AutoSize = True
        Me.lblAttendance.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAttendance.Location = New System.Drawing.Point(449, 20)
        Me.lblAttendance.Name = "lblAttendance"
        Me.lblAttendance.Size = New System.Drawing.Size(39, 16)
        Me.lblAttendance.TabIndex = 428
        Me.lblAttendance.Text = "From"
        '
        'txteSSSchoolId
        '
        Me.txteSSSchoolId.Enabled = False
        Me.txteSSSchoolId.Location = New System.Drawing.Point(102, 45)
        Me.txteSSSchoolId.Name = "txteSSSchoolId"
        Me.txteSSSchoolId.Size = New System.Drawing.Size(201, 20)
        Me.txteSSSchoolId.TabIndex = 0
        '
        'lbleSSSchoolId
        '
        Me.lbleSSSchoolId.AutoSize = True
        Me.lbleSSSchoolId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lbleSSSchoolId.Location = New System.Drawing.Point(6, 47)
        Me.lbleSSSchoolId.Name = "lbleSSSchoolId"
        Me.lbleSSSchoolId.Size = New System.Drawing.Size(96, 17)
        Me.lbleSSSchoolId.TabIndex = 6
        Me.lbleSSSchoolId.Text = "telviLio School Id"
        '
        'txtInstllationId
        '
        Me.txtInstllationId.Enabled = False
        Me.txtInstllationId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.txtInstllationId.Location = New System.Drawing.Point(102, 13)
        Me.txtInstllationId.Name = "txtInstllationId"
        Me.txtInstllationId.Size = New System.Drawing.Size(100, 23)
        Me.txtInstllationId.TabIndex = 0
        '
        'lblInstallationId
        '
        Me.lblInstallationId.AutoSize = True
        Me.lblInstallationId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblInstallationId.Location = New System.Drawing.Point(6, 16)
        Me.lblInstallationId.Name = "lblInstallationId"
        Me.lblInstallationId.Size = New System.Drawing.Size(90, 17)
        Me.lblInstallationId.TabIndex = 4
        Me.lblInstallationId.Text = "Installation Id"
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.GhostWhite
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(558, 73)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 30)
        Me.btnClose.TabIndex = 5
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
        Me.btnRefresh.Location = New System.Drawing.Point(468, 73)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(90, 30)
        Me.btnRefresh.TabIndex = 4
        Me.btnRefresh.Text = "&Refresh"
        Me.btnRefresh.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnRefresh.UseVisualStyleBackColor = False
        '
        'btnDownload
        '
        Me.btnDownload.BackColor = System.Drawing.Color.GhostWhite
        Me.btnDownload.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDownload.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnDownload.Image = CType(resources.GetObject("btnDownload.Image"), System.Drawing.Image)
        Me.btnDownload.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDownload.Location = New System.Drawing.Point(363, 73)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(105, 30)
        Me.btnDownload.TabIndex = 3
        Me.btnDownload.Text = "&Download"
        Me.btnDownload.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDownload.UseVisualStyleBackColor = False
        '
        'frmDownloadAttendance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(188, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(632, 102)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnDownload)
        Me.Controls.Add(Me.gbSchoolDetails)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmDownloadAttendance"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Download Attendance"
        Me.gbSchoolDetails.ResumeLayout(False)
        Me.gbSchoolDetails.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbSchoolDetails As GroupBox
    Friend WithEvents txteSSSchoolId As TextBox
    Friend WithEvents lbleSSSchoolId As Label
    Friend WithEvents txtInstllationId As TextBox
    Friend WithEvents lblInstallationId As Label
    Friend WithEvents dtpToAttendance As DateTimePicker
    Friend WithEvents Label1 As Label
    Friend WithEvents dtpFromAttendance As DateTimePicker
    Friend WithEvents lblAttendance As Label
    Friend WithEvents btnClose As Button
    Friend WithEvents btnRefresh As Button
    Friend WithEvents btnDownload As Button
End Class
