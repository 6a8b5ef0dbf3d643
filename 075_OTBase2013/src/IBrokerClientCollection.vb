' Declares the contract for broker clients stored under a broker name string, with add, remove,
' lookup and clear operations. Clients returns them as an array and NumClients gives their count.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("3CE730CA-13DD-439A-AD96-830CE69CE451")> Public Interface IBrokerClientCollection
    Sub ClearClients()
    Sub RemoveClient(ByVal sBrokerName As String)
    Function ContainsClient(ByVal sBrokerName As String) As Boolean
    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)


    '------------------------------------------------------------------------
    '   Generic drill downs
    Default Property Client(ByVal sBrokerName As String) As IBrokerClient
    ReadOnly Property Clients() As IBrokerClient()
    ReadOnly Property NumClients() As Integer
End Interface
