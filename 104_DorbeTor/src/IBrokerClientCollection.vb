' Holds IBrokerClient objects keyed by broker name. It offers add, remove, contains and clear
' operations, a default indexer by name, an array of all clients through Clients, and a count
' through NumClients.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("55A72D59-0C55-4B82-A19D-7456CD961874")>
Public Interface IBrokerClientCollection

    Sub ClearClients()

    Sub RemoveClient(ByVal sBrokerName As String)

    Function ContainsClient(ByVal sBrokerName As String) As Boolean

    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)

    Default Property Client(ByVal sBrokerName As String) As IBrokerClient

    ReadOnly Property Clients() As IBrokerClient()

    ReadOnly Property NumClients() As Integer

End Interface
