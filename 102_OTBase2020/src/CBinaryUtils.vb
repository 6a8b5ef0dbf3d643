Imports System.IO

Public Class CBinaryUtils
    ''' <summary>
    ''' Write a string to a binary file stream
    ''' </summary>
    Public Shared Sub StringToBinary(sString As String, oBin As BinaryWriter)

        Const WSC_ERROR_BUFFER As String = "Error string buffer"
        Dim sNativeError As String

        sNativeError = WSC_ERROR_BUFFER

        Try

            If sString Is Nothing Then sString = ""
            ' The prefix is one byte, so only lengths 0 to 255 fit. A Nothing string is written
            ' with length 0 and reads back as an empty string.
            oBin.Write(CType(sString.Length, Byte)) 'the max length of an input field is 50 characters, so one byte is ok
            ' The prefix counts characters, not bytes, so reader and writer must use the same
            ' encoding. For example, "abc" is written as 3 followed by the encoded characters.
            oBin.Write(sString.ToCharArray)

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Read a string from a binary file stream
    ''' </summary>
    Public Shared Function StringFromBinary(oBin As BinaryReader) As String

        Const WSC_ERROR_BUFFER As String = "Error string buffer"
        Dim sNativeError As String
        Dim nLength As Byte

        sNativeError = WSC_ERROR_BUFFER

        ' When the filter accepts the exception, it is logged and the function returns Nothing.
        ' Otherwise the exception propagates.
        Try

            nLength = oBin.ReadByte
            Return New String(oBin.ReadChars(nLength))

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Function

End Class
