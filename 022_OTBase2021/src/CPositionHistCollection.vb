' Keeps historical position managers in a dictionary keyed by each manager's ID, using the same
' reader-writer lock and copy-then-release pattern: readers snapshot the values under the read
' lock and filter the copy outside it. Beyond the account filters, it offers sub-position queries
' by underlying instrument, by entry date, and by a date interval tested on exit and entry dates.
' Each query has an array form that returns an empty array, not Nothing, when nothing matches.
' GetSymbols reports each symbol only once per account. StrComp filters are case-insensitive under
' Option Compare Text, while ID lookups use the dictionary's exact match.
Option Compare Text
Imports System.Threading
Imports System.Collections.Specialized

Public Class CPositionHistCollection
    Inherits MarshalByRefObject
    Implements IPositionHistCollection

    ''' <summary>
    ''' Keyed by manager ID rather than by instrument, so one account can hold several managers for
    ''' the same symbol; this is why GetSymbols removes duplicates.
    ''' </summary>
    Private mcolPositions As Dictionary(Of String, IPositionManager)
    ''' <summary>
    ''' Guards every access to mcolPositions and is released in a Finally block. It is
    ''' non-recursive, so queries that call Positions or PositionsByAccount take it only inside
    ''' those calls.
    ''' </summary>
    Private moPositionsLock As ReaderWriterLockSlim

    Public Sub New()
        mcolPositions = New Dictionary(Of String, IPositionManager)
        moPositionsLock = New ReaderWriterLockSlim
    End Sub

    ''' <summary>
    ''' The ID is read inside the write lock. A manager whose ID is already stored is ignored, and
    ''' the earlier one is kept.
    ''' </summary>
    Private Sub AddPosition(ByVal oPositionMgr As IPositionManager) Implements IPositionHistCollection.AddPosition
        moPositionsLock.EnterWriteLock()
        Try
            If mcolPositions.ContainsKey(oPositionMgr.ID) = False Then
                mcolPositions.Add(oPositionMgr.ID, oPositionMgr)
            End If
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    Private Sub ClearPositions() Implements IPositionHistCollection.ClearPositions
        moPositionsLock.EnterWriteLock()
        Try
            mcolPositions.Clear()
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Direct dictionary lookup by ID, which is exact and case-sensitive, unlike the scanning ID
    ''' search in CPositionCollection.
    ''' </summary>
    Private Function ContainsPosition(ByVal sID As String) As Boolean Implements IPositionHistCollection.ContainsPosition
        moPositionsLock.EnterReadLock()
        Try
            Return mcolPositions.ContainsKey(sID)
        Finally
            moPositionsLock.ExitReadLock()
        End Try
    End Function

    ''' <summary>
    ''' Returns a new list that is empty when the account has no managers. Account names are matched
    ''' with text comparison, and ToList runs before the lock is released.
    ''' </summary>
    Private Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager) Implements IPositionHistCollection.PositionsByAccount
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

    ''' <summary>
    ''' Removes by the passed manager's ID, so any stored manager with that ID is removed, even if
    ''' it is a different object.
    ''' </summary>
    Private Sub RemovePosition(ByVal oPositionMgr As IPositionManager) Implements IPositionHistCollection.RemovePosition
        moPositionsLock.EnterWriteLock()
        Try
            If mcolPositions.ContainsKey(oPositionMgr.ID) = True Then
                mcolPositions.Remove(oPositionMgr.ID)
            End If
        Finally
            moPositionsLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the same parallel arrays as CPositionCollection.GetSymbols, but a StringCollection of
    ''' symbols already emitted makes it skip later managers with a symbol it has already seen. Only
    ''' the symbol is checked, with an exact, case-sensitive match, so a symbol on two exchanges
    ''' appears once, carrying the country, exchange and type of the first manager met. Example:
    ''' managers for IBM on NYSE, IBM on LSE and MSFT give 2 entries: IBM with NYSE, then MSFT. The
    ''' arrays are left untouched when the account has no managers.
    ''' </summary>
    Private Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IPositionHistCollection.GetSymbols
        Dim nSymbols As Integer
        Dim oPositionMgr As IPositionManager
        Dim oSymbols As New StringCollection
        For Each oPositionMgr In PositionsByAccount(sAccountName)
            If oSymbols.Contains(oPositionMgr.Symbol) = False Then
                ReDim Preserve asSymbols(0 To nSymbols)
                ReDim Preserve asCountries(0 To nSymbols)
                ReDim Preserve asExchanges(0 To nSymbols)
                ReDim Preserve anSymbolTypes(0 To nSymbols)
                asSymbols(nSymbols) = oPositionMgr.Symbol
                asCountries(nSymbols) = oPositionMgr.Country
                asExchanges(nSymbols) = oPositionMgr.Exchange
                anSymbolTypes(nSymbols) = oPositionMgr.SymbolType
                nSymbols += 1
                oSymbols.Add(oPositionMgr.Symbol)
            End If
        Next
        Return nSymbols
    End Function

    ''' <summary>
    ''' Get returns Nothing for an unknown ID. Set only replaces an existing entry and never adds
    ''' one.
    ''' </summary>
    Private Property Item(ByVal sID As String) As IPositionManager Implements IPositionHistCollection.Position
        Get
            moPositionsLock.EnterReadLock()
            Try
                If mcolPositions.ContainsKey(sID) Then
                    Return mcolPositions.Item(sID)
                Else
                    Return Nothing
                End If
            Finally
                moPositionsLock.ExitReadLock()
            End Try
        End Get
        Set(ByVal Value As IPositionManager)
            moPositionsLock.EnterWriteLock()
            Try
                If mcolPositions.ContainsKey(sID) Then
                    mcolPositions.Item(sID) = Value
                End If
            Finally
                moPositionsLock.ExitWriteLock()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Copies the values into a new list under the read lock, so callers enumerate a snapshot
    ''' rather than the live dictionary.
    ''' </summary>
    Private ReadOnly Property Positions() As List(Of IPositionManager) Implements IPositionHistCollection.Positions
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
    ''' Flattens the sub-positions of all managers in the snapshot; each manager's Positions is read
    ''' without this collection's lock.
    ''' </summary>
    Private ReadOnly Property SubPositions() As List(Of IPosition) Implements IPositionHistCollection.SubPositions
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
    ''' Array form of SubPositions. oRetArr(-1) starts it as a zero-length array, which is what
    ''' callers get when there are no positions.
    ''' </summary>
    Private ReadOnly Property SubPositionsVB6() As EldeLin.IPosition() Implements IPositionHistCollection.SubPositionsVB6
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
    ''' Keeps only managers whose account matches by text comparison, then adds all of their
    ''' sub-positions.
    ''' </summary>
    Private ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByAccount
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
    ''' Array form of SubPositionsByAccount; it is empty rather than Nothing when nothing matches.
    ''' </summary>
    Private ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As EldeLin.IPosition() Implements IPositionHistCollection.SubPositionsByAccountVB6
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
    ''' The account's sub-positions closed between dStart and dEnd (both inclusive). With
    ''' bAggregate, every sub-position held at some time in the interval is taken as well.
    ''' </summary>
    Private ReadOnly Property SubPositionsByAccountAndInterval(ByVal sAccountName As String, ByVal dStart As Date, ByVal dEnd As Date, ByVal bAggregate As Boolean) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByAccountAndInterval
        Get
            Dim oRetList As New List(Of IPosition)
            Dim oPosition As IPosition
            For Each oPosition In SubPositionsByAccount(sAccountName)
                ' The first test takes positions whose exit date falls inside the interval. The
                ' aggregate test is an overlap test: entry on or before dEnd and exit on or after
                ' dStart. Example: for an interval from day 10 to day 20, a position entered on
                ' day 5 and exited on day 25 is left out normally but taken with bAggregate. A
                ' position wholly inside the interval passes both tests, and it is added only once
                ' because of OrElse.
                If (oPosition.ExitDate >= dStart AndAlso oPosition.ExitDate <= dEnd) OrElse (bAggregate AndAlso oPosition.EntryDate <= dEnd AndAlso oPosition.ExitDate >= dStart) Then
                    oRetList.Add(oPosition)
                End If
            Next
            Return oRetList
        End Get
    End Property

    ''' <summary>
    ''' Array form of SubPositionsByAccountAndInterval, empty rather than Nothing when no position
    ''' qualifies.
    ''' </summary>
    Private ReadOnly Property SubPositionsByAccountAndIntervalVB6(ByVal sAccountName As String, ByVal dStart As Date, ByVal dEnd As Date, ByVal bAggregate As Boolean) As EldeLin.IPosition() Implements IPositionHistCollection.SubPositionsByAccountAndIntervalVB6
        Get
            Dim oRetArr(-1) As IPosition
            Dim oRetList As List(Of IPosition) = SubPositionsByAccountAndInterval(sAccountName, dStart, dEnd, bAggregate)
            If oRetList.Count > 0 Then
                ReDim oRetArr(0 To oRetList.Count - 1)
                oRetList.CopyTo(oRetArr, 0)
            End If
            Return oRetArr
        End Get
    End Property

    ''' <summary>
    ''' Matches managers on all five instrument fields, comparing the strings by text comparison and
    ''' the symbol type by value, then returns every sub-position of each match.
    ''' </summary>
    Private ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByUnderlyer
        Get
            Dim oRetList As New List(Of IPosition)
            Dim oPositionMgrs As List(Of IPositionManager) = Positions
            Dim oPositionMgr As IPositionManager
            Dim oPosition As IPosition
            For Each oPositionMgr In oPositionMgrs
                If StrComp(oPositionMgr.AccountName, sAccountName) = 0 AndAlso StrComp(oPositionMgr.Symbol, sSymbol) = 0 AndAlso StrComp(oPositionMgr.Country, sCountry) = 0 AndAlso StrComp(oPositionMgr.Exchange, sExchange) = 0 AndAlso oPositionMgr.SymbolType = nSymbolType Then
                    For Each oPosition In oPositionMgr.Positions
                        oRetList.Add(oPosition)
                    Next
                End If
            Next
            Return oRetList
        End Get
    End Property

    ''' <summary>
    ''' Uses the same instrument filter but keeps only sub-positions whose EntryDate is on or after
    ''' dStartDate; exit dates are not checked.
    ''' </summary>
    Private ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByUnderlyer
        Get
            Dim oRetList As New List(Of IPosition)
            Dim oPositionMgrs As List(Of IPositionManager) = Positions
            Dim oPositionMgr As IPositionManager
            Dim oPosition As IPosition
            For Each oPositionMgr In oPositionMgrs
                If StrComp(oPositionMgr.AccountName, sAccountName) = 0 AndAlso StrComp(oPositionMgr.Symbol, sSymbol) = 0 AndAlso StrComp(oPositionMgr.Country, sCountry) = 0 AndAlso StrComp(oPositionMgr.Exchange, sExchange) = 0 AndAlso oPositionMgr.SymbolType = nSymbolType Then
                    For Each oPosition In oPositionMgr.Positions
                        If oPosition.EntryDate >= dStartDate Then
                            oRetList.Add(oPosition)
                        End If
                    Next
                End If
            Next
            Return oRetList
        End Get
    End Property

    ''' <summary>
    ''' A Return inside Try still runs the Finally block, so the count is taken under the read lock
    ''' and the lock is then released.
    ''' </summary>
    Private ReadOnly Property NumPositions() As Integer Implements IPositionHistCollection.NumPositions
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
    Private ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer Implements IPositionHistCollection.NumPositionsByAccount
        Get
            Return PositionsByAccount(sAccountName).Count
        End Get
    End Property

End Class
