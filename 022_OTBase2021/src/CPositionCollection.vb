' Keeps position managers in a dictionary keyed by account, symbol, country, exchange and symbol
' type, with one reader-writer lock so many readers can query at once while writes are exclusive.
' Readers copy what they need into a new list while holding the read lock, then work on that copy
' after releasing it, so per-account totals, symbol arrays and sub-position lists are all built
' from a snapshot. Lookups by the full tuple go straight to the dictionary. Lookups by account or
' ID scan every value with StrComp, which Option Compare Text makes a text (case-insensitive)
' comparison, unlike the dictionary's exact key match. Inheriting MarshalByRefObject lets callers
' in another application domain share one instance by reference.
Option Compare Text
Imports System.Threading

Public Class CPositionCollection
    Inherits MarshalByRefObject
    Implements IPositionCollection

    ''' <summary>
    ''' Maps the string built by Key to its manager. The dictionary's default comparer matches keys
    ''' exactly, so two tuples that differ only in letter case are separate entries, even though
    ''' Option Compare Text governs the StrComp filters.
    ''' </summary>
    Private mcolPositions As Dictionary(Of String, IPositionManager)
    ''' <summary>
    ''' Guards every access to mcolPositions. Each method releases it in a Finally block, so an
    ''' exception inside cannot leave it held. The lock is created without recursion, so no method
    ''' here enters it while already holding it.
    ''' </summary>
    Private moPositionsLock As ReaderWriterLockSlim

    Public Sub New()
        mcolPositions = New Dictionary(Of String, IPositionManager)
        moPositionsLock = New ReaderWriterLockSlim
    End Sub

    ''' <summary>
    ''' The key is computed before taking the lock, from the manager's own properties. A second
    ''' manager with the same key is silently ignored, so the first one added stays.
    ''' </summary>
    Private Sub AddPosition(ByVal oPositionMgr As IPositionManager) Implements IPositionCollection.AddPosition
        Dim sKey As String = Key(oPositionMgr.AccountName, oPositionMgr.Symbol, oPositionMgr.Country, oPositionMgr.Exchange, oPositionMgr.SymbolType)

        moPositionsLock.EnterWriteLock()
        Try
            If mcolPositions.ContainsKey(sKey) = False Then
                mcolPositions.Add(sKey, oPositionMgr)
            End If
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    Private Sub ClearPositions() Implements IPositionCollection.ClearPositions
        moPositionsLock.EnterWriteLock()
        Try
            mcolPositions.Clear()
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Exact key lookup: all five parts must match as Key builds them, and the dictionary compares
    ''' case-sensitively.
    ''' </summary>
    Private Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IPositionCollection.ContainsPosition
        Dim sKey As String = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
        Dim bRet As Boolean
        moPositionsLock.EnterReadLock()
        Try
            bRet = mcolPositions.ContainsKey(sKey)
        Finally
            moPositionsLock.ExitReadLock()
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Scans every manager for a matching ID using text comparison, so its cost grows with the
    ''' collection. ToList runs the query while the read lock is still held; a deferred query would
    ''' otherwise enumerate the dictionary after the lock was released.
    ''' </summary>
    Private Function ContainsPosition(ByVal sID As String) As Boolean Implements IPositionCollection.ContainsPosition
        Dim oRet As IEnumerable(Of IPositionManager)
        moPositionsLock.EnterReadLock()
        Try
            oRet = (From IPositionManager In mcolPositions.Values
                Where StrComp(IPositionManager.ID, sID) = 0
                Select IPositionManager).ToList()
        Finally
            moPositionsLock.ExitReadLock()
        End Try
        Return (oRet IsNot Nothing AndAlso oRet.Count > 0)
    End Function

    ''' <summary>
    ''' Returns a new list, which is empty when no account matches, so callers can count or iterate
    ''' it without a null check. Changing the returned list does not change the collection.
    ''' </summary>
    Private Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager) Implements IPositionCollection.PositionsByAccount
        Dim oRetList As New List(Of IPositionManager)
        Dim oRetArr As IEnumerable(Of IPositionManager)
        moPositionsLock.EnterReadLock()
        Try
            oRetArr = (From IPositionManager In mcolPositions.Values
                Where StrComp(IPositionManager.AccountName, sAccountName) = 0
                Select IPositionManager).ToList()
        Finally
            moPositionsLock.ExitReadLock()
        End Try
        If oRetArr IsNot Nothing AndAlso oRetArr.Count > 0 Then
            oRetList.AddRange(oRetArr)
        End If
        Return oRetList
    End Function

    Private Sub RemovePosition(ByVal oPositionMgr As IPositionManager) Implements IPositionCollection.RemovePosition
        Dim sKey As String = Key(oPositionMgr.AccountName, oPositionMgr.Symbol, oPositionMgr.Country, oPositionMgr.Exchange, oPositionMgr.SymbolType)

        moPositionsLock.EnterWriteLock()
        Try
            If mcolPositions.ContainsKey(sKey) = True Then
                mcolPositions.Remove(sKey)
            End If
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Sums each manager's NumActive over a snapshot of the account's managers, so managers added
    ''' or removed during the loop do not affect this total.
    ''' </summary>
    Private Function NumActive(ByVal sAccountName As String) As Integer Implements IPositionCollection.NumActive
        Dim nRet As Integer
        Dim oPositionMgr As IPositionManager
        For Each oPositionMgr In PositionsByAccount(sAccountName)
            nRet += oPositionMgr.NumActive()
        Next
        Return nRet
    End Function

    ''' <summary>
    ''' Same snapshot summing as NumActive, applied to NumPending.
    ''' </summary>
    Private Function NumPending(ByVal sAccountName As String) As Integer Implements IPositionCollection.NumPending
        Dim nRet As Integer
        Dim oPositionMgr As IPositionManager
        For Each oPositionMgr In PositionsByAccount(sAccountName)
            nRet += oPositionMgr.NumPending()
        Next
        Return nRet
    End Function

    ''' <summary>
    ''' Fills the four ByRef arrays in parallel, one slot per manager of the account, growing each
    ''' by one element per manager with ReDim Preserve. Index i in every array describes the same
    ''' manager. Example: two managers give arrays of length 2 and a return value of 2. With no
    ''' managers the arrays are left as passed in and 0 is returned, so callers should rely on the
    ''' return value rather than the array lengths.
    ''' </summary>
    Private Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IPositionCollection.GetSymbols
        Dim nSymbols As Integer
        Dim oPositionMgr As IPositionManager
        For Each oPositionMgr In PositionsByAccount(sAccountName)
            ReDim Preserve asSymbols(0 To nSymbols)
            ReDim Preserve asCountries(0 To nSymbols)
            ReDim Preserve asExchanges(0 To nSymbols)
            ReDim Preserve anSymbolTypes(0 To nSymbols)
            asSymbols(nSymbols) = oPositionMgr.Symbol
            asCountries(nSymbols) = oPositionMgr.Country
            asExchanges(nSymbols) = oPositionMgr.Exchange
            anSymbolTypes(nSymbols) = oPositionMgr.SymbolType
            nSymbols += 1
        Next
        Return nSymbols
    End Function

    ''' <summary>
    ''' Get returns Nothing for an unknown tuple. Set only replaces an existing entry and does
    ''' nothing when the key is absent, so adding a position has to go through AddPosition.
    ''' </summary>
    Private Property Item(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager Implements IPositionCollection.Position
        Get
            Dim sKey As String = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
            Dim oRet As IPositionManager
            moPositionsLock.EnterReadLock()
            Try
                If mcolPositions.ContainsKey(sKey) Then
                    oRet = mcolPositions.Item(sKey)
                Else
                    oRet = Nothing
                End If
            Finally
                moPositionsLock.ExitReadLock()
            End Try
            Return oRet
        End Get
        Set(ByVal Value As IPositionManager)
            Dim sKey As String = Key(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
            moPositionsLock.EnterWriteLock()
            Try
                If mcolPositions.ContainsKey(sKey) Then
                    mcolPositions.Item(sKey) = Value
                End If
            Finally
                moPositionsLock.ExitWriteLock()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Get scans for a manager whose ID matches by text comparison. If several share an ID, the one
    ''' returned is whichever comes first in the dictionary's enumeration order.
    ''' </summary>
    Private Property Item(ByVal sID As String) As IPositionManager Implements IPositionCollection.Position
        Get
            Dim oRetArr As IEnumerable(Of IPositionManager)
            moPositionsLock.EnterReadLock()
            Try
                oRetArr = (From IPositionManager In mcolPositions.Values
                    Where StrComp(IPositionManager.ID, sID) = 0
                    Select IPositionManager).ToList()
            Finally
                moPositionsLock.ExitReadLock()
            End Try
            Dim oRet As IPositionManager
            If oRetArr IsNot Nothing AndAlso oRetArr.Count > 0 Then
                oRet = oRetArr(0)
            Else
                oRet = Nothing
            End If
            Return oRet
        End Get
        Set(ByVal value As IPositionManager)
            ' The manager is found under the read lock, the lock is released, and the key-based
            ' setter is then called, which takes the write lock itself. Asking for the write lock
            ' while still holding the read lock would throw, because the lock is not recursive.
            ' The key is rebuilt from the found manager's own fields.
            Dim oRetArr As IEnumerable(Of IPositionManager)
            moPositionsLock.EnterReadLock()
            Try
                oRetArr = (From IPositionManager In mcolPositions.Values
                    Where StrComp(IPositionManager.ID, sID) = 0
                    Select IPositionManager).ToList()
            Finally
                moPositionsLock.ExitReadLock()
            End Try
            Dim oPositionMgr As IPositionManager
            If oRetArr IsNot Nothing AndAlso oRetArr.Count > 0 Then
                oPositionMgr = oRetArr(0)
            End If

            If oPositionMgr IsNot Nothing Then
                With oPositionMgr
                    Me.Item(.AccountName, .Symbol, .Country, .Exchange, .SymbolType) = value
                End With
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies the values into a new list under the read lock, giving callers a snapshot they can
    ''' enumerate while other threads change the collection.
    ''' </summary>
    Private ReadOnly Property Positions() As List(Of IPositionManager) Implements IPositionCollection.Positions
        Get
            Dim oRetList As New List(Of IPositionManager)
            moPositionsLock.EnterReadLock()
            Try
                If mcolPositions.Count > 0 Then oRetList.AddRange(mcolPositions.Values)
            Finally
                moPositionsLock.ExitReadLock()
            End Try
            Return oRetList
        End Get
    End Property

    ''' <summary>
    ''' Flattens the sub-positions of every manager. The manager list is a snapshot, but each
    ''' manager's Positions is read without this collection's lock.
    ''' </summary>
    Private ReadOnly Property SubPositions() As List(Of IPosition) Implements IPositionCollection.SubPositions
        Get
            Dim oRetList As New List(Of IPosition)
            Dim oPositionMgrs As List(Of IPositionManager) = Positions
            Dim oPositionMgr As IPositionManager
            Dim oPosition As IPosition
            For Each oPositionMgr In oPositionMgrs
                For Each oPosition In oPositionMgr.Positions
                    oRetList.Add(oPosition)
                Next
            Next
            Return oRetList
        End Get
    End Property

    ''' <summary>
    ''' Returns the same content as SubPositions as a zero-based array. Declaring oRetArr(-1)
    ''' creates an empty array, so when there are no positions the caller gets a zero-length array
    ''' rather than Nothing.
    ''' </summary>
    Private ReadOnly Property SubPositionsVB6() As EldeLin.IPosition() Implements IPositionCollection.SubPositionsVB6
        Get
            Dim oRetArr(-1) As IPosition
            Dim oRetList As List(Of IPosition) = SubPositions
            If oRetList.Count > 0 Then
                ReDim oRetArr(0 To oRetList.Count - 1)
                oRetList.CopyTo(oRetArr, 0)
            End If
            Return oRetArr
        End Get
    End Property

    ''' <summary>
    ''' Filters the full snapshot by account with text comparison, the same matching rule
    ''' PositionsByAccount uses.
    ''' </summary>
    Private ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition) Implements IPositionCollection.SubPositionsByAccount
        Get
            Dim oRetList As New List(Of IPosition)
            Dim oPositionMgrs As List(Of IPositionManager) = Positions
            Dim oPositionMgr As IPositionManager
            Dim oPosition As IPosition
            For Each oPositionMgr In oPositionMgrs
                If StrComp(oPositionMgr.AccountName, sAccountName) = 0 Then
                    For Each oPosition In oPositionMgr.Positions
                        oRetList.Add(oPosition)
                    Next
                End If
            Next
            Return oRetList
        End Get
    End Property

    ''' <summary>
    ''' Array form of SubPositionsByAccount; it is empty rather than Nothing when the account has no
    ''' sub-positions.
    ''' </summary>
    Private ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As EldeLin.IPosition() Implements IPositionCollection.SubPositionsByAccountVB6
        Get
            Dim oRetArr(-1) As IPosition
            Dim oRetList As List(Of IPosition) = SubPositionsByAccount(sAccountName)
            If oRetList.Count > 0 Then
                ReDim oRetArr(0 To oRetList.Count - 1)
                oRetList.CopyTo(oRetArr, 0)
            End If
            Return oRetArr
        End Get
    End Property

    ''' <summary>
    ''' A Return inside Try still runs the Finally block, so the count is read under the lock and
    ''' the lock is released afterwards.
    ''' </summary>
    Private ReadOnly Property NumPositions() As Integer Implements IPositionCollection.NumPositions
        Get
            moPositionsLock.EnterReadLock()
            Try
                Return mcolPositions.Count
            Finally
                moPositionsLock.ExitReadLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Counts by scanning, using the new list that PositionsByAccount builds.
    ''' </summary>
    Private ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer Implements IPositionCollection.NumPositionsByAccount
        Get
            Return PositionsByAccount(sAccountName).Count
        End Get
    End Property

    ''' <summary>
    ''' Joins the five parts with hyphens, and the enum is concatenated as its numeric value.
    ''' Example: account ACC1, symbol IBM, country US, exchange NYSE and a symbol type whose value
    ''' is 2 give ACC1-IBM-US-NYSE-2.
    ''' </summary>
    Private Function Key(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return sAccountName & "-" & sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType
    End Function

End Class
