Option Explicit On

Imports System.Runtime.InteropServices


''' <summary>
''' The fixed Guid keeps the COM identity stable.
''' </summary>
<Guid("8865FA04-903E-463F-B0FE-2F70D3B5DEC8")>
Public Interface IBrokerClientCollection

    '
    '   Methods
    Sub ClearClients()
    Sub RemoveClient(ByVal sBrokerName As String)
    Function ContainsClient(ByVal sBrokerName As String) As Boolean

    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)

    '
    '   Properties
    Default Property Client(ByVal sBrokerName As String) As IBrokerClient

    ''' <summary>
    ''' Clients is an array, while IAccountCollection.Accounts is a List, so code written for one
    ''' cannot be dropped into the other.
    ''' </summary>
    ReadOnly Property Clients() As IBrokerClient()
    ReadOnly Property NumClients() As Integer
End Interface
