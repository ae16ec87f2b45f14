''' <summary>
''' Holds one student's bus fee installment record as public fields with no behaviour; the amount
''' and bill date are kept as strings, and IsBBPS is paired with a BBPSGateway text.
''' </summary>
Public Class StudBusFeesList
    Public FeeCollectionId As String
    Public InstallationId As String
    Public StudentId As String
    Public InstallmentId As String
    Public AdmissionNo As String
    Public StudentName As String
    Public Course As String
    Public InstallmentName As String
    Public Amount As String
    Public BillDate As String
    Public IsBBPS As Boolean
    Public BBPSGateway As String
End Class
