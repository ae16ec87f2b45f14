<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDownloadStudentDetails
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDownloadStudentDetails))
        Me.gbSchoolDetails = New System.Windows.Forms.GroupBox()
        Me.rbnStudentPhoto = New System.Windows.Forms.RadioButton()
        Me.rbnStudentDetails = New System.Windows.Forms.RadioButton()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.txteSSSchoolId = New System.Windows.Forms.TextBox()
        Me.btnDownload = New System.Windows.Forms.Button()
        Me.lbleSSSchoolId = New System.Windows.Forms.Label()
        Me.txtInstllationId = New System.Windows.Forms.TextBox()
        Me.lblInstallationId = New System.Windows.Forms.Label()
        Me.gbSchoolDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbSchoolDetails
        '
        Me.gbSchoolDetails.Controls.Add(Me.rbnStudentPhoto)
        Me.gbSchoolDetails.Controls.Add(Me.rbnStudentDetails)
        Me.gbSchoolDetails.Controls.Add(Me.btnClose)
        Me.gbSchoolDetails.Controls.Add(Me.txteSSSchoolId)
        Me.gbSchoolDetails.Controls.Add(Me.btnDownload)
        Me.gbSchoolDetails.Controls.Add(Me.lbleSSSchoolId)
        Me.gbSchoolDetails.Controls.Add(Me.txtInstllationId)
        Me.gbSchoolDetails.Controls.Add(Me.lblInstallationId)
        Me.gbSchoolDetails.Location = New System.Drawing.Point(4, 5)
        Me.gbSchoolDetails.Name = "gbSchoolDetails"
        Me.gbSchoolDetails.Size = New System.Drawing.Size(532, 80)
        Me.gbSchoolDetails.TabIndex = 1
        Me.gbSchoolDetails.TabStop = False
        '
        'rbnStudentPhoto
        '
        Me.rbnStudentPhoto.AutoSize = True
        Me.rbnStudentPhoto.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbnStudentPhoto.Location = New System.Drawing.Point(151, 47)
        Me.rbnStudentPhoto.Name = "rbnStudentPhoto"
        Me.rbnStudentPhoto.Size = New System.Drawing.Size(116, 21)
        Me.rbnStudentPhoto.TabIndex = 8
        Me.rbnStudentPhoto.TabStop = True
        Me.rbnStudentPhoto.Text = "Student Photo"
        Me.rbnStudentPhoto.UseVisualStyleBackColor = True
        '
        'rbnStudentDetails
        '
        Me.rbnStudentDetails.AutoSize = True
        Me.rbnStudentDetails.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbnStudentDetails.Location = New System.Drawing.Point(9, 47)
        Me.rbnStudentDetails.Name = "rbnStudentDetails"
        Me.rbnStudentDetails.Size = New System.Drawing.Size(122, 21)
        Me.rbnStudentDetails.TabIndex = 7
        Me.rbnStudentDetails.TabStop = True
        Me.rbnStudentDetails.Text = "Student Details"
        Me.rbnStudentDetails.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.GhostWhite
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(450, 40)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 30)
        Me.btnClose.TabIndex = 5
        Me.btnClose.Text = "&Close"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'txteSSSchoolId
        '
        Me.txteSSSchoolId.Enabled = False
        Me.txteSSSchoolId.Location = New System.Drawing.Point(400, 13)
        Me.txteSSSchoolId.Name = "txteSSSchoolId"
        Me.txteSSSchoolId.Size = New System.Drawing.Size(120, 20)
        Me.txteSSSchoolId.TabIndex = 0
        '
        'btnDownload
        '
        Me.btnDownload.BackColor = System.Drawing.Color.GhostWhite
        Me.btnDownload.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDownload.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnDownload.Image = CType(resources.GetObject("btnDownload.Image"), System.Drawing.Image)
        Me.btnDownload.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDownload.Location = New System.Drawing.Point(344, 40)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(105, 30)
        Me.btnDownload.TabIndex = 3
        Me.btnDownload.Text = "&Download"
        Me.btnDownload.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDownload.UseVisualStyleBackColor = False
        '
        'lbleSSSchoolId
        '
        Me.lbleSSSchoolId.AutoSize = True
        Me.lbleSSSchoolId.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lbleSSSchoolId.Location = New System.Drawing.Point(298, 16)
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
        Me.txtInstllationId.Size = New System.Drawing.Size(120, 23)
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
        'frmDownloadStudentDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(188, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(538, 87)
        Me.Controls.Add(Me.gbSchoolDetails)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmDownloadStudentDetails"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Download Student Details"
        Me.gbSchoolDetails.ResumeLayout(False)
        Me.gbSchoolDetails.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbSchoolDetails As GroupBox
    Friend WithEvents btnClose As Button
    Friend WithEvents txteSSSchoolId As TextBox
    Friend WithEvents btnDownload As Button
    Friend WithEvents lbleSSSchoolId As Label
    Friend WithEvents txtInstllationId As TextBox
    Friend WithEvents lblInstallationId As Label
    Friend WithEvents rbnStudentPhoto As RadioButton
    Friend WithEvents rbnStudentDetails As RadioButton
End Class
