''' <summary>
''' Holds one student's general fee installment record as public fields with no logic, like the bus
''' fee record but with due and concession amounts as well as Amount, all stored as strings.
''' </summary>
Public Class StudGeneralFeesList
    Public FeeCollectionId As String
    Public InstallationId As String
    Public StudentId As String
    Public InstallmentId As String
    Public AdmissionNo As String
    Public StudentName As String
    Public Course As String
    Public InstallmentName As String
    Public DueAmount As String
    Public ConcessionAmount As String
    Public Amount As String
    Public BillDate As String
    Public IsBBPS As Boolean
    Public BBPSGateway As String
End Class
