' Writes and reads strings as a one-byte character count followed by the characters, using the
' encoding of the BinaryWriter or BinaryReader passed in. Both sides must use the same encoding.
Imports System.IO

Public Class CBinaryUtils
  Public Shared Sub StringToBinary(ByVal sString As String, ByVal oBin As BinaryWriter)

    Dim sNativeMsg As String = String.Empty

    Try

      If (sString Is Nothing) Then
        sString = ""
      End If

      ' The prefix holds at most 255. A longer string makes the Byte conversion throw before
      ' anything is written.
      oBin.Write(CType(sString.Length, Byte))
      oBin.Write(sString.ToCharArray)

    Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
    End Try

  End Sub

  Public Shared Function StringFromBinary(ByVal oBin As BinaryReader) As String

    Dim sNativeMsg As String = String.Empty

    Try

      Dim iLength As Byte = oBin.ReadByte
      ' ReadChars counts characters, not bytes, which matches the prefix. If the Catch runs, the
      ' function returns Nothing.
      StringFromBinary = New String(oBin.ReadChars(iLength))

    Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
    End Try

  End Function

End Class
