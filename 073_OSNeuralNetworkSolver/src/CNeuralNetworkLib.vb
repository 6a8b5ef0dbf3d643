' Wraps four calls to modOTError so that callers reach this library's error state through an
' instance. Each wrapper makes its call inside a Try whose When clause passes the current
' exception pointers to FilterNativeException. Only when that filter returns True is the exception
' caught. It is then logged through LogError, with the managed stack trace followed by the native
' information gathered in sNativeInfo.
Imports System.Runtime.InteropServices

''' <summary>
''' The library's error-handling entry (098 CVotingEngineLib sets it up with the other libraries).
''' modOTError keeps its state per calling assembly, so each call is made from here to reach this
''' library's log and error flag.
''' </summary>
Public Class CNeuralNetworkLib

    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        ' sNativeInfo is handed to FilterNativeException in the When clause, and whatever it holds
        ' afterwards is appended to the logged stack text.
        Dim sNativeInfo As String = String.Empty
        Try
            modOTError.InitError(sPath, sLogFileName)
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Function ErrorOccurred() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' If the filter catches an exception, control leaves the Catch without a Return, so
            ' the function yields False, the default Boolean, and the caller sees no error.
            Return modOTError.ErrorOccurred()
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub ResetError()
        Dim sNativeInfo As String = String.Empty
        Try
            modOTError.ResetError()
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
End Class
