' Name-keyed set of broker clients; the default Client property indexes by broker name, and
' Clients returns them all as an array.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("91A0B24F-ECBA-4247-82AE-C227F6489429")> Public Interface IBrokerClientCollection
    Sub ClearClients()
    Sub RemoveClient(ByVal sBrokerName As String)
    Function ContainsClient(ByVal sBrokerName As String) As Boolean
    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)
    Default Property Client(ByVal sBrokerName As String) As IBrokerClient
    ReadOnly Property Clients() As IBrokerClient()
    ReadOnly Property NumClients() As Integer
End Interface
