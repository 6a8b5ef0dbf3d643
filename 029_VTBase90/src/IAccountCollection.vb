Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

''' <summary>
''' Each account is stored under the name passed to AddAccount. That key can differ from the
''' account's own AccountName property.
''' </summary>
<Guid("90B46A13-720C-4F93-BD42-563B03CAA75B")> Public Interface IAccountCollection

    'Used to clear the collection
    Sub ClearAccounts()
    ''' <summary>
    ''' RemoveAccount takes the key, not an IAccount object.
    ''' </summary>
    Sub RemoveAccount(ByVal sAccountName As String)
    Function ContainsAccount(ByVal sAccountName As String) As Boolean

    'Used to add a account to the collection =(AccountName, Account)
    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)

    'used by client to get a list of all account names in the collection
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer

    'set the default account. only one account can be the default account
    'that is the one picked to be used for trading unless the user explicitly
    'chooses a different account ANd gets the OK or FROM to do so
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

    'Here is the collection
    Default Property Account(ByVal sAccountName As String) As IAccount

    'Here is a convenience property to get the default account
    ReadOnly Property DefaultAccount() As IAccount

    'read only collection. cannot be used to add items to our propertybag private data list
    ReadOnly Property Accounts() As List(Of IAccount)

    'Here is the number of accounts
    ReadOnly Property NumAccounts() As Integer


End Interface
