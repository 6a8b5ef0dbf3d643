' Declares the contract for a set of IAccount objects, each stored under a string account name,
' with operations to add, remove, look up and clear them and to mark one as the default. The name
' passed to AddAccount is the key that the indexer, ContainsAccount, RemoveAccount and
' SetDefaultAccount later take.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

'-----------------------------------------------------------------------------------------------------------
'   Interface used to define a collection of accounts
<Guid("5B5DA9BB-0A11-4A15-AF44-F08619CE160B")> Public Interface IAccountCollection
    Sub ClearAccounts()
    Sub RemoveAccount(ByVal sAccountName As String)
    Function ContainsAccount(ByVal sAccountName As String) As Boolean
    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

    '------------------------------------------------------------------------
    '   Generic drill downs
    Default Property Account(ByVal sAccountName As String) As IAccount
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property Accounts() As List(Of IAccount)
    ReadOnly Property NumAccounts() As Integer
End Interface
