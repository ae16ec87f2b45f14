''' <summary>
''' Converts strings reversibly. Encrypt and Decrypt shift each character code by 55 in opposite
''' directions. The Base64 pair round-trips text through UTF-8 bytes.
''' </summary>
Module mdlPassword
   ''' <summary>
   ''' For example, "A" (code 65) becomes Chr(120), which is "x". Decrypt subtracts 55 to turn it
   ''' back into "A".
   ''' </summary>
   Public Function Encrypt(ByVal password As String) As String

      Dim result As String = ""

      For i As Integer = 1 To Len(Trim(password))
         Dim Substr As String = Mid(password, i, 1)
         Dim ch As Integer = Asc(Substr)
         result = result & Chr(ch + 55)
      Next

      Encrypt = result

   End Function


   Public Function Decrypt(ByVal password As String) As String

      Dim result As String = ""

      For i As Integer = 1 To Len(Trim(password))
         Dim substr As String = Mid(password, i, 1)
         Dim ch As Integer = Asc(substr)
         result = result & Chr(ch - 55)
      Next

      Decrypt = result

   End Function


   Function encryptBase64(txt As String) As Object
      Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(txt))
   End Function

   ''' <summary>
   ''' Convert.FromBase64String throws FormatException when the input is not valid Base64.
   ''' </summary>
   Function decryptBase64(txtBytes As String) As Object
      Dim encBytes As Object = Convert.FromBase64String(txtBytes)
      Return Text.Encoding.UTF8.GetString(encBytes)
   End Function
End Module
