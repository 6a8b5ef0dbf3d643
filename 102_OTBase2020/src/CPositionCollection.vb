' Keeps position managers in a dictionary. Each manager is keyed by a composite string of account,
' symbol, country, exchange and symbol type, and a reader-writer lock lets many readers query at
' once while writes are exclusive. Add, remove and the keyed item accessors build the key through
' Key and then touch the dictionary under the write or read lock. Lookups by ID and by account
' instead scan the values under a read lock and match ignoring case. Account counts and symbol
' lists start from PositionsByAccount, and the sub-position views flatten the Positions snapshot,
' so the lock is held only while copying and never while the managers themselves are called.
Imports System
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Threading

Public Class CPositionCollection
    Inherits MarshalByRefObject
    Implements IPositionCollection

    'Collection to hold position objects
    Private mcolPositions As Dictionary(Of String, IPositionManager)
    'Collection Locks
    Private moPositionsLock As ReaderWriterLockSlim

    Private Sub IPositionCollection_AddPosition(oPositionMgr As IPositionManager) Implements IPositionCollection.AddPosition
        ' The key is built before the lock is taken, so the manager's properties are read outside
        ' the write lock.
        Dim sKey As String = Key(oPositionMgr.AccountName, oPositionMgr.Symbol, oPositionMgr.Country, oPositionMgr.Exchange, oPositionMgr.SymbolType)

        moPositionsLock.EnterWriteLock()
        Try
            ' A second manager with the same key is silently ignored and the first one stays;
            ' without this check Dictionary.Add would throw on the duplicate.
            If Not mcolPositions.ContainsKey(sKey) Then

                mcolPositions.Add(sKey, oPositionMgr)

            End If
        Finally
            moPositionsLock.ExitWriteLock()
        End Try

    End Sub

    Private Sub IPositionCollection_ClearPositions() Implements IPositionCollection.ClearPositions
        moPositionsLock.EnterWriteLock()
        Try
            mcolPositions.Clear()
        Finally
            moPositionsLock.ExitWriteLock()

        End Try

    End Sub

    ''' <summary>
    ''' Builds the same composite key as AddPosition, so all five values must match what the stored
    ''' manager reported when it was added.
    ''' </summary>
    Private Function IPositionCollection_ContainsPosition(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As Boolean Implements IPositionCollection.ContainsPosition
        Dim sKey As String = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

        moPositionsLock.EnterReadLock()
        Try
            Return mcolPositions.ContainsKey(sKey)
        Finally
            moPositionsLock.ExitReadLock()

        End Try

    End Function

    ''' <summary>
    ''' Scans every manager for one whose ID equals sID ignoring case, because the dictionary is
    ''' keyed by the composite key and not by the ID.
    ''' </summary>
    Private Function IPositionCollection_ContainsPosition(sID As String) As Boolean Implements IPositionCollection.ContainsPosition

        Dim o As IEnumerable(Of IPositionManager)

        moPositionsLock.EnterReadLock()
        Try
            ' ToList materialises the matches while the lock is held; a deferred query would
            ' otherwise run after ExitReadLock with no protection.
            o = (From IPositionManager As IPositionManager In mcolPositions.Values
                 Where StrComp(IPositionManager.ID, sID, CompareMethod.Text) = 0
                 Select IPositionManager).ToList()
        Finally
            moPositionsLock.ExitReadLock()

        End Try

        ' When nothing matches, the function falls through to its default return value of False.
        If Not o Is Nothing AndAlso o.Count > 0 Then
            Return True
        End If

    End Function

    'Return positions by Account
    Private Function PositionsByAccount(sAccountName As String) As List(Of IPositionManager) Implements IPositionCollection.PositionsByAccount
        ' Matches AccountName ignoring case through StrComp with Text compare, so "Acct1" and
        ' "ACCT1" select the same managers. The result is a new list that the caller owns, and it
        ' is empty rather than Nothing when nothing matches.
        Dim o As IEnumerable(Of IPositionManager)

        Dim colPositions As New List(Of IPositionManager)

        moPositionsLock.EnterReadLock()
        Try
            o = (From IPositionManager As IPositionManager In mcolPositions.Values
                 Where StrComp(IPositionManager.AccountName, sAccountName, CompareMethod.Text) = 0
                 Select IPositionManager).ToList()
        Finally
            moPositionsLock.ExitReadLock()
        End Try
        If Not o Is Nothing AndAlso o.Count > 0 Then
            colPositions.AddRange(o)
        End If

        Return colPositions

    End Function

    Private Sub IPositionCollection_RemovePosition(oPositionMgr As IPositionManager) Implements IPositionCollection.RemovePosition
        ' Removal is by composite key, so whatever manager is stored under the same account,
        ' symbol, country, exchange and type is removed, even if it is a different object from
        ' oPositionMgr.
        Dim sKey As String = Key(oPositionMgr.AccountName, oPositionMgr.Symbol, oPositionMgr.Country, oPositionMgr.Exchange, oPositionMgr.SymbolType)

        moPositionsLock.EnterWriteLock()
        Try
            If mcolPositions.ContainsKey(sKey) Then

                'END OF AN ERA - NO MORE ACTIVE STATUS IN POSITION COLLECTION - POSITIONS 
                'MUST STAY AND BE MANAGED IN POSITIONS COLLECTION - HISTORIC AND ACTIVE WILL NOW
                'BE A PROPERTY OF POSITIONMANAHER, AND ORGANISATION OF DATA WILL BE DONE BY SELECTION AT HIGHER LEVEL

                mcolPositions.Remove(sKey)

            End If
        Finally
            moPositionsLock.ExitWriteLock()

        End Try

    End Sub

    'Counting functions from Portfolio Positions collection
    Private Function IPositionCollection_NumActive(sAccountName As String) As Integer Implements IPositionCollection.NumActive

        Dim lCounter As Integer

        ' Sums each manager's own NumActive over a snapshot of the account's managers. For
        ' example, managers reporting 2 and 3 give 5, and an unknown account gives 0.
        For Each oPositionMgr As IPositionManager In PositionsByAccount(sAccountName)
            lCounter = lCounter + oPositionMgr.NumActive()
        Next

        Return lCounter

    End Function

    Private Function IPositionCollection_NumPending(sAccountName As String) As Integer Implements IPositionCollection.NumPending

        Dim lCounter As Integer

        ' Same summation as NumActive but over NumPending; the lock is not held while the managers
        ' are asked.
        For Each oPositionMgr As IPositionManager In PositionsByAccount(sAccountName)
            lCounter = lCounter + oPositionMgr.NumPending()
        Next

        Return lCounter

    End Function

    Private Function IPositionCollection_GetSymbols(sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IPositionCollection.GetSymbols

        ' Counts the entries written so far and doubles as the upper bound for the next ReDim.
        Dim lCount As Integer

        'This will collect ALL outstanding symbols in the requested account including pended
        For Each oPositionMgr As IPositionManager In PositionsByAccount(sAccountName)

            ' Each pass grows all four arrays to lCount + 1 elements so they stay parallel; with
            ' three managers each array ends with three elements and 3 is returned. No
            ' de-duplication is done, so two managers for one symbol on different exchanges both
            ' appear. With no managers the arrays are left as the caller passed them and 0 is
            ' returned.
            ReDim Preserve asSymbols(lCount)
            ReDim Preserve asCountries(lCount)
            ReDim Preserve asExchanges(lCount)
            ReDim Preserve anSymbolTypes(lCount)

            asSymbols(lCount) = oPositionMgr.Symbol
            asCountries(lCount) = oPositionMgr.Country
            asExchanges(lCount) = oPositionMgr.Exchange
            anSymbolTypes(lCount) = oPositionMgr.SymbolType
            lCount += 1

        Next

        Return lCount

    End Function

    'Return the position object
    Private Property Item(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As IPositionManager Implements IPositionCollection.Item
        Get
            Dim sKey As String = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

            moPositionsLock.EnterReadLock()
            Try
                ' Returns Nothing for an unknown key instead of letting the dictionary indexer
                ' throw.
                If mcolPositions.ContainsKey(sKey) Then
                    Return mcolPositions(sKey)
                Else
                    Return Nothing
                End If
            Finally
                moPositionsLock.ExitReadLock()

            End Try

        End Get

        Set(value As IPositionManager)
            Dim sKey As String = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

            moPositionsLock.EnterWriteLock()
            Try
                ' Only replaces an existing entry; setting an unknown key does nothing, so new
                ' managers must go through AddPosition. The key is not recomputed from value, so
                ' the entry stays under the old key even if value describes a different symbol.
                If mcolPositions.ContainsKey(sKey) Then
                    mcolPositions(sKey) = value
                End If
            Finally
                moPositionsLock.ExitWriteLock()

            End Try

        End Set

    End Property

    Private Property Item(ByVal sID As String) As IPositionManager Implements IPositionCollection.Item
        Get
            Dim t As IEnumerable(Of IPositionManager)

            moPositionsLock.EnterReadLock()
            Try
                ' If several managers share the ID ignoring case, the first in dictionary
                ' enumeration order is returned.
                t = (From IPositionManager As IPositionManager In mcolPositions.Values
                     Where StrComp(IPositionManager.ID, sID, CompareMethod.Text) = 0
                     Select IPositionManager).ToList()
            Finally
                moPositionsLock.ExitReadLock()
            End Try

            If Not t Is Nothing AndAlso t.Count > 0 Then
                Return t(0)
            End If

            Return Nothing

        End Get

        Set(value As IPositionManager)

            Dim oOldPosition As IPositionManager

            Dim t As IEnumerable(Of IPositionManager)

            ' The read lock is released before the keyed setter below takes the write lock, so the
            ' two locks are never held together.
            moPositionsLock.EnterReadLock()
            Try
                t = (From IPositionManager As IPositionManager In mcolPositions.Values
                     Where StrComp(IPositionManager.ID, sID, CompareMethod.Text) = 0
                     Select IPositionManager).ToList()
            Finally
                moPositionsLock.ExitReadLock()
            End Try

            If Not t Is Nothing AndAlso t.Count > 0 Then
                oOldPosition = t(0)
            End If

            If Not oOldPosition Is Nothing Then
                With oOldPosition
                    ' Stores value under the old manager's composite key through the keyed Item
                    ' setter; if no manager has the ID, nothing is stored.
                    Item(.AccountName, .Symbol, .Country, .Exchange, .SymbolType) = value
                End With


            End If
        End Set

    End Property

    '-------------------------------------------------------------------------------
    'Purpose:       Retrieve all positions in the collection
    'Inputs:            
    '-------------------------------------------------------------------------------
    Private ReadOnly Property Positions() As List(Of IPositionManager) Implements IPositionCollection.Positions
        Get

            ' Returns a fresh copy, so callers can enumerate without holding the lock and do not
            ' see later adds or removes.
            Dim colPositions As New List(Of IPositionManager)

            moPositionsLock.EnterReadLock()
            Try

                If mcolPositions.Count > 0 Then
                    colPositions.AddRange(mcolPositions.Values)
                End If
            Finally
                moPositionsLock.ExitReadLock()
            End Try

            Return colPositions

        End Get

    End Property

    Private ReadOnly Property SubPositions() As List(Of IPosition) Implements IPositionCollection.SubPositions
        Get

            Dim oPosition As IPosition
            Dim colPositions As New List(Of IPosition)

            'This will collect ALL positions in ALL portfolios in Collection
            For Each o As IPositionManager In Positions
                ' Flattens every manager's Positions into one list; the managers are read outside
                ' the lock, from the snapshot taken by Positions.
                For Each oPosition In o.Positions
                    colPositions.Add(oPosition)
                Next
            Next

            Return colPositions

        End Get

    End Property

    Private ReadOnly Property IPositionCollection_SubPositionsVB6() As IPosition() Implements IPositionCollection.SubPositionsVB6
        Get
            ' Declaring an upper bound of -1 makes a zero-length array, so callers get an empty
            ' array rather than Nothing when there are no sub-positions.
            Dim oPosition(-1) As IPosition
            Dim colPositions As List(Of IPosition) = SubPositions

            If colPositions.Count > 0 Then
                ' Sized to the list count, so 4 sub-positions give an upper bound of 3, and then
                ' filled in list order.
                ReDim oPosition(colPositions.Count - 1)
                colPositions.CopyTo(oPosition, 0)

            End If

            Return oPosition

        End Get

    End Property

    '-------------------------------------------------------------------------------
    'Purpose:       This will collect all positions for an account in all portfolio 
    '               objects in the collection
    'Inputs:            
    '-------------------------------------------------------------------------------
    Private ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
        Get

            Dim oPosition As IPosition
            Dim colPositions As New List(Of IPosition)

            'This will collect ALL positions in ALL portfolios in Collection for given account
            For Each o As IPositionManager In Positions
                ' Filters the snapshot by account name ignoring case, the same rule
                ' PositionsByAccount uses.
                If StrComp(o.AccountName, sAccountName, CompareMethod.Text) = 0 Then
                    For Each oPosition In o.Positions
                        colPositions.Add(oPosition)
                    Next
                End If
            Next

            Return colPositions

        End Get

    End Property

    Private ReadOnly Property IPositionCollection_SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
        Get

            ' Same empty-array handling as SubPositionsVB6, applied to the account-filtered list.
            Dim oPosition(-1) As IPosition
            Dim colPositions As List(Of IPosition) = SubPositionsByAccount(sAccountName)

            If colPositions.Count > 0 Then
                ReDim oPosition(colPositions.Count - 1)
                colPositions.CopyTo(oPosition, 0)

            End If

            Return oPosition

        End Get

    End Property

    '-------------------------------------------------------------------------------
    'Purpose:       Return the Number of position objects in the collection
    'Inputs:        
    '-------------------------------------------------------------------------------
    Private ReadOnly Property IPositionCollection_NumPositions() As Integer Implements IPositionCollection.NumPositions
        Get
            moPositionsLock.EnterReadLock()
            Try
                ' Counts managers, not the sub-positions they hold.
                Return mcolPositions.Count
            Finally
                moPositionsLock.ExitReadLock()
            End Try

        End Get

    End Property

    '-------------------------------------------------------------------------------
    'Purpose:       Return the Number of position objects in the collection
    'Inputs:        
    '-------------------------------------------------------------------------------
    Private ReadOnly Property IPositionCollection_NumPositionsByAccount(ByVal sAccountName As String) As Integer
        Get

            Dim colPositions As List(Of IPositionManager)

            ' Counts the account's managers through the same case-insensitive filter; an unknown
            ' account gives 0.
            colPositions = PositionsByAccount(sAccountName)

            Return colPositions.Count

        End Get

    End Property

    Private Function Key(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        ' Joins the five parts with hyphens, with the symbol type concatenated as its numeric
        ' value. For example, account ACC, symbol XYZ, country US, exchange EX and a type of value
        ' 1 give "ACC-XYZ-US-EX-1".
        Return sAccountName & "-" & sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType
    End Function

End Class
