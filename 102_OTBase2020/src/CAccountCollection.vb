' Keeps a name-keyed set of IAccount objects behind a ReaderWriterLockSlim. Many readers can query
' it at once, while adding, removing, clearing and changing the default take the lock exclusively.
' Every member is Private, so callers reach it only through IAccountCollection. Each member
' releases the lock in a Finally, so an exception inside never leaves it held. The default account
' is not stored on its own; it is the DefaultAccount flag on each account, which SetDefaultAccount
' resets and the DefaultAccount property reads back.
Imports System.Threading

Public Class CAccountCollection
    Implements IAccountCollection

    Private mcolAccounts As Dictionary(Of String, IAccount)
    Private moAccountsLock As ReaderWriterLockSlim

#Region "ICAccounts interface"

    Private Sub AddAccount(sAccountName As String, oAccount As IAccount) Implements IAccountCollection.AddAccount
        moAccountsLock.EnterWriteLock()
        Try
            'add it if it doesn't already exist...
            If Not mcolAccounts.ContainsKey(sAccountName) Then
                ' A duplicate name is ignored and the account already stored under it is kept, so
                ' Dictionary.Add never throws for a repeated key here.
                mcolAccounts.Add(sAccountName, oAccount)
            End If
        Finally
            moAccountsLock.ExitWriteLock()
        End Try
    End Sub

    Private Sub ClearAccounts() Implements IAccountCollection.ClearAccounts
        moAccountsLock.EnterWriteLock()
        Try
            mcolAccounts.Clear()
        Finally
            moAccountsLock.ExitWriteLock()
        End Try
    End Sub

    Private Function ContainsAccount(sAccountName As String) As Boolean Implements IAccountCollection.ContainsAccount
        moAccountsLock.EnterReadLock()
        Try
            Return mcolAccounts.ContainsKey(sAccountName)
        Finally
            moAccountsLock.ExitReadLock()
        End Try
    End Function

    Private Sub RemoveAccount(sAccountName As String) Implements IAccountCollection.RemoveAccount
        moAccountsLock.EnterWriteLock()
        Try
            ' Removing a name that is not present does nothing.
            If mcolAccounts.ContainsKey(sAccountName) Then
                mcolAccounts.Remove(sAccountName)
            End If
        Finally
            moAccountsLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the count, but the array is reallocated only when the count is above zero. With no
    ''' accounts, the caller's array is left as passed in and 0 is returned. With three accounts it
    ''' becomes indexes 0 to 2, in the dictionary's key order.
    ''' </summary>
    Private Function GetAccountNames(ByRef asAccountNames() As String) As Integer Implements IAccountCollection.GetAccountNames
        moAccountsLock.EnterReadLock()
        Try
            If mcolAccounts.Count > 0 Then
                ReDim asAccountNames(0 To mcolAccounts.Count - 1)
                mcolAccounts.Keys.CopyTo(asAccountNames, 0)
            End If
            Return mcolAccounts.Count
        Finally
            moAccountsLock.ExitReadLock()
        End Try
    End Function

    ''' <summary>
    ''' Clears every flag before setting the named one, all under the write lock, so DefaultAccount
    ''' readers cannot see the in-between state. An unknown name changes no flag, and the function
    ''' falls through to its default return of False.
    ''' </summary>
    Private Function SetDefaultAccount(sAccountName As String) As Boolean Implements IAccountCollection.SetDefaultAccount
        Dim oAcct As IAccount

        moAccountsLock.EnterWriteLock()
        Try
            If mcolAccounts.ContainsKey(sAccountName) Then
                For Each oAcct In mcolAccounts.Values
                    oAcct.DefaultAccount = False
                Next
                oAcct = mcolAccounts.Item(sAccountName)
                oAcct.DefaultAccount = True
                Return True
            End If
        Finally
            moAccountsLock.ExitWriteLock()
        End Try

    End Function

    Private Property Item(sAccountName As String) As IAccount Implements IAccountCollection.Item
        Get
            moAccountsLock.EnterReadLock()
            Try
                ' An unknown name yields Nothing rather than an exception.
                If mcolAccounts.ContainsKey(sAccountName) Then
                    Return mcolAccounts.Item(sAccountName)
                Else
                    Return Nothing
                End If
            Finally
                moAccountsLock.ExitReadLock()
            End Try
        End Get
        Set(value As IAccount)
            moAccountsLock.EnterWriteLock()
            Try
                ' The setter only replaces an existing entry, so it can never add a name; unknown
                ' names are silently ignored.
                If mcolAccounts.ContainsKey(sAccountName) Then
                    mcolAccounts.Item(sAccountName) = value
                End If
            Finally
                moAccountsLock.ExitWriteLock()
            End Try
        End Set
    End Property

    Private ReadOnly Property Accounts As List(Of IAccount) Implements IAccountCollection.Accounts
        Get
            ' A new list is built so the caller can iterate after the lock is released; changing
            ' the list leaves the collection untouched, though the account objects are shared.
            Dim arrAccounts As New List(Of IAccount)

            moAccountsLock.EnterReadLock()
            Try
                If mcolAccounts.Count > 0 Then
                    arrAccounts.AddRange(mcolAccounts.Values)
                End If
            Finally
                moAccountsLock.ExitReadLock()
            End Try

            Return arrAccounts
        End Get
    End Property

    Private ReadOnly Property DefaultAccount As IAccount Implements IAccountCollection.DefaultAccount
        Get
            Dim oAccount As IAccount

            moAccountsLock.EnterReadLock()
            Try
                ' Returns the first flagged account in dictionary order, or Nothing when none is
                ' flagged.
                For Each oAccount In mcolAccounts.Values
                    If oAccount.DefaultAccount Then Return oAccount
                Next
            Finally
                moAccountsLock.ExitReadLock()
            End Try

            Return Nothing

        End Get
    End Property

    Private ReadOnly Property NumAccounts As Integer Implements IAccountCollection.NumAccounts
        Get
            moAccountsLock.EnterReadLock()
            Try
                Return mcolAccounts.Count
            Finally
                moAccountsLock.ExitReadLock()
            End Try
        End Get
    End Property

#End Region

End Class
