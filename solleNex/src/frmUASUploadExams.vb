' A Windows Forms form whose class part here declares its controls and the private state its other
' code works with. The constructor builds the controls through InitializeComponent, and Dispose
' releases the form's component container before handing off to the base Form. Most fields start
' empty or Nothing, so they must be assigned before their first use.
Imports telviLioOnline
Imports Newtonsoft.Json
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmUASUploadExams
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets handlers bind to them with Handles clauses, and
    ''' Friend makes them reachable from other code in the same assembly.
    ''' </summary>
    Friend WithEvents cboCourse As System.Windows.Forms.ComboBox
    Friend WithEvents lblCourse As System.Windows.Forms.Label
    Friend WithEvents cboUser As System.Windows.Forms.ComboBox
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents cboTrial As System.Windows.Forms.ComboBox
    Friend WithEvents cboAssessment As System.Windows.Forms.ComboBox
    Friend WithEvents cboTerm As System.Windows.Forms.ComboBox
    Friend WithEvents lblTrial As System.Windows.Forms.Label
    Friend WithEvents lblTerm As System.Windows.Forms.Label
    Friend WithEvents lblAssessment As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnUpload As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents pnlCustom As System.Windows.Forms.Panel
    Friend WithEvents chkCustomSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents btnCustomCancel As System.Windows.Forms.Button
    Friend WithEvents btnCustomOK As System.Windows.Forms.Button
    Friend WithEvents lstCustom As System.Windows.Forms.ListView
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents btnConfirm As System.Windows.Forms.Button
    Friend WithEvents lblExpired As System.Windows.Forms.Label
    Friend WithEvents chkUploadMark As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Field initializers like this one run at construction, before the constructor body and so
    ''' before InitializeComponent.
    ''' </summary>
    Private cnstFormCaption As String = "Mark Entry Upload To telviLioOnline"
    Private ctrl As ComboBox
    ''' <summary>
    ''' Each form instance gets its own clsCustomArray, created along with the form.
    ''' </summary>
    Private clscustomarray As clsCustomArray = New clsCustomArray()
    Private arrayId As Array
    Private cmbString As String
    Private customUserId, customCourseId As String
    ''' <summary>
    ''' ds is created eagerly, so code can use it without a Nothing check, unlike dt and the other
    ''' tables declared without New.
    ''' </summary>
    Private ds As DataSet = New DataSet()
    Private chkLod As Integer
    Private Index As Integer
    ''' <summary>
    ''' A VB array bound of 50 gives 51 slots, indices 0 through 50, all starting at zero.
    ''' </summary>
    Private checkedIds(50) As Integer
    Private dt, dtUsers, dtMarkEntryDetails, dtToolMarkEntryDetails As DataTable
    Private dtTempUsers1, dtTempUsers2 As DataTable

    Private strFileName As String
    Private uploadFolder As String
    Private fileNum As Long

    Private strMasterKey As String
    Private strBaseAddress As String
    Private strBucketName As String
    Private errMessage As String
    Private uploadId As String
    Private strOnlineResponse As String
    Private blnSuccessDelete As Boolean
    Private jsonCreated As Long
    Private strDivisionID As String
    ''' <summary>
    ''' Dim at class level declares a Private field, the same as the Private lines around it.
    ''' </summary>
    Dim isKeyAll As Boolean = False
    Dim strUploadIds As String
    Dim strIdToUpdate As String
    Private strBatchId As String
    Private courseSubjectTrialId As Long
    Private trialEntryId As Long
    Private trialEntryById As Long
    Private courseSubAssessmentId As Long
    Private dtStud As DataTable = New DataTable()
    Private dtTrialMark As DataTable = New DataTable()
    Private dtTool As DataTable = New DataTable()
    Private SubSubjectTrialEntryId As Long
    Private SubSubjectTrialEntryById As Long
    Private courseSubSubjectTrialId As Long
    Private isPart2Or3MarkEntry As Boolean = False
    Private toolId As Long
    Private blnNewUpload As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Form still dispose even if disposing the component container
        ' throws.
        Try
            ' Managed components are released only on an explicit Dispose call, when disposing is
            ' True, and only if the container was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
