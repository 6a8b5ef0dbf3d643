' Holds position managers keyed by their ID in a dictionary guarded by a reader-writer lock, so
' lookups, adds and removes by ID go straight to the dictionary rather than scanning. Account
' queries go through PositionsByAccount and the sub-position views go through the Positions
' snapshot. Both copy under the read lock and release it before any manager is asked for its own
' positions. Underlyer queries match account, symbol, country, exchange and symbol type, and can
' keep only sub-positions entered on or after a start date. Array forms wrap the list results for
' callers that need plain arrays.
Imports System
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Threading
Imports System.Collections.Specialized

Public Class CPositionHistCollection
    Inherits MarshalByRefObject
    Implements IPositionHistCollection

    'Collection to hold position objects
    Private mcolPositions As Dictionary(Of String, IPositionManager)

    'Collection Locks
    Private moPositionsLock As ReaderWriterLockSlim

    Private Sub IPositionHistCollection_AddPosition(oPositionMgr As IPositionManager) Implements IPositionHistCollection.AddPosition

        moPositionsLock.EnterWriteLock()
        Try
            ' A manager whose ID is already present is ignored and the stored one is kept;
            ' Dictionary.Add would otherwise throw.
            If Not mcolPositions.ContainsKey(oPositionMgr.ID) Then

                mcolPositions.Add(oPositionMgr.ID, oPositionMgr)

            End If
        Finally
            moPositionsLock.ExitWriteLock()
        End Try

    End Sub

    Private Sub IPositionHistCollection_ClearPositions() Implements IPositionHistCollection.ClearPositions

        moPositionsLock.EnterWriteLock()
        Try
            mcolPositions.Clear()
        Finally
            moPositionsLock.ExitWriteLock()
        End Try

    End Sub

    Private Function IPositionHistCollection_ContainsPosition(ByVal sID As String) As Boolean Implements IPositionHistCollection.ContainsPosition

        moPositionsLock.EnterReadLock()
        Try
            ' A direct dictionary lookup on the ID, so the match follows the dictionary's key
            ' comparison rather than the case-insensitive StrComp used for account names.
            Return mcolPositions.ContainsKey(sID)
        Finally
            moPositionsLock.ExitReadLock()
        End Try

    End Function

    'Return all positions for a given account
    Private Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager) Implements IPositionHistCollection.PositionsByAccount

        Dim o As IEnumerable(Of IPositionManager)

        Dim colPositions As New List(Of IPositionManager)

        moPositionsLock.EnterReadLock()
        Try
            ' ToList runs the query while the read lock is held. The list returned is a new one
            ' that the caller owns, and it is empty when the account has no managers.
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

    'Remove a position from the collection
    Private Sub IPositionHistCollection_RemovePosition(ByVal oPositionMgr As IPositionManager) Implements IPositionHistCollection.RemovePosition

        moPositionsLock.EnterWriteLock()
        Try
            ' Removes whatever is stored under oPositionMgr's ID, even if it is a different object
            ' with the same ID.
            If mcolPositions.ContainsKey(oPositionMgr.ID) Then
                mcolPositions.Remove(oPositionMgr.ID)
            End If
        Finally
            moPositionsLock.ExitWriteLock()
        End Try

    End Sub

    Private Function IPositionHistCollection_GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IPositionHistCollection.GetSymbols

        ' Tracks the symbols already written so that each symbol is listed once per call.
        Dim sString As New StringCollection
        Dim lCount As Integer

        'This will collect ALL outstanding symbols in the requested account includingpended
        For Each oPositionMgr As IPositionManager In PositionsByAccount(sAccountName)

            ' De-duplicates by symbol text only, and StringCollection.Contains compares exact
            ' case. Two managers for XYZ on different exchanges produce one entry carrying the
            ' first one's country, exchange and type, while XYZ and xyz produce two entries.
            If Not sString.Contains(oPositionMgr.Symbol) Then

                ' The arrays grow by one element per new symbol and stay parallel; with no
                ' managers the caller's arrays are untouched and 0 is returned.
                ReDim Preserve asSymbols(lCount)
                ReDim Preserve asCountries(lCount)
                ReDim Preserve asExchanges(lCount)
                ReDim Preserve anSymbolTypes(lCount)

                asSymbols(lCount) = oPositionMgr.Symbol
                asCountries(lCount) = oPositionMgr.Country
                asExchanges(lCount) = oPositionMgr.Exchange
                anSymbolTypes(lCount) = oPositionMgr.SymbolType
                lCount += 1
                sString.Add(oPositionMgr.Symbol)
            End If

        Next

        Return lCount

    End Function

    'Return the position object
    Private Property IPositionHistCollection_Item(ByVal sID As String) As IPositionManager Implements IPositionHistCollection.Item
        Get
            moPositionsLock.EnterReadLock()
            Try
                ' Returns Nothing for an unknown ID instead of letting the indexer throw.
                If mcolPositions.ContainsKey(sID) Then
                    Return mcolPositions(sID)
                Else
                    Return Nothing
                End If
            Finally
                moPositionsLock.ExitReadLock()
            End Try

        End Get

        Set(value As IPositionManager)
            moPositionsLock.EnterWriteLock()
            Try
                ' Only replaces an existing entry, and an unknown ID is ignored. The entry keeps
                ' its old ID key even if value reports a different ID.
                If mcolPositions.ContainsKey(sID) Then
                    mcolPositions(sID) = value
                End If
            Finally
                moPositionsLock.ExitWriteLock()
            End Try

        End Set
    End Property

    '-------------------------------------------------------------------------------
    'Purpose:       Retrieve all positions in the collection
    'Inputs:            
    '-------------------------------------------------------------------------------
    Private ReadOnly Property Positions() As List(Of IPositionManager) Implements IPositionHistCollection.Positions
        Get

            ' A copy of the values, so callers enumerate outside the lock and are unaffected by
            ' later changes.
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

    Private ReadOnly Property SubPositions() As List(Of IPosition) Implements IPositionHistCollection.SubPositions
        Get

            Dim oPosition As IPosition
            Dim colPositions As New List(Of IPosition)

            'This will collect ALL positions in ALL portfolios in Collection
            For Each o As IPositionManager In Positions
                ' Flattens every manager's positions; the managers are read from the snapshot
                ' without the lock held.
                For Each oPosition In o.Positions
                    colPositions.Add(oPosition)
                Next
            Next

            Return colPositions

        End Get

    End Property

    Private ReadOnly Property IPositionHistCollection_SubPositionsVB6() As IPosition() Implements IPositionHistCollection.SubPositionsVB6
        Get
            ' An upper bound of -1 gives a zero-length array, so an empty result is an empty
            ' array, not Nothing.
            Dim oPosition(-1) As IPosition
            Dim colPositions As List(Of IPosition) = SubPositions

            If colPositions.Count > 0 Then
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
    Private ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByAccount
        Get

            Dim oPosition As IPosition
            Dim colPositions As New List(Of IPosition)

            'This will collect ALL positions in ALL portfolios in Collection for given account
            For Each o As IPositionManager In Positions
                ' The account match ignores case, as in PositionsByAccount.
                If StrComp(o.AccountName, sAccountName, CompareMethod.Text) = 0 Then
                    For Each oPosition In o.Positions
                        colPositions.Add(oPosition)
                    Next
                End If
            Next

            Return colPositions

        End Get

    End Property

    Private ReadOnly Property IPositionHistCollection_SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition() Implements IPositionHistCollection.SubPositionsByAccountVB6
        Get

            ' Same empty-array conversion as SubPositionsVB6, applied to the account's
            ' sub-positions.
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
    'Purpose:       This will collect all positions for an underlyer in all portfolio 
    '               objects in the collection
    'Inputs:            
    '-------------------------------------------------------------------------------
    Private ReadOnly Property IPositionHistCollection_SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String,
                                                                              ByVal sCountry As String, ByVal sExchange As String,
                                                                              ByVal nSymbolType As enuSymbolType) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByUnderlyer
        Get
            Dim oPosition As IPosition
            Dim colPositions As New List(Of IPosition)

            'This will collect ALL positions in ALL portfolios in Collection for given account
            For Each o As IPositionManager In Positions
                ' All five fields must match: the strings are compared ignoring case and the
                ' symbol type must be equal, so managers that differ only in exchange are
                ' excluded.
                If StrComp(o.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso
                    StrComp(o.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso
                    StrComp(o.Country, sCountry, CompareMethod.Text) = 0 AndAlso
                    StrComp(o.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso
                    o.SymbolType = nSymbolType Then
                    For Each oPosition In o.Positions
                        colPositions.Add(oPosition)
                    Next
                End If
            Next

            Return colPositions

        End Get

    End Property

    '-------------------------------------------------------------------------------
    'Purpose:       This will collect all positions for an underlyer in all portfolio 
    '               objects in the collection, entered on or after the start date
    'Inputs:            
    '-------------------------------------------------------------------------------
    Private ReadOnly Property IPositionHistCollection_SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String,
                                                                              ByVal sCountry As String, ByVal sExchange As String,
                                                                              ByVal nSymbolType As enuSymbolType,
                                                                              ByVal dStartDate As Date) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByUnderlyer
        Get
            Dim oPosition As IPosition
            Dim colPositions As New List(Of IPosition)

            'This will collect ALL positions in ALL portfolios in Collection for given account
            For Each o As IPositionManager In Positions
                If StrComp(o.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso
                    StrComp(o.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso
                    StrComp(o.Country, sCountry, CompareMethod.Text) = 0 AndAlso
                    StrComp(o.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso
                    o.SymbolType = nSymbolType Then
                    For Each oPosition In o.Positions
                        ' The comparison is inclusive, so a sub-position whose EntryDate equals
                        ' dStartDate exactly is kept and one a tick earlier is dropped. Because
                        ' Date carries a time, a start date at midnight includes everything
                        ' entered that day.
                        If oPosition.EntryDate >= dStartDate Then
                            colPositions.Add(oPosition)
                        End If
                    Next
                End If
            Next

            Return colPositions

        End Get

    End Property

    '-------------------------------------------------------------------------------
    'Purpose:       Return the Number of position objects in the collection
    'Inputs:        
    '-------------------------------------------------------------------------------
    Private ReadOnly Property IPositionHistCollection_NumPositions() As Integer Implements IPositionHistCollection.NumPositions
        Get
            moPositionsLock.EnterReadLock()
            Try
                ' Counts managers stored under distinct IDs, not their sub-positions.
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
    Private ReadOnly Property IPositionHistCollection_NumPositionsByAccount(ByVal sAccountName As String) As Integer Implements IPositionHistCollection.NumPositionsByAccount
        Get

            Dim colPositions As List(Of IPositionManager)

            ' Counts the account's managers through the case-insensitive filter; an unknown
            ' account gives 0.
            colPositions = PositionsByAccount(sAccountName)

            Return colPositions.Count


        End Get

    End Property

End Class
