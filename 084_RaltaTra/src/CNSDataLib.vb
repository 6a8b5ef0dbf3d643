' Sets up and tears down state that lives outside any instance, so every instance of this COM
' class and the rest of the library see the same values. Initialize, or the smaller InitializeEx,
' fills paths, INI file names and shared managers. ReInitialize only refreshes a security object
' that already exists, and Terminate stops the thread pool and then the globals. Every member
' guards its work the same way: an exception filter decides whether to catch, and LogError then
' records the managed stack together with the native details the filter gathered.
Option Strict Off
Option Explicit On

Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports OSUtility.modMRUList
Imports OSUtility.modUtilityMain
Imports System.Runtime.InteropServices

''' <summary>
''' The two GUIDs fix the class and interface identities that COM clients bind to, so changing them
''' breaks existing registrations.
''' </summary>
<ComClass("33D93F94-026D-4091-85B6-2B7C7DD37441", "8896973B-44E0-4CC9-BAA4-A58FABA99EDB")> Public Class CNSDataLib
    ''' <summary>
    ''' Other members depend on the state set here. The steps run in order: cache arguments, set up
    ''' security, INI names, thread pool, vendor utilities, computer id, options manager. A failure
    ''' at any step leaves the later steps undone.
    ''' </summary>
    Public Sub Initialize(ByVal sAppPath As String, ByVal sDataRootPath As String, ByVal oDPMgr As EldeLin.IOTDPMgr, ByVal oIndiLib As EldeLin.CIndicatorLibBase, ByVal oLanbeTro As EldeLin.IOTLanbeTro)
        Const sPROCEDURE As String = "CNSDataLib.Initialize"

        Dim sMessage As String = String.Empty

        Try

            'cache paths
            gsPath = sAppPath
            gsRootPath = sDataRootPath

            'set up DataProcessing manager and related
            goDPMgr = oDPMgr
            goIndiLib = oIndiLib
            goLanbeTro = oLanbeTro

            'check if security has not been set before
            If goSecurity Is Nothing Then
                goSecurity = New CSecurity
            End If
            'Initialize the security
            goSecurity.Initialize()

            gsDalrizaINI = GetDalrizaIniFile()
            ' The name is built by plain concatenation, e.g. C:\App gives C:\App\OmniData.INI.
            gsOmniDataINI = sAppPath & "\OmniData.INI"

            'make sure the CThreadPool is initialized
            CThreadPool.Initialize("", 30000)

            InitializeVendorUtils()
            'Set the ComputerId
            SetComputerId()

            ' The manager is stored globally only after its Initialize returns, so a failure there
            ' leaves goOptionsTelvoDexager at its previous value instead of a partly set-up
            ' instance.
            Dim oOptionsTelvoDexager As COptionsTelvoDexager = New COptionsTelvoDexager
            oOptionsTelvoDexager.Initialize(sDataRootPath)
            goOptionsTelvoDexager = oOptionsTelvoDexager
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            ' The log text joins the managed stack trace with whatever sMessage holds after the
            ' filter ran.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets only the application path, the INI names, the thread pool and vendor utilities. It
    ''' leaves the data root, the managers, security, the computer id and the options manager
    ''' untouched.
    ''' </summary>
    Public Sub InitializeEx(ByVal sAppPath As String)
        Const sPROCEDURE As String = "CNSDataLib.InitializeEx"

        Dim sMessage As String = String.Empty

        Try

            'cache paths
            gsPath = sAppPath

            gsDalrizaINI = GetDalrizaIniFile()
            gsOmniDataINI = sAppPath & "\OmniData.INI"

            'make sure the CThreadPool is initialized
            CThreadPool.Initialize("", 30000)

            InitializeVendorUtils()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' Reruns security set-up only when a security object already exists; with none it returns at
    ''' once without creating one.
    ''' </summary>
    Public Sub ReInitialize()
        Const sPROCEDURE As String = "CNSDataLib.ReInitialize"

        Dim sMessage As String = String.Empty

        Try

            If goSecurity Is Nothing Then Exit Sub
            goSecurity.Initialize()


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' The thread pool stops before TerminateGlobals. If the pool's Terminate throws and the filter
    ''' catches it, TerminateGlobals is skipped.
    ''' </summary>
    Public Sub Terminate()
        Const sPROCEDURE As String = "CNSDataLib.Terminate"

        Dim sMessage As String = String.Empty

        Try

            CThreadPool.Terminate()

            TerminateGlobals()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' SilentReport is assigned before InitError runs, so the setting is already in place when the
    ''' error module initializes.
    ''' </summary>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String, ByVal bSilentReport As Boolean)
        Const sPROCEDURE As String = "CNSDataLib.InitError"
        Dim sMessage As String = String.Empty

        Try
            modOTError.SilentReport = bSilentReport
            modOTError.InitError(sPath, sLogFileName)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' If the call throws and the filter catches it, the function returns False, the default for an
    ''' unassigned Boolean result.
    ''' </summary>
    Public Function ErrorOccurred() As Boolean
        Const sPROCEDURE As String = "CNSDataLib.ErrorOccurred"
        Dim sMessage As String = String.Empty
        Try

            ErrorOccurred = modOTError.ErrorOccurred()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try
    End Function

    Public Sub ResetError()
        Const sPROCEDURE As String = "CNSDataLib.ResetError"
        Dim sMessage As String = String.Empty
        Try

            modOTError.ResetError()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' Raises -1 when bErrorHasBeenSolved is True and -2 otherwise, sending it through the same
    ''' filter-and-log path every other member uses. IIf evaluates both numbers and returns an
    ''' Object, hence the CInt.
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Const sPROCEDURE As String = "CNSDataLib.TestErrorHandling"
        Dim sMessage As String = String.Empty

        Try

            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CLoadSaveLib.TestErrorHandling", "Testing error handling")

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' The getter is wrapped in the error pattern but the setter writes the shared flag directly,
    ''' so a value set through one instance is seen by all.
    ''' </summary>
    Public Property ServerScans() As Boolean
        Get
            Const sPROCEDURE As String = "CNSDataLib.ServerScans Get"

            Dim sMessage As String = String.Empty

            Try

                ServerScans = gbServerScans
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            gbServerScans = bValue
        End Set
    End Property

    ''' <summary>
    ''' The handle is stored and returned as given, with no check that it refers to a live window.
    ''' </summary>
    Public Property AppWindow() As IntPtr
        Get
            Const sPROCEDURE As String = "CNSDataLib.AppWindow Get"

            Dim sMessage As String = String.Empty

            Try

                AppWindow = gnAppWindow
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
            End Try
        End Get
        Set(ByVal Value As IntPtr)
            gnAppWindow = Value
        End Set
    End Property
    Public Property FLAppWindow() As IntPtr
        Get
            Const sPROCEDURE As String = "CNSDataLib.FLAppWindow Get"

            Dim sMessage As String = String.Empty

            Try

                FLAppWindow = gnFLAppWindow
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
            End Try
        End Get
        Set(ByVal Value As IntPtr)
            gnFLAppWindow = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns whichever manager was last stored in the shared variable, whether through this
    ''' property on any instance or elsewhere.
    ''' </summary>
    Public Property GroupsManager() As CCustomGroupManager
        Get
            Const sPROCEDURE As String = "CNSDataLib.GroupsManager Get"

            Dim sMessage As String = String.Empty

            Try

                GroupsManager = goGroupsManager
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
            End Try
        End Get
        Set(ByVal Value As CCustomGroupManager)
            goGroupsManager = Value
        End Set
    End Property

End Class
