' Keeps accounts in a name-keyed dictionary guarded by a reader/writer lock, so many threads can
' read while only one adds, removes, replaces or changes the default flag. Each IAccountCollection
' member takes the read or write lock, works on the dictionary, and releases the lock in Finally.
' Callers always get copies of names or lists, never the dictionary itself. The default-account
' flag lives on the IAccount objects; SetDefaultAccount sets it and DefaultAccount searches for
' it.
Option Strict Off
Option Explicit On

Imports System.Threading

Public Class CAccountCollection
  Implements IAccountCollection

  'This collection will be indexed by the account name.
  Private mcolAccounts As Generic.Dictionary(Of String, IAccount)

  ''' <summary>
  ''' The lock is built without recursion support, so code called while it is held must not call
  ''' back into this collection on the same thread. That includes the IAccount.DefaultAccount setter
  ''' under SetDefaultAccount.
  ''' </summary>
  Private moAccountsLock As ReaderWriterLockSlim

  Public Sub New()
    mcolAccounts = New Generic.Dictionary(Of String, IAccount)
    moAccountsLock = New ReaderWriterLockSlim
  End Sub

  ''' <summary>
  ''' A duplicate name is ignored silently and the first account stays. Use the Account property
  ''' setter to replace one.
  ''' </summary>
  Private Sub IAccountCollection_AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount) Implements IAccountCollection.AddAccount

    moAccountsLock.EnterWriteLock()

    Try
      If mcolAccounts.ContainsKey(sAccountName) = False Then
        mcolAccounts.Add(sAccountName, oAccount)
      End If
    Finally
      moAccountsLock.ExitWriteLock()
    End Try

  End Sub

  Private Sub IAccountCollection_ClearAccounts() Implements IAccountCollection.ClearAccounts

    moAccountsLock.EnterWriteLock()

    Try
      mcolAccounts.Clear()
    Finally
      moAccountsLock.ExitWriteLock()
    End Try

  End Sub

  Private Function IAccountCollection_ContainsAccount(ByVal sAccountName As String) As Boolean Implements IAccountCollection.ContainsAccount
    moAccountsLock.EnterReadLock()

    Try
      Return mcolAccounts.ContainsKey(sAccountName)
    Finally
      moAccountsLock.ExitReadLock()
    End Try

  End Function

  ''' <summary>
  ''' Removing an unknown name does nothing and raises no error.
  ''' </summary>
  Private Sub IAccountCollection_RemoveAccount(ByVal sAccountName As String) Implements IAccountCollection.RemoveAccount

    moAccountsLock.EnterWriteLock()

    Try
      If mcolAccounts.ContainsKey(sAccountName) Then
        mcolAccounts.Remove(sAccountName)
      End If
    Finally
      moAccountsLock.ExitWriteLock()
    End Try
  End Sub

  ''' <summary>
  ''' With zero accounts the caller's array is left as passed, so callers should loop on the
  ''' returned count rather than the array bound. With 3 accounts, ReDim(2) makes slots 0 to 2,
  ''' filled in dictionary order.
  ''' </summary>
  Private Function IAccountCollection_GetAccountNames(ByRef asAccountNames() As String) As Integer Implements IAccountCollection.GetAccountNames

    moAccountsLock.EnterReadLock()

    Try
      If (mcolAccounts.Count > 0) Then
        ReDim asAccountNames(mcolAccounts.Count - 1)
        mcolAccounts.Keys.CopyTo(asAccountNames, 0)
      End If

      Return mcolAccounts.Count

    Finally
      moAccountsLock.ExitReadLock()
    End Try

  End Function

  ''' <summary>
  ''' All flags are cleared and one is set under a single write lock, so readers never see two
  ''' defaults mid-change. An unknown name returns False and leaves every flag as it was.
  ''' </summary>
  Private Function IAccountCollection_SetDefaultAccount(ByVal sAccountName As String) As Boolean Implements IAccountCollection.SetDefaultAccount

    moAccountsLock.EnterWriteLock()

    Try
      If mcolAccounts.ContainsKey(sAccountName) Then
        For Each oAccount As IAccount In mcolAccounts.Values
          oAccount.DefaultAccount = False
        Next

        mcolAccounts.Item(sAccountName).DefaultAccount = True
        Return True
      End If

      Return False
    Finally
      moAccountsLock.ExitWriteLock()
    End Try
  End Function

  ''' <summary>
  ''' Get returns Nothing for an unknown name. Set only replaces an existing entry and never adds
  ''' one.
  ''' </summary>
  Private Property IAccountCollection_AccountItem(ByVal sAccountName As String) As IAccount Implements IAccountCollection.Account
    Get
      moAccountsLock.EnterReadLock()

      Try
        If mcolAccounts.ContainsKey(sAccountName) Then
          Return mcolAccounts.Item(sAccountName)
        Else
          Return Nothing
        End If
      Finally
        moAccountsLock.ExitReadLock()
      End Try

    End Get
    Set(ByVal oAccount As IAccount)

      moAccountsLock.EnterWriteLock()

      Try
        If mcolAccounts.ContainsKey(sAccountName) Then
          mcolAccounts.Item(sAccountName) = oAccount
        End If

      Finally
        moAccountsLock.ExitWriteLock()
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Returns a new list on each call, so changing the list does not change the collection, but the
  ''' entries are the same account objects.
  ''' </summary>
  Private ReadOnly Property IAccountCollection_Accounts() As System.Collections.Generic.List(Of IAccount) Implements IAccountCollection.Accounts
    Get
      Dim oAccounts As New System.Collections.Generic.List(Of IAccount)

      moAccountsLock.EnterReadLock()

      Try
        If (mcolAccounts.Count > 0) Then
          oAccounts.AddRange(mcolAccounts.Values)
        End If
      Finally
        moAccountsLock.ExitReadLock()
      End Try

      Return oAccounts
    End Get
  End Property

  ''' <summary>
  ''' Returns the first flagged account in dictionary order, or Nothing when none is flagged.
  ''' </summary>
  Private ReadOnly Property IAccountCollection_DefaultAccount() As IAccount Implements IAccountCollection.DefaultAccount
    Get
      moAccountsLock.EnterReadLock()

      Try

        For Each oAccount As IAccount In mcolAccounts.Values
          If oAccount.DefaultAccount Then
            Return oAccount
          End If
        Next
        Return Nothing
      Finally
        moAccountsLock.ExitReadLock()
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Returns the number of Accounts in the collection.
  ''' </summary>
  Private ReadOnly Property IAccountCollection_NumAccounts() As Integer Implements IAccountCollection.NumAccounts
    Get
      moAccountsLock.EnterReadLock()

      Try
        Return mcolAccounts.Count
      Finally
        moAccountsLock.ExitReadLock()
      End Try
    End Get
  End Property

End Class
