' Public-field classes nest attendance data: one date holds divisions, and each division lists
' absent students with forenoon and afternoon values.
Imports telviLioOnline
Imports Newtonsoft.Json

Public Class StudDivisionList
    Public AttendanceDate As String
    ''' <summary>
    ''' Qualified with solleNex, so it refers to the Divisions class declared below.
    ''' </summary>
    Public Divisions As List(Of solleNex.Divisions)
End Class
Public Class Divisions
    Public OfflineDivisionId As Int32
    Public AbsentDetails As List(Of solleNex.AbsentDetails)
End Class
Public Class AbsentDetails
    Public StudentId As Int32
    Public Forenoon As String
    Public Afternoon As String
End Class
