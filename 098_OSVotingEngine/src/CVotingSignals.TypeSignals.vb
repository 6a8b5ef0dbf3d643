' Holds one symbol's voting results as a tree: signal sets per periodicity kept in a sorted list,
' child result nodes searched by unique id, and aligned copies cached under a key built from
' offset, periodicity and compression. FromBinary rebuilds a node, and through the CVotingSignals
' constructor each child, from one binary stream. Each count goes through ReadBoundedCount, so a
' count larger than the bytes left in a seekable stream fails before anything is allocated. The
' nested TypeSignals class carries the tracks, filters, vote line, scores, sources, AI probes and
' orders of one periodicity, and CopyTo, Merge and CleanupSignals move and trim that data between
' instances. The outer class's methods and getters, apart from SetUniqueId, PCKey and
' ReadBoundedCount, wrap their body in the same native-exception filter and log through LogError
' instead of rethrowing.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modOTError
Imports OSUtility
Imports OSDataStoreAPI

Partial Public Class CVotingSignals
    Inherits CVotingSignalsBase
    Implements IComparable

    Partial Private Class TypeSignals
        Implements IComparable

        ''' <summary>
        ''' Periodicity and compression identify the set; FromBinary in CVotingSignals keys
        ''' mcolSignals by a CPeriod built from these two values.
        ''' </summary>
        Public nPeriodicity As enuPeriodicity
        Public nCompression As Short

        ''' <summary>
        ''' Each array travels with a separate count (nNumTracks, nNumFilters, nNumOrders,
        ''' nNumSources, nNumAIInfo); CopyTo and Merge test the count, not the array, to decide
        ''' whether tracks or filters exist.
        ''' </summary>
        Public tVoteLine As TypeTrack
        Public atTracks() As TypeTrack
        Public nNumTracks As Short
        Public tVotedFilter As TypeFilter
        Public atFilters() As TypeFilter
        Public nNumFilters As Short
        Public nTickCount As Integer
        Public atPatternInfo() As TypePatternSystemInfo

        ''' <summary>
        ''' Long and short scores are parallel arrays indexed by record; MergeScores copies and
        ''' clears them over the same index ranges.
        ''' </summary>
        Public anLongScore() As Short
        Public anShortScore() As Short
        ''' <summary>
        ''' Orders, sources and AI probes are handed over by reference when CopyTo copies the vote
        ''' section, so a change to an element made through either instance shows in both.
        ''' </summary>
        Public aoOrders() As COrderStrategy
        Public nNumOrders As Integer
        Public asSources() As String
        Public nNumSources As Integer
        Public aoAIInfo() As CAIProbe
        Public nNumAIInfo As Integer
        Public tStats As TSTATS

        ''' <summary>
        ''' The flags pass straight to FromBinary and select which sections the stream holds. The
        ''' vote line and voted filter names start as empty strings so that, when a section is not
        ''' read, they stay empty instead of Nothing.
        ''' </summary>
        Public Sub New(ByVal oBinReader As IO.BinaryReader, _
                                   ByVal adOriginalDates() As Date, _
                                   ByVal adActualDates() As Date, _
                                   ByVal bVoteLine As Boolean, _
                                   ByVal bSystemTracks As Boolean, _
                                   ByVal bVotedFilter As Boolean, _
                                   ByVal bFilterTracks As Boolean, _
                                   ByVal bScores As Boolean, _
                                   ByVal oConditionsMgr As CConditionManager)

            tVoteLine.sSystem = ""
            tVotedFilter.sName = ""
            tVotedFilter.sShortName = ""

            FromBinary(oBinReader, adOriginalDates, adActualDates, bVoteLine, bSystemTracks, bVotedFilter, bFilterTracks, bScores, oConditionsMgr)

        End Sub


        ''' <summary>
        ''' Builds an empty set for one periodicity and compression with no tracks, filters or
        ''' scores; all counts stay at zero until data is merged or assigned.
        ''' </summary>
        Public Sub New(ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short)

            tVoteLine.sSystem = ""
            tVotedFilter.sName = ""
            tVotedFilter.sShortName = ""

            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression

            tStats.sig = 8

        End Sub

        ''' <summary>
        ''' Fills tDestSignals section by section. bTracks and bFilters each choose between copying
        ''' the section and clearing it, while bVote False leaves the destination's scores, vote
        ''' line, sources, AI info and orders as they were. Periodicity, compression and tStats are
        ''' copied in every case.
        ''' </summary>
        Public Sub CopyTo(ByRef tDestSignals As TypeSignals, _
                                   ByVal bTracks As Boolean, _
                                   ByVal bVote As Boolean, _
                                   ByVal bFilters As Boolean)

            tDestSignals.nPeriodicity = nPeriodicity
            tDestSignals.nCompression = nCompression

            If bTracks And (nNumTracks > 0) Then

                tDestSignals.nNumTracks = nNumTracks
                ' Tracks are not cloned: the destination gets the same array object, so changes
                ' made through one instance show in the other.
                tDestSignals.atTracks = atTracks

            Else

                tDestSignals.atTracks = Nothing
                tDestSignals.nNumTracks = 0

            End If

            If bVote Then

                If anLongScore IsNot Nothing Then

                    ' Scores get fresh arrays of equal length, so the destination can later merge
                    ' or clear them without touching this instance's arrays.
                    ReDim tDestSignals.anLongScore(anLongScore.Length - 1)

                    anLongScore.CopyTo(tDestSignals.anLongScore, 0)

                Else

                    tDestSignals.anLongScore = Nothing

                End If

                If anShortScore IsNot Nothing Then

                    ReDim tDestSignals.anShortScore(anShortScore.Length - 1)

                    anShortScore.CopyTo(tDestSignals.anShortScore, 0)

                Else

                    tDestSignals.anShortScore = Nothing

                End If

                With tVoteLine

                    ' The vote line reaches the destination as a new TypeTrack built from this
                    ' instance's vote line fields.
                    tDestSignals.tVoteLine = New TypeTrack(.sSystem, .bPassed, .bForced, .nPeriodicity, .nCompression, .nNumSignals, .anSig, .anRec, .atPatternInfo, .nColor)

                End With

                tDestSignals.asSources = asSources
                tDestSignals.nNumSources = nNumSources
                tDestSignals.aoAIInfo = aoAIInfo
                tDestSignals.nNumAIInfo = nNumAIInfo
                tDestSignals.nNumOrders = nNumOrders
                tDestSignals.aoOrders = aoOrders

            End If

            If bFilters And (nNumFilters > 0) Then

                ' A new array sized by nNumFilters receives the elements; Array.CopyTo throws if
                ' atFilters is longer than nNumFilters, so the count must cover the whole array.
                ReDim tDestSignals.atFilters(nNumFilters - 1)

                atFilters.CopyTo(tDestSignals.atFilters, 0)
                tDestSignals.nNumFilters = nNumFilters

            Else

                tDestSignals.atFilters = Nothing
                tDestSignals.nNumFilters = 0

            End If

            tDestSignals.tStats = tStats

        End Sub

        ''' <summary>
        ''' Merges records nStartRec to nEndRec of tSourceSignals into this set. Source tracks are
        ''' matched by system name and filters by name, and any without a counterpart here is
        ''' skipped, so Merge never adds tracks or filters. The voted filter, vote line, scores,
        ''' sources, AI info and orders follow in that order.
        ''' </summary>
        Public Sub Merge(ByVal tSourceSignals As TypeSignals, _
                                  ByVal nStartRec As Integer, _
                                  ByVal nEndRec As Integer, _
                                  ByVal bOverwriteEntireSection As Boolean)

            Dim nTrack As Integer, nFilter As Integer
            Dim tTrack As TypeTrack, tFilter As TypeFilter
            Dim nSignals As Integer, nSignal As Integer

            If tSourceSignals.nNumTracks > 0 Then

                For Each tTrack In tSourceSignals.atTracks

                    nTrack = FindTrack(tTrack.sSystem, nPeriodicity, nCompression)

                    ' A negative index from FindTrack means no matching track exists here, and
                    ' that source track is ignored.
                    If nTrack >= 0 Then

                        Call atTracks(nTrack).Merge(tTrack, nStartRec, nEndRec, bOverwriteEntireSection, False, 0, 0)

                    End If

                Next

            End If

            If (tSourceSignals.nNumFilters > 0) Then

                For Each tFilter In tSourceSignals.atFilters

                    nFilter = FindFilter(tFilter.sName)

                    If (nFilter >= 0) Then

                        Call atFilters(nFilter).Merge(tFilter, nStartRec, nEndRec, bOverwriteEntireSection)

                    End If

                Next

            End If

            Call tVotedFilter.Merge(tSourceSignals.tVotedFilter, nStartRec, nEndRec, bOverwriteEntireSection)

            ' Only the vote line merge passes True plus the nSignals and nSignal locals; the track
            ' merges above pass False, 0 and 0.
            Call tVoteLine.Merge(tSourceSignals.tVoteLine, nStartRec, nEndRec, bOverwriteEntireSection, True, nSignals, nSignal)

            MergeScoresV1(tSourceSignals, nStartRec, nEndRec)
            MergeSourcesV1(tSourceSignals, nStartRec, nEndRec)
            MergeAIInfo(tSourceSignals, nStartRec, nEndRec)

            MergeOrders(tSourceSignals, nStartRec, nEndRec, bOverwriteEntireSection)


        End Sub

        ''' <summary>
        ''' With nSrcStartRec below zero it zeroes both score arrays from nDstStartRec to the end,
        ''' or does nothing if nDstStartRec is also negative. Otherwise it copies the tail from
        ''' nSrcStartRec onward into the same positions here. Example: with 10 entries and
        ''' nSrcStartRec 7, nLength is 3 and entries 7, 8 and 9 are copied.
        ''' </summary>
        Private Sub MergeScores(ByVal tSourceSignals As TypeSignals, ByVal nSrcStartRec As Integer, ByVal nDstStartRec As Integer)

            ' Nothing happens when the long-score array is missing or empty, so a set without
            ' scores is left as it is.
            If (anLongScore IsNot Nothing) AndAlso (anLongScore.Length > 0) Then

                If nSrcStartRec < 0 Then

                    If nDstStartRec >= 0 Then

                        For nRec = nDstStartRec To (anShortScore.Length - 1)

                            anShortScore(nRec) = 0
                            anLongScore(nRec) = 0

                        Next

                    End If

                Else

                    ' The length runs to the end of the short-score array and is reused for both
                    ' arrays, so both score arrays, here and in the source, must be at least this
                    ' long past nSrcStartRec.
                    Dim nLength As Integer = (anShortScore.Length - nSrcStartRec)

                    Array.Copy(tSourceSignals.anShortScore, nSrcStartRec, _
                                anShortScore, nSrcStartRec, nLength)

                    Array.Copy(tSourceSignals.anLongScore, nSrcStartRec, _
                               anLongScore, nSrcStartRec, nLength)

                End If

            End If

        End Sub

        ''' <summary>
        ''' Applies the same tail copy or clear as MergeScores to asSources. An empty destination
        ''' first takes the source's count and gets an array of that size so the copy has somewhere
        ''' to land; when both sides are empty it returns at once.
        ''' </summary>
        Private Sub MergeSources(ByVal tSourceSignals As TypeSignals, ByVal nSrcStartRec As Integer, ByVal nDstStartRec As Integer)

            If nNumSources = 0 Then

                If tSourceSignals.nNumSources <> 0 Then

                    nNumSources = tSourceSignals.nNumSources

                    ReDim asSources(nNumSources - 1)

                Else

                    Return

                End If

            End If

            If nSrcStartRec < 0 Then

                If nDstStartRec >= 0 Then

                    ' Cleared entries become String.Empty, not Nothing.
                    For nRec = nDstStartRec To (nNumSources - 1)

                        asSources(nRec) = String.Empty

                    Next

                End If

            Else

                ' Example: with nNumSources 5 and nSrcStartRec 2, nLength is 3 and entries 2, 3
                ' and 4 are copied; the source array must be at least as long.
                Dim nLength As Integer = (nNumSources - nSrcStartRec)

                Array.Copy(tSourceSignals.asSources, nSrcStartRec, _
                            asSources, nSrcStartRec, nLength)

            End If

        End Sub


        ''' <summary>
        ''' Trims the vote line to the orders. Every signal index starts on both clear lists. An
        ''' order whose range from nSigEntryRec to nExitRec covers the signal's record spares the
        ''' short bit if the record equals nSigEntryRec, and spares the long bit if it equals
        ''' nSigExitRec. Signals that no order covers are removed. Example: a signal at record 5
        ''' with one order entering at 5 and exiting at 9 keeps SIG_SHORT and loses SIG_LONG.
        ''' </summary>
        Friend Sub CleanupSignals()

            Dim nRec As Integer
            Dim bCovered As Boolean
            Dim oLongSignalRecs As List(Of Integer), oShortSignalRecs As List(Of Integer), oNewSignalRecs As List(Of Integer)

            ' With no vote signals there is nothing to trim, and the lists are never built.
            If tVoteLine.nNumSignals = 0 Then

                Exit Sub

            End If

            ' CALCULATE TOTAL NUMBER OF RECORDS WITH LONG AND SHORT SIGNALS
            oLongSignalRecs = New List(Of Integer)(tVoteLine.nNumSignals)
            oShortSignalRecs = New List(Of Integer)(tVoteLine.nNumSignals)
            oNewSignalRecs = New List(Of Integer)(tVoteLine.nNumSignals)
            ' The two clear lists hold signal indices into anSig, while oNewSignalRecs collects
            ' record numbers taken from anRec.
            For nRec = 0 To tVoteLine.nNumSignals - 1
                oShortSignalRecs.Add(nRec)
                oLongSignalRecs.Add(nRec)
            Next
            For nRec = 0 To tVoteLine.nNumSignals - 1

                bCovered = False

                For nOrder = 0 To nNumOrders - 1

                    ' The range check is inclusive at both ends. Several orders can cover one
                    ' signal, and a second List.Remove of the same index simply finds nothing and
                    ' returns False.
                    If tVoteLine.anRec(nRec) >= aoOrders(nOrder).nSigEntryRec AndAlso _
                       tVoteLine.anRec(nRec) <= aoOrders(nOrder).nExitRec Then

                        If tVoteLine.anRec(nRec) = aoOrders(nOrder).nSigEntryRec Then oShortSignalRecs.Remove(nRec)
                        If tVoteLine.anRec(nRec) = aoOrders(nOrder).nSigExitRec Then oLongSignalRecs.Remove(nRec)
                        bCovered = True

                    End If

                Next

                If Not bCovered Then oNewSignalRecs.Add(tVoteLine.anRec(nRec))

            Next

            ' CLEAR SHORT SIGNALS
            For Each nLoopRec In oShortSignalRecs
                ' Only the SIG_SHORT bit is masked off; any other flag bits in the entry stay set.
                tVoteLine.anSig(nLoopRec) = tVoteLine.anSig(nLoopRec) And (Not CInt(modSignals.SIG_SHORT))
            Next

            ' CLEAR LONG SIGNALS
            For Each nLoopRec In oLongSignalRecs
                tVoteLine.anSig(nLoopRec) = tVoteLine.anSig(nLoopRec) And (Not CInt(modSignals.SIG_LONG))
            Next

            ' CLEANUP REMAINING SIGNALS WITHOUT ORDER
            For Each nNewRec In oNewSignalRecs
                ' RemoveSignal receives the record number from anRec, not the signal index used by
                ' the two loops above.
                Call RemoveSignal(nNewRec)
            Next

        End Sub

    End Class

    ''' <summary>
    ''' Searches this node and every level below it (depth -1) for the given unique id. If an
    ''' exception passes the native filter, it is logged and the function ends without a Return, so
    ''' the caller gets Nothing.
    ''' </summary>
    Public Overrides Function GetSignals(ByVal sUniqueId As String) As CVotingSignalsBase

        Dim sEstr As String = String.Empty

        Try

            Return GetSignalsEx(sUniqueId, -1)

        Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)

            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)

        End Try

    End Function

    ''' <summary>
    ''' Depth 2 limits the search to this node, its children and their children, as traced in
    ''' GetSignalsEx.
    ''' </summary>
    Public Overrides Function GetStrategySignals(ByVal sStrategy As String) As CVotingSignalsBase

        Dim sEstr As String = String.Empty

        Try

            Return GetSignalsEx(sStrategy, 2)

        Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)

            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)

        End Try

    End Function

    ''' <summary>
    ''' Depth-first search: this node is checked first, then each child in maoTree order with the
    ''' reduced depth, stopping at the first result that is not Nothing. -1 means no limit and 0
    ''' checks only this node. Example: depth 2 checks this node and calls the children with 1, and
    ''' they call the grandchildren with 0, which compare only their own id.
    ''' </summary>
    Public Overrides Function GetSignalsEx(ByVal sUniqueId As String, ByVal nMaxLevelDeep As Integer) As CVotingSignalsBase

        Dim sEstr As String = String.Empty

        Try
            Dim idx As Integer
            Dim oSignals As CVotingSignalsBase = Nothing

            If msUniqueId = sUniqueId Then

                oSignals = Me

            ElseIf nMaxLevelDeep <> 0 Then

                If nMaxLevelDeep <> -1 Then

                    nMaxLevelDeep -= 1

                End If

                ' maoTree must be allocated before a search reaches this loop; FromBinary always
                ' ReDims it, to zero length when there are no children.
                For idx = 0 To maoTree.Length - 1

                    oSignals = maoTree(idx).GetSignalsEx(sUniqueId, nMaxLevelDeep)

                    If oSignals IsNot Nothing Then

                        Exit For

                    End If

                Next

            End If

            Return oSignals

        Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)

            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)

        End Try

    End Function

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Dim sEstr As String = String.Empty

            Try
                Return msUniqueId
            Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)
                LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Changes the id that GetSignalsEx and CompareTo match on.
    ''' </summary>
    Friend Sub SetUniqueId(ByVal sUniqueId As String)

        msUniqueId = sUniqueId

    End Sub

    ''' <summary>
    ''' The Has flags come from the stream in FromBinary and take part in CompareTo; the setters
    ''' write the field without the logging wrapper.
    ''' </summary>
    Public Overrides Property HasVote() As Boolean
        Get
            Dim sEstr As String = String.Empty

            Try
                Return mbHasVote
            Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)
                LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbHasVote = value
        End Set
    End Property

    Public Overrides Property HasTracks() As Boolean
        Get
            Dim sEstr As String = String.Empty

            Try
                Return mbHasTracks
            Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)
                LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbHasTracks = value
        End Set
    End Property

    Public Overrides Property HasFilters() As Boolean
        Get
            Dim sEstr As String = String.Empty

            Try
                Return mbHasFilters
            Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)
                LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbHasFilters = value
        End Set
    End Property

    ''' <summary>
    ''' Orders nodes by symbol, country, exchange, symbol type, unique id, the three Has flags and
    ''' the child count, then each child recursively, then the signal sets by key and contents. The
    ''' first difference decides; a Nothing argument returns 1, so Nothing sorts before any
    ''' instance.
    ''' </summary>
    Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo

        Dim sEstr As String = String.Empty

        Try

            If (oObj Is Nothing) Then Return 1

            If Not TypeOf oObj Is CVotingSignals Then
                Throw New ArgumentException("Invalid object type (!=CVotingSignals).", oObj.ToString())
            End If

            Dim oTypeSignal As CVotingSignals = DirectCast(oObj, CVotingSignals)
            Dim tSignals1, tSignals2 As TypeSignals

            Dim nRet As Integer = String.Compare(msSymbol, oTypeSignal.Symbol)

            If nRet <> 0 Then
                Return nRet
            End If

            nRet = String.Compare(msCountry, oTypeSignal.Country)

            If nRet <> 0 Then
                Return nRet
            End If

            nRet = String.Compare(msExchange, oTypeSignal.Exchange)

            If nRet <> 0 Then
                Return nRet
            End If

            nRet = mnSymbolType.CompareTo(oTypeSignal.SymbolType)

            If nRet <> 0 Then
                Return nRet
            End If

            nRet = String.Compare(msUniqueId, oTypeSignal.UniqueID)

            If nRet <> 0 Then
                Return nRet
            End If

            nRet = mbHasTracks.CompareTo(oTypeSignal.HasTracks)

            If nRet <> 0 Then
                Return nRet
            End If

            nRet = mbHasVote.CompareTo(oTypeSignal.HasVote)

            If nRet <> 0 Then
                Return nRet
            End If

            nRet = mbHasFilters.CompareTo(oTypeSignal.HasFilters)

            If nRet <> 0 Then
                Return nRet
            End If

            ' Child counts are compared before the loop, so the loop indexes both trees within
            ' range.
            nRet = maoTree.GetLength(0).CompareTo(oTypeSignal.NumChildSignals)

            If nRet <> 0 Then
                Return nRet
            End If

            For idx As Integer = 0 To maoTree.GetLength(0) - 1

                Dim localChildSignal As CVotingSignals = DirectCast(Me.maoTree(idx), CVotingSignals) : Debug.Assert(localChildSignal IsNot Nothing, "localChildSignal is Nothing")
                Dim remoteChildSignal As CVotingSignals = DirectCast(oTypeSignal.ChildSignals(idx), CVotingSignals) : Debug.Assert(remoteChildSignal IsNot Nothing, "remoteChildSignal is Nothing")

                nRet = localChildSignal.CompareTo(remoteChildSignal)

                If nRet <> 0 Then
                    Return nRet
                End If

            Next

            ' mcolSignals is a SortedList, so both sides hold their keys in sorted order, and the
            ' first key that differs at the same position decides.
            nRet = mcolSignals.Count.CompareTo(oTypeSignal.mcolSignals.Count)

            If nRet <> 0 Then
                Return nRet
            End If

            For idx As Integer = 0 To mcolSignals.Count - 1

                nRet = CStr(mcolSignals.GetKey(idx)).CompareTo(CStr(oTypeSignal.mcolSignals.GetKey(idx)))

                If nRet <> 0 Then
                    Return nRet
                End If

                tSignals1 = DirectCast(mcolSignals.GetByIndex(idx), TypeSignals)
                tSignals2 = DirectCast(oTypeSignal.mcolSignals.GetByIndex(idx), TypeSignals)

                ' TypeSignals.CompareTo decides the order of two sets stored under the same key.
                nRet = tSignals1.CompareTo(tSignals2)

                If nRet <> 0 Then
                    Return nRet
                End If

            Next

            Return 0

        Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)

            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)

        End Try

    End Function

    ''' <summary>
    ''' Reads, in this order: an Int16 that is skipped, a date table, symbol, country, exchange,
    ''' symbol type, unique id, six flags, the signal sets and then the child nodes, each child
    ''' built recursively from the same reader. The order must match the writer exactly, because a
    ''' shift misreads every field after it.
    ''' </summary>
    Public Overrides Sub FromBinary(ByVal oBin As IO.BinaryReader, _
                                    ByVal adActualDPDates() As Date, _
                                    ByVal oConditionsMgr As CConditionManager)

        Dim sEstr As String = String.Empty

        Try
            oBin.ReadInt16()

            Dim nNumChildSignals As Integer
            Dim nNumSignals As Integer

            ' Each date is an 8-byte double, so 8 is the minimum size checked per item.
            Dim nNumOriginalDates As Integer = ReadBoundedCount(oBin, 8)
            Dim adOriginalDPDates(nNumOriginalDates - 1) As Date
            Dim idx As Integer

            For idx = 0 To nNumOriginalDates - 1

                adOriginalDPDates(idx) = Date.FromOADate(oBin.ReadDouble())
                ' FromOADate returns an unspecified kind; relabelling the ticks as UTC and then
                ' converting makes the stored value shift by the local offset. Example: at UTC+2 a
                ' stored 10:00 becomes 12:00.
                adOriginalDPDates(idx) = New Date(adOriginalDPDates(idx).Ticks, DateTimeKind.Utc) 'OADate is Local Time!
                adOriginalDPDates(idx) = adOriginalDPDates(idx).ToLocalTime()

            Next

            msSymbol = CResultsMgr.StringFromBinary(oBin)
            msCountry = CResultsMgr.StringFromBinary(oBin)
            msExchange = CResultsMgr.StringFromBinary(oBin)
            mnSymbolType = CType(oBin.ReadInt16(), enuSymbolType)
            msUniqueId = CResultsMgr.StringFromBinary(oBin)

            mbVotePassed = oBin.ReadBoolean()

            mbHasVote = oBin.ReadBoolean()
            ' bHasScores and bHasFilterTracks go to each TypeSignals constructor and are not kept
            ' on this node.
            Dim bHasScores As Boolean = oBin.ReadBoolean()
            mbHasTracks = oBin.ReadBoolean()
            mbHasFilters = oBin.ReadBoolean()
            Dim bHasFilterTracks As Boolean = oBin.ReadBoolean()

            ' Types Signals
            nNumSignals = ReadBoundedCount(oBin, 1)
            mcolSignals = New SortedList(nNumSignals)
            For idx = 0 To nNumSignals - 1

                Dim tSignals As New TypeSignals(oBin, adOriginalDPDates, adActualDPDates, mbHasVote, mbHasTracks, mbHasFilters, bHasFilterTracks, bHasScores, oConditionsMgr)
                Dim periodicity As New CPeriod(tSignals.nPeriodicity, tSignals.nCompression)
                ' SortedList.Add throws on a duplicate key, so two sets with the same periodicity
                ' and compression in one stream stop the load.
                mcolSignals.Add(periodicity.Key, tSignals)

            Next

            ' Array of children
            nNumChildSignals = ReadBoundedCount(oBin, 1)
            ' A zero count gives an empty array, so after a completed load maoTree is not Nothing.
            ReDim maoTree(nNumChildSignals - 1)
            For idx = 0 To maoTree.Length - 1
                ' Each child receives this call's actual dates and condition manager and reads
                ' from the same reader position.
                maoTree(idx) = New CVotingSignals(oBin, adActualDPDates, oConditionsMgr)
            Next

        Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)

            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)

        End Try

    End Sub

    ''' <summary>
    ''' Looks up the cached aligned signals for this periodicity, compression and offset; when the
    ''' key is missing, TryGetValue returns False and sets oAlignSignal to Nothing.
    ''' </summary>
    Public Function TryGetAlignedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer, ByRef oAlignSignal As CVotingSignalsBase) As Boolean

        Dim sEstr As String = String.Empty

        Try

            Return mcolAlignSignals.TryGetValue(PCKey(nPeriodicity, nCompression, nOffset), oAlignSignal)

        Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)

            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)

        End Try

    End Function

    Public Function ContainsAlignedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer) As Boolean

        Dim sEstr As String = String.Empty

        Try

            Return mcolAlignSignals.ContainsKey(PCKey(nPeriodicity, nCompression, nOffset))

        Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)

            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)

        End Try

    End Function

    ''' <summary>
    ''' Replaces any existing entry under the same key; passing Nothing only removes it, which makes
    ''' this the delete path as well.
    ''' </summary>
    Public Sub AddAlignedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer, ByVal oAlignSignals As CVotingSignalsBase)

        Dim sEstr As String = String.Empty

        Try
            Dim oKey As String = PCKey(nPeriodicity, nCompression, nOffset)

            If mcolAlignSignals.ContainsKey(oKey) Then

                mcolAlignSignals.Remove(oKey)

            End If

            If oAlignSignals IsNot Nothing Then

                mcolAlignSignals.Add(oKey, oAlignSignals)

            End If

        Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)

            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)

        End Try

    End Sub

    Public Sub ClearAlignedSignals()

        Dim sEstr As String = String.Empty

        Try
            If mcolAlignSignals.Count <> 0 Then

                mcolAlignSignals.Clear()

            End If

        Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)

            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)

        End Try

    End Sub

    ''' <summary>
    ''' Reads an Int32 count and rejects it if it is negative or, on a seekable stream, if the count
    ''' times nMinItemSize exceeds the bytes left. Example: a count of 1000 with size 8 needs 8000
    ''' bytes, so with 5000 remaining it throws EndOfStreamException. CLng keeps the product from
    ''' overflowing Integer. Non-seekable streams get only the sign check.
    ''' </summary>
    Private Shared Function ReadBoundedCount(ByVal oBin As IO.BinaryReader, ByVal nMinItemSize As Integer) As Integer

        Dim nCount As Integer = oBin.ReadInt32()

        If nCount < 0 Then
            Throw New IO.InvalidDataException("Invalid item count in signals stream.")
        End If

        Dim oStream As IO.Stream = oBin.BaseStream

        If oStream.CanSeek AndAlso (CLng(nCount) * nMinItemSize > oStream.Length - oStream.Position) Then
            Throw New IO.EndOfStreamException("Item count exceeds remaining signals stream data.")
        End If

        Return nCount

    End Function

    ''' <summary>
    ''' Example: offset 42, periodicity value 3 and compression 1 give "00042;3;1". The offset is
    ''' zero-padded to five characters, and longer values are left as they are.
    ''' </summary>
    Private Function PCKey(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer) As String

        Return CStr(nOffset).PadLeft(5, "0"c) & ";" & CStr(CInt(nPeriodicity)) & ";" & CStr(nCompression)

    End Function

    ''' <summary>
    ''' The getter and setter only return and store the field; no validation or conversion applies.
    ''' </summary>
    Public Property LastBackTestDate() As Date
        Get
            Dim sEstr As String = String.Empty

            Try
                Return mdLastBackTestDate
            Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)
                LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)
            End Try
        End Get
        Set(ByVal value As Date)
            mdLastBackTestDate = value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the caller's CNSDPBase reference as given.
    ''' </summary>
    Public Property DPLastBackTest() As CNSDPBase
        Get
            Dim sEstr As String = String.Empty

            Try
                Return moDPLastBackTest
            Catch Exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEstr)
                LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEstr, False)
            End Try
        End Get
        Set(ByVal value As CNSDPBase)
            moDPLastBackTest = value
        End Set
    End Property

End Class
