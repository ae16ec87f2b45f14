''' <summary>
''' Holds one student's attendance plus a mark and a grade for each of three components, all stored
''' as text.
''' </summary>
Public Class StudentMarkDetails
   Public OfflineStudentId As Integer
   Public Attendance As String
   Public TeMark As String
   Public PeMark As String
   Public CeMark As String
   Public TeGrade As String
   Public PeGrade As String
   Public CeGrade As String
End Class
