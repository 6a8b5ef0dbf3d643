' Exposes the shared error module to COM clients as one class. Every public member forwards a
' single call to EldeLin.modOTError inside the same guarded block. The When filter calls
' FilterNativeException with the live exception pointers before the stack unwinds. Only exceptions
' it accepts are logged and swallowed, and any other exception reaches the COM caller. The logged
' text joins the managed stack trace and the native info string under a fixed heading.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The stops library as the voting engine holds it: the error handling of the library, forwarded
''' to the error module.
''' </summary>
<ComClass(modGUIDs.CStopsLibClassId, modGUIDs.CStopsLibInterfaceId)> _
Public Class CStopsLib

    ''' <summary>
    ''' COM activation requires this public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Passes the path and log file name on unchanged; nothing here checks them first.
            EldeLin.modOTError.InitError(sPath, sLogFileName)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Function ErrorOccurred() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' The result is written to the function name, so when an exception is caught and
            ' logged the caller gets the Boolean default, False, rather than an error.
            ErrorOccurred = EldeLin.modOTError.ErrorOccurred()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub ResetError()
        Dim sNativeInfo As String = String.Empty
        Try
            EldeLin.modOTError.ResetError()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Raises a deliberate error (-1 when solved, else -2) to exercise the handler.
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            ' IIf returns Object, and Option Strict Off lets that narrow to the Integer number
            ' Err.Raise expects. The raised error then meets the same filter, so
            ' FilterNativeException decides whether it is logged here or thrown on to the caller.
            Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CStopsLib.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The two AddFilterException overloads differ only by the error number passed on. COM has no
    ''' overloading, so COM export gives the second one a changed member name.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        Dim sNativeInfo As String = String.Empty
        Try
            EldeLin.modOTError.AddFilterException(sExceptionTypeName)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            EldeLin.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
