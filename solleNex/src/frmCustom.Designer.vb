<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustom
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCustom))
        Me.lstCustom = New System.Windows.Forms.ListView()
        Me.btnCustomOK = New System.Windows.Forms.Button()
        Me.btnCustomCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lstCustom
        '
        Me.lstCustom.HideSelection = False
        Me.lstCustom.Location = New System.Drawing.Point(11, 4)
        Me.lstCustom.Name = "lstCustom"
        Me.lstCustom.Size = New System.Drawing.Size(165, 157)
        Me.lstCustom.TabIndex = 0
        Me.lstCustom.UseCompatibleStateImageBehavior = False
        '
        'btnCustomOK
        '
        Me.btnCustomOK.BackColor = System.Drawing.Color.GhostWhite
        Me.btnCustomOK.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCustomOK.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnCustomOK.Image = CType(resources.GetObject("btnCustomOK.Image"), System.Drawing.Image)
        Me.btnCustomOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCustomOK.Location = New System.Drawing.Point(17, 166)
        Me.btnCustomOK.Name = "btnCustomOK"
        Me.btnCustomOK.Size = New System.Drawing.Size(59, 30)
        Me.btnCustomOK.TabIndex = 2
        Me.btnCustomOK.Text = "&OK"
        Me.btnCustomOK.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCustomOK.UseVisualStyleBackColor = False
        '
        'btnCustomCancel
        '
        Me.btnCustomCancel.BackColor = System.Drawing.Color.GhostWhite
        Me.btnCustomCancel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCustomCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnCustomCancel.Image = CType(resources.GetObject("btnCustomCancel.Image"), System.Drawing.Image)
        Me.btnCustomCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCustomCancel.Location = New System.Drawing.Point(80, 166)
        Me.btnCustomCancel.Name = "btnCustomCancel"
        Me.btnCustomCancel.Size = New System.Drawing.Size(77, 30)
        Me.btnCustomCancel.TabIndex = 3
        Me.btnCustomCancel.Text = "&Cancel"
        Me.btnCustomCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCustomCancel.UseVisualStyleBackColor = False
        '
        'frmCustom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(188, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(186, 200)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCustomCancel)
        Me.Controls.Add(Me.btnCustomOK)
        Me.Controls.Add(Me.lstCustom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCustom"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lstCustom As System.Windows.Forms.ListView
    Friend WithEvents btnCustomOK As System.Windows.Forms.Button
    Friend WithEvents btnCustomCancel As System.Windows.Forms.Button
End Class
