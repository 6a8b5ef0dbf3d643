' Keeps trading accounts keyed by account name, with add, remove, lookup and clear operations and
' one account flagged as the default.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("306D7622-CFFE-4FF1-B5C9-320FC4201539")>
Public Interface IAccountCollection

    '
    '   Methods
    Sub ClearAccounts()
    Sub RemoveAccount(ByVal sAccountName As String)
    Function ContainsAccount(ByVal sAccountName As String) As Boolean

    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)
    ''' <summary>
    ''' The names array is passed ByRef so the implementation can allocate or resize it; an Integer
    ''' result comes back alongside it.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer

    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

    '
    '   Properties
    Default Property Account(ByVal sAccountName As String) As IAccount

    ReadOnly Property DefaultAccount() As IAccount

    ReadOnly Property Accounts() As List(Of IAccount)
    ReadOnly Property NumAccounts() As Integer
End Interface
