''' <summary>
''' Holds one student's guardian and contact fields, all kept as strings.
''' </summary>
Public Class StudentList
   Public OfflineStudentId As String
   Public GuardianName As String
   Public Address As String
   Public EmailId As String
   Public MobileNo As String

End Class
