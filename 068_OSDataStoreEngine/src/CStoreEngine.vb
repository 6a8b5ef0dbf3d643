Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Collections
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.EnterpriseServices
Imports System.Threading
Imports EldeLin

''' <summary>
''' COM-visible class hosted as a COM+ serviced component.
''' </summary>
<ComClass("9D2DE779-FDB6-408A-B1B2-1F745492DD6B")> _
Public Class CStoreEngine
    Inherits System.EnterpriseServices.ServicedComponent
    Private moChannel As TcpChannel

    ''' <summary>
    ''' The channel's port is picked by the system (port 0), so the engine records the URL it is
    ''' published under in this file of the temp folder; OSDataStoreAPI's CDataStoreAPI reads it there.
    ''' </summary>
    Public Const ENGINE_URL_FILE As String = "OSDataStoreEngine.url"
    Public Const ENGINE_OBJECT_URI As String = "CStoreEngine"

    Public Sub Initialize()
        Dim sTest As String
        sTest = String.Empty
    End Sub

    Friend Sub InitializeRemoteChannel()
        Dim x As Hashtable
        x = New Hashtable

        Try
            x.Item("name") = ""  ' use default name
            ' Port 0 lets the system pick a free port, so two engines on one machine do not
            ' collide.
            x.Item("port") = 0   ' use any free port
            ' Only connections from the local machine are accepted, so the channel serves
            ' cross-process calls on this host alone.
            x.Item("rejectRemoteRequests") = True
            moChannel = New TcpChannel(x, Nothing, Nothing)
            ChannelServices.RegisterChannel(moChannel)
            ' Publishes this engine on the channel and records its URL for the clients.
            RemotingServices.Marshal(Me, ENGINE_OBJECT_URI)
            System.IO.File.WriteAllText(System.IO.Path.Combine(System.IO.Path.GetTempPath(), ENGINE_URL_FILE), moChannel.GetUrlsForUri(ENGINE_OBJECT_URI)(0))
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description & vbCrLf & "WARNING! OmniPilot application will not function properly.", True)
        End Try
    End Sub

    ''' <summary>
    ''' The published engine lives as long as its process, not for a remoting lease.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Protected Overrides Sub Construct(ByVal s As String)
        MsgBox(s)
    End Sub

    Public Sub Dispose1()
        Dim sNativeStack As String
        sNativeStack = String.Empty

        Try
            If Not moChannel Is Nothing Then
                System.IO.File.Delete(System.IO.Path.Combine(System.IO.Path.GetTempPath(), ENGINE_URL_FILE))
                RemotingServices.Disconnect(Me)
                moChannel.StopListening(Nothing)
                ChannelServices.UnregisterChannel(moChannel)
            End If
            moChannel = Nothing
            ' The channel is already released above, so finalization is not needed.
            GC.SuppressFinalize(Me)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Sub Test()
        Dim sNativeStack As String
        sNativeStack = String.Empty
        Try
            ' Runs on a pool thread so the caller returns without waiting for the message box
            ' to be dismissed.
            ThreadPool.QueueUserWorkItem(AddressOf ThreadProc)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    Public Shared Sub ThreadProc(ByVal stateInfo As [Object])
        Dim sNativeStack As String
        sNativeStack = String.Empty
        Try
            MsgBox("StoreEngine Process Id: " & System.Diagnostics.Process.GetCurrentProcess.Id)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
        ' No state object was passed to QueueUserWorkItem, so
        ' stateInfo is null.

    End Sub


End Class
