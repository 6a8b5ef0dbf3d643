' Acts as a one-shot authorization gate exposed to COM. The caller builds it with a key byte
' array, calls SetAuthorization once with a key string, and then reads Authorized. ValidKey turns
' the key bytes into a number and checks that the number's digits appear at fixed positions in the
' string.
Imports EldeLin

<ComClass("ACC28994-C8F4-4475-8406-3E786E39C0CE", "98F4972C-43C2-4534-8805-6946EB7E78F6")> _
Public Class CSecurityDescriptor

   Private ReadOnly mabKey() As Byte = System.Text.Encoding.ASCII.GetBytes("SECURITY_KEY_PLACEHOLDER")
   ''' <summary>
   ''' Starts False, and only SetAuthorization can set it.
   ''' </summary>
   Private mbAuthorized As Boolean

   ' The caller's random bytes replace the fixed key, so each key answers only the bytes it was
   ' made for.
   Public Sub New(ByVal abKey() As Byte)
      mabKey = abKey
   End Sub

   ' -----------------------------------------------------------------------------------------

   Public Sub SetAuthorization(ByVal sKey As String, ByVal bAuthorized As Boolean)

      Dim sNative As String
      sNative = String.Empty

      Try

         ' A Static local in an instance method keeps its value per instance, so only the first
         ' call on an object does anything, whatever its arguments.
         Static bSetAuthorized As Boolean   ' only allow once

         If bSetAuthorized Then Exit Sub
         bSetAuthorized = True

         ' A True argument returns without setting the flag. Only a False argument with a valid
         ' key sets it.
         If bAuthorized Then Exit Sub
         If Not ValidKey(sKey) Then Exit Sub

         mbAuthorized = True

      Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
      End Try

   End Sub

   Public Function Authorized() As Boolean

      Dim sNative As String
      sNative = String.Empty

      Try

         Authorized = mbAuthorized

      Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
      End Try

   End Function

   Private Function ValidKey(ByVal sKey As String) As Boolean

      ' The total starts at 13 and adds every byte not divisible by 5. For example, bytes {10, 7,
      ' 22} skip 10, then 13+7=20 and 20+22=42, which gives "42".
      Dim i As Integer, iTotal As Integer = 13
      Dim s As String

      For i = 0 To mabKey.Length - 1
         If mabKey(i) Mod 5 > 0 Then _
            iTotal = (iTotal + mabKey(i)) Mod 1000000
      Next
      s = iTotal.ToString

      ' The key must be longer than 13 times the digit count so that each index 13*(i+1) exists.
      ' With "42", a key of more than 26 characters needs '4' at index 13 and '2' at index 26. Any
      ' mismatch exits and returns False.
      If Len(s) * 13 < Len(sKey) Then

         For i = 0 To s.Length - 1
            If s.Chars(i) <> sKey.Chars(13 * (i + 1)) Then Exit Function
         Next

         ValidKey = True
      End If

   End Function

End Class
