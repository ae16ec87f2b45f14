' Partial form class that holds the form's shared state: constant column positions for a master
' list and a student list, text, data and control fields, and a constructor that builds the
' designer controls.
Imports System.Data.OleDb
Imports telviLioOnline.telviLioOnline
Imports Newtonsoft.Json

Partial Public Class frmFeesUploadData

    Dim uploadFolder As String
    Dim strFileName As String
    Dim strBaseAddress As String
    Dim strBucketName As String
    Dim strOnlineResponse As String
    Dim errMessage As String
    Dim strFeesId As String
    Dim strBusId As String

    'Declaration for masters
    Const cxMasterId As Byte = 0
    ''' <summary>
    ''' Master positions run from 0 to 6 in order.
    ''' </summary>
    Const cxMasterSlNo As Byte = 1
    Const cxInstallmentName As Byte = 2
    Const cxInstallmentOrder As Byte = 3
    Const cxStartDate As Byte = 4
    Const cxDueDate As Byte = 5
    Const cxMasterKey As Byte = 6

    'Declaration for students
    Const cxStdAdmissionNo As Byte = 0
    ''' <summary>
    ''' Student positions also start at 0, so they overlap the master values and only mean something
    ''' against the student columns.
    ''' </summary>
    Const cxstdSlNo As Byte = 1
    Const cxStdSelect As Byte = 2
    Const cxStdActualAdmissionNo As Byte = 3
    Const cxstdClassNo As Byte = 4
    Const cxStdName As Byte = 5
    Const cxStdDivision As Byte = 6
    Const cxstdCourseId As Byte = 7

    Private dsCustom As New DataSet
    Private ds As New DataSet
    Private clscustomarray As New clsCustomArray
    Private cmbString As String

    Private arrayId As Array
    Public dt As New DataTable

    Dim customSectionId As String
    Dim customCourseId As String
    Dim customDivisionId As String

    Private custControl As ComboBox
    Private chkLod As Integer
    Dim headerchkBox As New CheckBox
    Dim ctrl As ComboBox
    ''' <summary>
    ''' A VB array declared with bound 50 holds 51 elements, indexes 0 to 50.
    ''' </summary>
    Dim checkedIds(50) As Integer
    Dim Index As Integer
    Dim strQry As String = String.Empty
    ''' <summary>
    ''' Fields declared without As are typed Object, so calls on these bind at run time.
    ''' </summary>
    Dim cmd = New OleDbCommand
    Dim adap = New OleDbDataAdapter
    Dim dtSection As New DataTable

    Dim SectionId As Integer

    ''' <summary>
    ''' InitializeComponent creates the designer controls, so it must run before any code touches
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
