''' <summary>
''' Describes a store of accounts keyed by name, with add, remove, lookup and clear operations, a
''' default account chosen through SetDefaultAccount, and views of all accounts as a list, a name
''' array and a count.
''' </summary>
<Runtime.InteropServices.Guid("46F9AAE4-D691-4010-B630-0C1ADF6B015A")>
Public Interface IAccountCollection

  Sub ClearAccounts()
  Sub RemoveAccount(ByVal sAccountName As String)
  Function ContainsAccount(ByVal sAccountName As String) As Boolean
  Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)
  Function GetAccountNames(ByRef asAccountNames() As String) As Integer
  Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

  Default Property Account(ByVal sAccountName As String) As IAccount
  ReadOnly Property DefaultAccount As IAccount
  ReadOnly Property Accounts() As List(Of IAccount)
  ReadOnly Property NumAccounts As Integer

End Interface
