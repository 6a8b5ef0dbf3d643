' Exposes a COM-visible facade through which a host sets up security, drives the shared
' error-handling module and asks for voting-line reports. The constructor publishes the instance
' in goReportingEngineLib, and GenerateVoteLineReportDB turns a report request into a
' GenerateVotingLineReportDB event for the host to handle. Every public method wraps its one
' forwarded call in the same Try block, and its handler logs the managed stack followed by the
' native details held in sNativeInfo. Error state lives in the modOTError module rather than in
' this class, so every instance reads and resets the same state.
Option Strict Off
Option Explicit On

Imports OSUtility
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports OSDataStoreAPI
Imports EldeLin
Imports EldeLin.modConst
Imports System.Runtime.InteropServices


''' <summary>
''' The three GUIDs give COM the class ID, the interface ID and the events ID, in that order, so COM
''' clients bind to these fixed identities.
''' </summary>
<ComClass("9DC53AD7-8289-4F6D-A3AE-7279A5165281", "2C03758F-E402-4C7D-9269-2EA23147631A", "98C71153-C51C-48CA-820F-A6B1E328795F")> _
Public Class CReportingEngineLib

    ''' <summary>
    ''' The host's instance is the one the report dialogs raise GenerateVotingLineReportDB on.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' The global holds only the most recently constructed instance, so creating a second one
        ' redirects anything that goes through goReportingEngineLib.
        goReportingEngineLib = Me
    End Sub

    Public Sub Initialize()
        Dim sNativeInfo As String = String.Empty
        Try

            ' Asks the host for each authorization through goSecurity's events; what the host does
            ' not grant stays unauthorized.
            modMain.goSecurity.Initialize()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' The When filter runs before the stack unwinds, which is why
            ' Marshal.GetExceptionPointers still refers to the live exception when it is handed to
            ' FilterNativeException.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub

    Public Sub ReInitialize()
        Dim sNativeInfo As String = String.Empty
        Try

            ' Unlike Initialize, this skips the call when goSecurity is Nothing, so calling it
            ' before a security object exists does nothing.
            If goSecurity IsNot Nothing Then goSecurity.Initialize()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub

    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        Dim sNativeInfo As String = String.Empty
        Try

            ' The folder and log file name are passed straight through to the shared error module,
            ' which keeps them for later logging.
            Call EldeLin.modOTError.InitError(sPath, sLogFileName)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub

    Public Function ErrorOccurred() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try

            ' If the call throws and is caught, the function returns the Boolean default, False.
            ErrorOccurred = EldeLin.modOTError.ErrorOccurred()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    Public Sub ResetError()
        Dim sNativeInfo As String = String.Empty
        Try

            Call EldeLin.modOTError.ResetError()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub

    ''' <summary>
    ''' Blocking inlining and optimization keeps this method as its own frame, so the logged stack
    ''' trace names it. The flag picks the error number raised below: True raises -1 and False
    ''' raises -2.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try

            ' the intention of this procedure is to test the error handling framework
            ' raise error and let solve it. Each client (.exe, .dll, web services, etc) can
            ' test an various situations
            ' as last step from the client, it needs to execute ResetError to continue with the program flow

            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CReportingEngineLib.TestErrorHandling", "Testing error handling")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        Dim sNativeInfo As String = String.Empty
        Try

            ' Registers an exception type name with the shared error module with no error number.
            EldeLin.modOTError.AddFilterException(sExceptionTypeName)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        Dim sNativeInfo As String = String.Empty
        Try

            ' Registers the type name with an error number, which is passed through unchanged.
            EldeLin.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub

    ''' <summary>
    ''' Raised with the caller's arguments unchanged, so a handler receives exactly what was passed
    ''' to GenerateVoteLineReportDB.
    ''' </summary>
    Public Event GenerateVotingLineReportDB(ByVal sSymbol As String, ByVal nReportType As enuReportTypes, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Public Sub GenerateVoteLineReportDB(ByVal sSymbol As String, ByVal nReportType As enuReportTypes, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim sNativeInfo As String = String.Empty
        Try

            ' With no handler attached, RaiseEvent does nothing. An exception thrown inside a
            ' handler reaches this method's Try block.
            RaiseEvent GenerateVotingLineReportDB(sSymbol, nReportType, nPeriodicity, nCompression)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub

End Class
