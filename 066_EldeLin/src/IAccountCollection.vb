' Declares a set of IAccount objects keyed by account name, with one of them marked as default.
' The indexer, ContainsAccount, RemoveAccount and SetDefaultAccount all take that name as their
' key. GetAccountNames fills a ByRef array and also returns an Integer.
Imports System.Runtime.InteropServices

<GuidAttribute("A4835FA7-38E8-4D37-87DF-D85052238146")> _
Public Interface IAccountCollection
  Sub ClearAccounts()
  Sub RemoveAccount(ByVal sAccountName As String)
  Function ContainsAccount(ByVal sAccountName As String) As Boolean
  Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)
  Function GetAccountNames(ByRef asAccountNames() As String) As Integer
  Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

  Default Property Account(ByVal sAccountName As String) As IAccount
  ReadOnly Property DefaultAccount() As IAccount
  ReadOnly Property Accounts() As List(Of IAccount)
  ReadOnly Property NumAccounts() As Integer
End Interface
