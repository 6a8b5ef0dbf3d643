' Exposes the host application's walk-forward automation object to .NET and COM callers through a
' thin forwarding class. The constructor creates that object by ProgID and stores it in
' moWalkForward, the only state the class keeps. Each method and property passes its arguments
' straight to the matching member of that object and returns its result without caching. Every
' member wraps the call in the same Try block, whose filter, FilterNativeException, decides
' whether an exception is logged through LogError and swallowed or left to reach the caller.
' Dispose clears the reference, so it must come last: any member called afterwards has no object
' to forward to.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports OTBase2021
Imports VB = Microsoft.VisualBasic

''' <summary>
''' CLASS:           CCTRLWalkForward
''' 
''' Description:
''' The Walk Forward control provides access to backtesting and walk forward methods in an object
''' model suitable for use in .NET apps.
''' </summary>
''' <remarks></remarks>
<ComClass(CCTRLWalkForwardClassID, CCTRLWalkForwardInterfaceID)> _
Public Class CCTRLWalkForward
    Implements IDisposable

    '====================================================================================================================
    ' Vars
    '====================================================================================================================
    '
    Private moWalkForward As EldeLin.IOTWalkForward

    ''' <summary>
    ''' The host application's walk-forward automation object, made through its ProgID.
    ''' </summary>
    Public Sub New()
        ' CreateObject binds late, at run time, so an unregistered ProgID surfaces only here.
        ' There is no Try in the constructor, so a failed creation, or an object that does not
        ' implement IOTWalkForward (which makes the Option Strict CType throw), reaches whoever
        ' creates this class.
        moWalkForward = CType(CreateObject("OS.CCtrlWalkforward"), EldeLin.IOTWalkForward)
    End Sub

    '====================================================================================================================
    ' Interface Implementations
    '====================================================================================================================
    '
    Public Sub Dispose()
        ' sProcName starts empty and is handed to the filter. Whatever text it holds when LogError
        ' runs is appended after the native-exception header, and every member of this class
        ' repeats the same pattern.
        Dim sProcName As String = ""
        ' Only the managed reference is dropped; nothing here releases the COM object explicitly,
        ' so its release is left to the runtime callable wrapper when that wrapper is collected.
        Try

            'Clean up
            moWalkForward = Nothing

            'Shutdown garbage collection...
            System.GC.SuppressFinalize(Me)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            ' When the filter accepts the exception, it is logged and swallowed, so Dispose
            ' returns normally even if the cleanup fails.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' IDisposable is implemented through this private member, which just calls the public Dispose.
    ''' Using blocks and COM clients calling Dispose by name therefore run the same body.
    ''' </summary>
    Private Sub System_IDisposable_Dispose() Implements IDisposable.Dispose
        Call Me.Dispose()
    End Sub

    '
    'Misc############################################################################################################
    '
    Public Sub ChangeMode(ByVal nMode As enuMode)
        ' The enum value goes to the host unchanged, with no range check on this side.
        Dim sProcName As String = ""
        Try

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'SEND TO OTCORE
            moWalkForward.ChangeMode(nMode)
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards with no arguments. Nothing is returned, so a failure shows only in the log or as an
    ''' exception, depending on the filter.
    ''' </summary>
    Public Sub CloseAllCharts()
        Dim sProcName As String = ""
        Try

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'SEND TO OTCORE
            moWalkForward.CloseAllCharts()
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Plain pass-through; it keeps the same logging behaviour as the other members.
    ''' </summary>
    Public Sub CloseOpenProfileWindow()
        Dim sProcName As String = ""
        Try

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'SEND TO OTCORE
            moWalkForward.CloseOpenProfileWindow()
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' The shutdown method is fixed to enuExitProcess, which ends the host without prompts; this
    ''' wrapper gives callers no other choice.
    ''' </summary>
    Public Sub CloseOT()
        ' moWalkForward is not cleared here, so later calls still go through the same reference;
        ' Dispose is still needed to drop it.
        Dim sProcName As String = ""
        Try

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'SEND TO OTCORE
            moWalkForward.CloseOT(enumShutdownMethod.enuExitProcess)
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Pass-through with no local state change; the wrapper keeps its reference to the host object.
    ''' </summary>
    Public Sub FreeDataReference()
        Dim sProcName As String = ""
        Try

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'SEND TO OTCORE
            moWalkForward.FreeDataReference()
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' The host returns an object that CType converts to COTDPBase. If the returned object is not
    ''' of that type, the conversion throws inside the Try, and the filter decides its fate.
    ''' </summary>
    Public Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As COTDPBase
        Dim sProcName As String = ""
        Try

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'SEND TO OTCORE
            GetDP = CType(moWalkForward.GetDP(sSymbol, sCountry, sExchange, nSymbolType), COTDPBase)
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            ' When the exception is swallowed, the function name was never assigned, so GetDP
            ' returns Nothing; callers must check for it.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' The host's Boolean is returned unchanged.
    ''' </summary>
    Public Function OpenProfile(ByVal sProfileName As String, ByVal bAskAutoTrade As Boolean) As Boolean
        Dim sProcName As String = ""
        Try

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'SEND TO OTCORE
            OpenProfile = moWalkForward.OpenProfile(sProfileName, bAskAutoTrade)
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            ' A swallowed exception leaves OpenProfile at its default of False, so a logged
            ' failure and a profile that did not open look the same to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    Public Function OTInitialized() As Boolean
        Dim sProcName As String = ""
        ' Both flags start False, so if the status call fails before setting them, the method
        ' reports not initialized.
        Dim bInitialized As Boolean
        Dim bErrState As Boolean
        Try

            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'REQ/RESPONSE
            moWalkForward.OTStatus(bInitialized, bErrState)
            ' Only bInitialized is read after the status call; bErrState is passed but not used
            ' further.
            OTInitialized = bInitialized
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads the path from the host on each call.
    ''' </summary>
    Public Function OTPath() As String
        Dim sProcName As String = ""
        Try
            ' If the call fails and is swallowed, OTPath returns Nothing rather than an empty
            ' string.
            OTPath = moWalkForward.OTPath()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Forwards with no arguments and returns nothing to the caller.
    ''' </summary>
    Public Sub ProcessCommands()
        Dim sProcName As String = ""
        Try

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'SEND TO OTCORE
            moWalkForward.ProcessCommands()
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Pass-through to the host with no arguments, reusing the same reference.
    ''' </summary>
    Public Sub ReOpenProfile()
        Dim sProcName As String = ""
        Try

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'SEND TO OTCORE
            moWalkForward.ReOpenProfile()
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Takes seven flags, while the host call takes fourteen; the other seven are fixed below, so
    ''' callers cannot change them through this wrapper.
    ''' </summary>
    Public Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, ByVal bConfirmOrders As Boolean, ByVal bDownloadData As Boolean, ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, ByVal bTrain As Boolean)
        Dim sProcName As String = ""
        ' Argument positions: 1 to 4 carry bUpdateCOT, bUpdatePortfolio, bConfirmOrders and
        ' bDownloadData; 5 and 6 are False; 7 and 8 carry bAnalyze and bForceALL; 9 is True; 10
        ' carries bTrain; 11 to 13 are False; 14 is True.
        Try
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'SEND TO OTCORE
            moWalkForward.RunToDo(bUpdateCOT, bUpdatePortfolio, bConfirmOrders, bDownloadData, False, False, bAnalyze, bForceALL, True, bTrain, False, False, False, True)
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    '
    'PROPERTIES######################################################################################################
    '
    Public ReadOnly Property FloatingBackTestPeriod() As Boolean
        Get
            ' Each read asks the host again, so the value can differ between two reads. A
            ' swallowed failure returns False.
            Dim sProcName As String = ""
            Try
                FloatingBackTestPeriod = moWalkForward.FloatingBackTestPeriod


            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Live read from the host like the other properties; it returns False if the call fails and is
    ''' swallowed.
    ''' </summary>
    Public ReadOnly Property LimitDataToFTBTPeriod() As Boolean
        Get
            Dim sProcName As String = ""
            Try
                LimitDataToFTBTPeriod = moWalkForward.LimitDataToFTBTPeriod


            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Live read from the host; it returns Nothing when a failure is swallowed.
    ''' </summary>
    Public ReadOnly Property ProfileDBPath() As String
        Get
            Dim sProcName As String = ""
            Try
                ProfileDBPath = moWalkForward.ProfileDBPath

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reflects the host's current profile on each read, for example after OpenProfile or
    ''' ReOpenProfile; it returns Nothing when a failure is swallowed.
    ''' </summary>
    Public ReadOnly Property ProfileName() As String
        Get
            Dim sProcName As String = ""
            Try
                ProfileName = moWalkForward.ProfileName


            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
    End Property


End Class
