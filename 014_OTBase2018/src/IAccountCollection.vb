' Holds accounts keyed by name and tracks one default among them. GetAccountNames fills a caller's
' array through ByRef and returns the count, and SetDefaultAccount reports by Boolean whether the
' name was accepted.
Imports System.Runtime.InteropServices

<Guid("2BB1E581-4E7E-48C8-B832-E9BFCAD0896A")>
Public Interface IAccountCollection
    Sub ClearAccounts()
    Sub RemoveAccount(ByVal sAccountName As String)
    Function ContainsAccount(ByVal sAccountName As String) As Boolean
    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

    Readonly Property DefaultAccount() As IAccount
    Readonly Property Accounts() As List(Of IAccount)
    Readonly Property NumAccounts() As Integer
    Default Property Account(ByVal sAccountName As String) As IAccount
End Interface
