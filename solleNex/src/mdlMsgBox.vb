''' <summary>
''' Wraps MsgBox into reusable prompts and alerts. The three Yes/No confirmations return True only
''' when the user answers Yes. The alert helpers differ only by icon. errorTrap turns known database
''' error texts into short user messages before showing them through uMsgE.
''' </summary>
Module mdlMsgBox

   ''' <summary>
   ''' No is the default button, so pressing Enter returns False and the delete goes ahead only
   ''' after an explicit Yes.
   ''' </summary>
   Public Function uMsgBoxDelete(ByVal Formcaption As String, ByVal DeleteName As String) As Boolean

      If MsgBox("Are you sure you want to delete " + DeleteName + "?", MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, "Confirm " + Formcaption + " Delete") = MsgBoxResult.Yes Then
         Return True
      Else
         Return False
      End If

   End Function
   Public Function uMsgBoxDeleteALL(ByVal Formcaption As String, ByVal DeleteName As String) As Boolean

      If MsgBox("Are you sure you want to DELETE ALL " + DeleteName + "?", MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, "Confirm " + Formcaption + " Delete") = MsgBoxResult.Yes Then
         Return True
      Else
         Return False
      End If

   End Function
   Public Function uMsgBoxCancel(ByVal Formcaption As String, ByVal CancelName As String) As Boolean

      If MsgBox("Are you sure you want to Cancel '" + CancelName + "'?", MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, "Confirm " + Formcaption + " Cancel ") = MsgBoxResult.Yes Then
         Return True
      Else
         Return False
      End If

   End Function
   Public Sub uMsgI(ByVal msg As String)
      MsgBox(msg, MsgBoxStyle.Information)
   End Sub
   Public Sub uMsgE(ByVal msg As String)
      MsgBox(msg, MsgBoxStyle.Exclamation)
   End Sub
   ''' <summary>
   ''' Called with no argument, it shows "Deletion is not possible in 'New' Mode".
   ''' </summary>
   Public Sub uMsgD(Optional ByVal msgReason As String = "in 'New' Mode")
      uMsgE("Deletion is not possible " + msgReason)
   End Sub
   Public Sub uMsgExists(ByVal item As String)
      uMsgE(item + " already exists")
   End Sub

   ''' <summary>
   ''' Message prefixes are checked in order. For example, msg "The DELETE statement conflicted..."
   ''' with ObjectType "Student" shows "Student already in use". Text that matches no case is shown
   ''' unchanged.
   ''' </summary>
   Public Sub errorTrap(ByVal msg As String, Optional ByVal ObjectType As String = "Item")
      If msg.StartsWith("The DELETE statement") Then
         uMsgE(ObjectType + " already in use")
      ElseIf msg.StartsWith("The record cannot be deleted or changed") Then
         uMsgE(ObjectType + " already in use")
      ElseIf msg.Contains("online-portal.example") Then
         uMsgE("Check your Internet connection")
      Else
         uMsgE(msg)
      End If
   End Sub
   Public Sub uMsgInvalidDateRange()
      uMsgE("Invalid Date Range")
   End Sub
   ''' <summary>
   ''' Uses the critical icon, unlike uMsgE, which uses the exclamation icon.
   ''' </summary>
   Public Sub uMsgC(ByVal msg As String)
      MsgBox(msg, MsgBoxStyle.Critical)
   End Sub
End Module
