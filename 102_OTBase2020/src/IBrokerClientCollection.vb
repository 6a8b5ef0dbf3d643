' Holds broker clients keyed by broker name; the default Client property looks one up, and Clients
' returns all of them as an array.
Option Explicit On
Option Strict On

<System.Runtime.InteropServices.Guid("910953B9-FF10-4710-88E3-BEBD527B8E06")> Public Interface IBrokerClientCollection

    Sub ClearClients()
    Sub RemoveClient(ByVal sBrokerName As String)
    Function ContainsClient(ByVal sBrokerName As String) As Boolean
    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)

    Default Property Client(ByVal sBrokerName As String) As IBrokerClient
    ReadOnly Property Clients() As IBrokerClient()
    ReadOnly Property NumClients() As Integer

End Interface
