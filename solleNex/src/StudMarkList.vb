''' <summary>
''' Groups one batch of student mark records with its id, entry method and entry date.
''' </summary>
Public Class StudMarkList
   Public OfflineUploadedId As Integer
   Public EntryMethod As String
   Public EntryDate As String

   Public StudentMarkDetails As List(Of StudentMarkDetails)
End Class
