Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The graphs library as its clients hold it: whether the library has logged an error.
''' </summary>
<ComClass(modGUIDs.COTGraphsLibClassId, modGUIDs.COTGraphsLibInterfaceId)> _
Public Class COTGraphsLib

    ''' <summary>
    ''' COM activation requires this public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Function ErrorOccurred() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ErrorOccurred = EldeLin.modOTError.ErrorOccurred()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Class
