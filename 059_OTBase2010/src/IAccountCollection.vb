' Holds accounts keyed by account name, with add, remove, contains, clear and an indexer, plus one
' account chosen through SetDefaultAccount and read back through DefaultAccount.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("148234CD-3043-4C4B-B444-A68F3D878CAC")> _
Public Interface IAccountCollection
    Sub ClearAccounts()
    Sub RemoveAccount(ByVal sAccountName As String)
    Function ContainsAccount(ByVal sAccountName As String) As Boolean
    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)
    ''' <summary>
    ''' Fills the ByRef array with names and also returns an Integer.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames As String()) As Integer
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

    Default Property Account(ByVal sAccountName As String) As IAccount
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property Accounts() As List(Of IAccount)
    ReadOnly Property NumAccounts() As Integer
End Interface
