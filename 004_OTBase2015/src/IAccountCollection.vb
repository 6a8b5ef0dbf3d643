' Stores accounts keyed by name with one default account; GetAccountNames fills a caller array
' ByRef and returns an Integer count, and SetDefaultAccount returns a Boolean.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("D6AEBD34-855D-4E94-8D57-2900DBEC2C3B")> Public Interface IAccountCollection
	Sub ClearAccounts()
    Sub RemoveAccount(ByVal sAccountName As String)
    Function ContainsAccount(ByVal sAccountName As String) As Boolean
    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)
    Default Property Account(ByVal sAccountName As String) As IAccount
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
	ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property Accounts() As List(Of IAccount)
    ReadOnly Property NumAccounts() As Integer
End Interface
