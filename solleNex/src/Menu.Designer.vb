<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Menu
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Menu))
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.mnuSchool = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSchoolUploadData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSchoolUploadPhoto = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSchoolDownloadAttendance = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSchoolUploadAttendance = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDownloadStudentData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFees = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFeesUploadData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDownloadFees = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUploadFeesSummary = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUAS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUASUploadData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUASUploadExams = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUASDownloadMarks = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStateTabulation = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUploadStateDtata = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUploadStateExams = New System.Windows.Forms.ToolStripMenuItem()
        Me.DownloadExamToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPatch = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.stripLoginDate = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stripApplicationVersion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stripAcademicYr = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stripAboutUs = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuStrip.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSchool, Me.mnuFees, Me.mnuUAS, Me.mnuStateTabulation, Me.ToolStripMenuItem1, Me.mnuPatch})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(632, 24)
        Me.MenuStrip.TabIndex = 5
        Me.MenuStrip.Text = "MenuStrip"
        '
        'mnuSchool
        '
        Me.mnuSchool.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSchoolUploadData, Me.mnuSchoolUploadPhoto, Me.ToolStripSeparator3, Me.mnuSchoolDownloadAttendance, Me.mnuSchoolUploadAttendance, Me.ToolStripSeparator1, Me.mnuDownloadStudentData})
        Me.mnuSchool.ImageTransparentColor = System.Drawing.SystemColors.ActiveBorder
        Me.mnuSchool.Name = "mnuSchool"
        Me.mnuSchool.Size = New System.Drawing.Size(60, 20)
        Me.mnuSchool.Text = "&Student"
        '
        'mnuSchoolUploadData
        '
        Me.mnuSchoolUploadData.ImageTransparentColor = System.Drawing.Color.Black
        Me.mnuSchoolUploadData.Name = "mnuSchoolUploadData"
        Me.mnuSchoolUploadData.ShowShortcutKeys = False
        Me.mnuSchoolUploadData.Size = New System.Drawing.Size(223, 22)
        Me.mnuSchoolUploadData.Text = "Upload &Data"
        '
        'mnuSchoolUploadPhoto
        '
        Me.mnuSchoolUploadPhoto.ImageTransparentColor = System.Drawing.Color.Black
        Me.mnuSchoolUploadPhoto.Name = "mnuSchoolUploadPhoto"
        Me.mnuSchoolUploadPhoto.ShowShortcutKeys = False
        Me.mnuSchoolUploadPhoto.Size = New System.Drawing.Size(223, 22)
        Me.mnuSchoolUploadPhoto.Text = "Upload &Photo"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(220, 6)
        '
        'mnuSchoolDownloadAttendance
        '
        Me.mnuSchoolDownloadAttendance.Name = "mnuSchoolDownloadAttendance"
        Me.mnuSchoolDownloadAttendance.ShowShortcutKeys = False
        Me.mnuSchoolDownloadAttendance.Size = New System.Drawing.Size(223, 22)
        Me.mnuSchoolDownloadAttendance.Text = "Download A&ttendance"
        '
        'mnuSchoolUploadAttendance
        '
        Me.mnuSchoolUploadAttendance.ImageTransparentColor = System.Drawing.Color.Black
        Me.mnuSchoolUploadAttendance.Name = "mnuSchoolUploadAttendance"
        Me.mnuSchoolUploadAttendance.ShowShortcutKeys = False
        Me.mnuSchoolUploadAttendance.Size = New System.Drawing.Size(223, 22)
        Me.mnuSchoolUploadAttendance.Text = "Upload &Attendance Summary"
        '
        'mnuDownloadStudentData
        '
        Me.mnuDownloadStudentData.Name = "mnuDownloadStudentData"
        Me.mnuDownloadStudentData.Size = New System.Drawing.Size(223, 22)
        Me.mnuDownloadStudentData.Text = "Download Student Details"
        '
        'mnuFees
        '
        Me.mnuFees.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFeesUploadData, Me.mnuDownloadFees, Me.mnuUploadFeesSummary})
        Me.mnuFees.Name = "mnuFees"
        Me.mnuFees.Size = New System.Drawing.Size(42, 20)
        Me.mnuFees.Text = "&Fees"
        '
        'mnuFeesUploadData
        '
        Me.mnuFeesUploadData.ImageTransparentColor = System.Drawing.Color.Black
        Me.mnuFeesUploadData.Name = "mnuFeesUploadData"
        Me.mnuFeesUploadData.ShowShortcutKeys = False
        Me.mnuFeesUploadData.Size = New System.Drawing.Size(192, 22)
        Me.mnuFeesUploadData.Text = "U&pload Fees"
        '
        'mnuDownloadFees
        '
        Me.mnuDownloadFees.Name = "mnuDownloadFees"
        Me.mnuDownloadFees.Size = New System.Drawing.Size(192, 22)
        Me.mnuDownloadFees.Text = "D&ownload Fees"
        '
        'mnuUploadFeesSummary
        '
        Me.mnuUploadFeesSummary.Name = "mnuUploadFeesSummary"
        Me.mnuUploadFeesSummary.Size = New System.Drawing.Size(192, 22)
        Me.mnuUploadFeesSummary.Text = "Upload Fees Summary"
        '
        'mnuUAS
        '
        Me.mnuUAS.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUASUploadData, Me.mnuUASUploadExams, Me.mnuUASDownloadMarks})
        Me.mnuUAS.Name = "mnuUAS"
        Me.mnuUAS.Size = New System.Drawing.Size(41, 20)
        Me.mnuUAS.Text = "&UAS"
        '
        'mnuUASUploadData
        '
        Me.mnuUASUploadData.Name = "mnuUASUploadData"
        Me.mnuUASUploadData.Size = New System.Drawing.Size(163, 22)
        Me.mnuUASUploadData.Text = "Upload Data"
        '
        'mnuUASUploadExams
        '
        Me.mnuUASUploadExams.Name = "mnuUASUploadExams"
        Me.mnuUASUploadExams.Size = New System.Drawing.Size(163, 22)
        Me.mnuUASUploadExams.Text = "Upload Exams"
        '
        'mnuUASDownloadMarks
        '
        Me.mnuUASDownloadMarks.Name = "mnuUASDownloadMarks"
        Me.mnuUASDownloadMarks.Size = New System.Drawing.Size(163, 22)
        Me.mnuUASDownloadMarks.Text = "Download Marks"
        '
        'mnuStateTabulation
        '
        Me.mnuStateTabulation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUploadStateDtata, Me.mnuUploadStateExams, Me.DownloadExamToolStripMenuItem})
        Me.mnuStateTabulation.Name = "mnuStateTabulation"
        Me.mnuStateTabulation.Size = New System.Drawing.Size(105, 20)
        Me.mnuStateTabulation.Text = "State &Tabulation"
        '
        'mnuUploadStateDtata
        '
        Me.mnuUploadStateDtata.Name = "mnuUploadStateDtata"
        Me.mnuUploadStateDtata.Size = New System.Drawing.Size(163, 22)
        Me.mnuUploadStateDtata.Text = "&Upload Data"
        '
        'mnuUploadStateExams
        '
        Me.mnuUploadStateExams.Name = "mnuUploadStateExams"
        Me.mnuUploadStateExams.Size = New System.Drawing.Size(163, 22)
        Me.mnuUploadStateExams.Text = "&Upload Exams"
        '
        'DownloadExamToolStripMenuItem
        '
        Me.DownloadExamToolStripMenuItem.Name = "DownloadExamToolStripMenuItem"
        Me.DownloadExamToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.DownloadExamToolStripMenuItem.Text = "Download Marks"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(12, 20)
        '
        'mnuPatch
        '
        Me.mnuPatch.Name = "mnuPatch"
        Me.mnuPatch.Size = New System.Drawing.Size(49, 20)
        Me.mnuPatch.Text = "&Patch"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.stripLoginDate, Me.stripApplicationVersion, Me.stripAcademicYr, Me.stripAboutUs})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 429)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(632, 24)
        Me.StatusStrip1.TabIndex = 9
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'stripLoginDate
        '
        Me.stripLoginDate.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.stripLoginDate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.stripLoginDate.Name = "stripLoginDate"
        Me.stripLoginDate.Size = New System.Drawing.Size(65, 19)
        Me.stripLoginDate.Text = "LoginDate"
        '
        'stripApplicationVersion
        '
        Me.stripApplicationVersion.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.stripApplicationVersion.Name = "stripApplicationVersion"
        Me.stripApplicationVersion.Size = New System.Drawing.Size(114, 19)
        Me.stripApplicationVersion.Text = "Application Version"
        '
        'stripAcademicYr
        '
        Me.stripAcademicYr.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.stripAcademicYr.Name = "stripAcademicYr"
        Me.stripAcademicYr.Size = New System.Drawing.Size(90, 19)
        Me.stripAcademicYr.Text = "Academic Year"
        '
        'stripAboutUs
        '
        Me.stripAboutUs.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.stripAboutUs.Name = "stripAboutUs"
        Me.stripAboutUs.Size = New System.Drawing.Size(60, 19)
        Me.stripAboutUs.Text = "About Us"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(220, 6)
        '
        'Menu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(632, 453)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip
        Me.Name = "Menu"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "telviLio Sync"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents mnuSchoolDownloadAttendance As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSchoolUploadData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSchool As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSchoolUploadPhoto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSchoolUploadAttendance As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFees As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFeesUploadData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUAS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUASUploadData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUASUploadExams As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDownloadFees As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStateTabulation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUploadStateDtata As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUploadStateExams As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DownloadExamToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents stripLoginDate As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stripApplicationVersion As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stripAcademicYr As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stripAboutUs As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPatch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUASDownloadMarks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUploadFeesSummary As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDownloadStudentData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
End Class
