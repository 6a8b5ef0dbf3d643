' Declares a COM-visible collection of IBrokerClient objects keyed by broker name. It offers add,
' remove, contains and clear operations, a default indexed property to get or set a client by
' name, and an array of clients plus a count.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("1D859E65-165B-407C-9AEB-88AED27FE9EC")> _
Public Interface IBrokerClientCollection

#Region " Methods "

#Region " Methods "
    Sub ClearClients()
    Sub RemoveClient(ByVal sBrokerName As String)
    Function ContainsClient(ByVal sBrokerName As String) As Boolean
    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)
#End Region

#End Region

#Region "Properties"
    '''<summary>get/set a connection by name</summary>
    Default Property Client(ByVal sBrokerName As String) As IBrokerClient
    ReadOnly Property Clients() As IBrokerClient()
    ReadOnly Property NumClients() As Integer

#End Region

End Interface
