' Keyed store of accounts by name; SetDefaultAccount marks one account as the default, and
' DefaultAccount reads it back.
Option Explicit On

<System.Runtime.InteropServices.Guid("DBE831DD-847F-4417-A039-3D201CC45B61")> Public Interface IAccountCollection

    Sub ClearAccounts()
    Sub RemoveAccount(ByVal sAccountName As String)
    Function ContainsAccount(ByVal sAccountName As String) As Boolean
    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)
    ''' <summary>
    ''' Fills the caller's array through ByRef, so the array passed in may be replaced; the method
    ''' also returns an Integer.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

    Default Property Account(ByVal sAccountName As String) As IAccount
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property Accounts() As System.Collections.Generic.List(Of IAccount)
    ReadOnly Property NumAccounts() As Integer

End Interface
