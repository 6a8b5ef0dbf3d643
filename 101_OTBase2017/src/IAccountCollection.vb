' Declares a COM-visible collection of IAccount objects keyed by account name. Accounts are added,
' removed and looked up by name, and one can be marked as the default. GetAccountNames fills a
' caller-supplied array by reference and returns a count.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("A24C7186-C947-44F1-9FAB-7C4514F75258")> _
Public Interface IAccountCollection

#Region " Public Methods "


#Region " Updating Methods "
    Sub ClearAccounts()

    Sub RemoveAccount(ByVal sAccountName As String)
    Function ContainsAccount(ByVal sAccountName As String) As Boolean
    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)
    Function GetAccountNames(ByRef asAccountNames As String()) As Integer
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
#End Region
#End Region

#Region " Properties "

    Default Property Account(ByVal sAccountName As String) As IAccount
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property Accounts() As List(Of IAccount)
    ReadOnly Property NumAccounts() As Integer
#End Region

End Interface
