' Declares a set of accounts keyed by a name passed apart from the account: add, remove, test and
' clear entries, get or replace an account by name, list the names through a ByRef array, and mark
' one account as the default read back through DefaultAccount.
Option Strict Off
Option Explicit On 

Imports System.Collections.Generic
<System.Runtime.InteropServices.Guid("3C02FD9E-6329-4DE3-9D61-2AC358C8389B")> _
Public Interface IAccountCollection

#Region " Methods "

    Sub ClearAccounts()

    Sub RemoveAccount(sAccountName As String)

    Function ContainsAccount(sAccountName As String) As Boolean

    Sub AddAccount(sAccountName As String, oAccount As IAccount)

    Function GetAccountNames(ByRef asAccountNames() As String) As Integer

    Function SetDefaultAccount(sAccountName As String) As Boolean

#End Region 'Methods

#Region " Properties "

    Property Account(sAccountName As String) As IAccount

    ReadOnly Property DefaultAccount As IAccount

    ReadOnly Property Accounts As List(Of IAccount)

    ReadOnly Property NumAccounts As Integer

#End Region 'Properties

End Interface
