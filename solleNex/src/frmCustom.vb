''' <summary>
''' Form class exposing a public integer array and a public integer field.
''' </summary>
Public Class frmCustom
    ''' <summary>
    ''' The bound is inclusive in Visual Basic, so this holds 51 entries, indices 0 through 50.
    ''' </summary>
    Public checkedIds(50) As Integer
    Public index As Integer
End Class
