' Presents the strategy library to the host and to COM. It reports a fixed identity through
' LibraryID, Name and MenuCategory, and passes error-log setup, error-state checks and resets, and
' exception-filter registration straight to EldeLin.modOTError. Each member wraps its single call
' in the same filtered catch: an exception the filter accepts is logged, and functions and
' properties then return their type's default, while an exception it rejects reaches the caller.
' TestErrorHandling raises an error on purpose so that path can be tried.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' ComClass exposes the public members to COM under these class and interface GUIDs; COM clients
''' bound to them need the same values.
''' </summary>
<ComClass("14FB3FAF-6C12-4DEF-B5E3-CE9DBECB03DF", "68F956FC-AEB5-44C9-B647-F2B344453688")> _
Public Class CSystemsLib
    Inherits EldeLin.CLibraryBase

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes the log folder and file name unchanged to modOTError.InitError.
    ''' </summary>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        Dim sNativeInfo As String = String.Empty
        Try
            EldeLin.modOTError.InitError(sPath, sLogFileName)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reports modOTError's error flag; if that call throws and the filter accepts the exception,
    ''' the result is False.
    ''' </summary>
    Public Function ErrorOccurred() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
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
    ''' Raises error -1 when bErrorHasBeenSolved is True and -2 otherwise. IIf yields an Object,
    ''' which is converted to Integer under Option Strict Off, and the raised error goes through the
    ''' same filter and log as any other.
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            'Gets compiled without error
            Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CSystemsLib.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the exception type name to modOTError; the overload below also passes an error
    ''' number.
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

    ''' <summary>
    ''' Fixed identity values: ID 0 here and an empty MenuCategory below.
    ''' </summary>
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LibraryID = 0
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Name = "Fabrikam's Strategy Library"
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MenuCategory = ""
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

End Class
