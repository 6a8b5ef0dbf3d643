''' <summary>
''' The voting signals of a strategy: the vote line it inherits from CVoteLineBase, plus the
''' tracks, filters, orders and statistics of each timeframe. The voting engine supplies the
''' concrete class (CVotingSignals); INSVotingSignals is satisfied directly where the shapes
''' agree and through Private adapters where the interface takes INSDP or INSVotingSignals.
''' </summary>
Public MustInherit Class CVotingSignalsBase
    Inherits CVoteLineBase
    Implements INSVotingSignals

    ''' <summary>
    ''' Every member from here to SetVoteLineRange is MustOverride, so this class cannot be created
    ''' and the concrete class supplies each body. Members whose parameters match INSVotingSignals
    ''' exactly carry an Implements clause and serve the interface with no adapter. Many are keyed
    ''' by an nPeriodicity and nCompression pair that names the timeframe they read or write.
    ''' </summary>
    Public MustOverride Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumSignalsSource As Integer, ByRef asSource() As String) Implements INSVotingSignals.SetVoteLineSource
    ''' <summary>
    ''' The arrays are ByRef, so an override may resize or replace the caller's arrays. nNumSignals
    ''' travels with them as a separate count, not as their length.
    ''' </summary>
    Public MustOverride Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal nColor As Integer, ByVal nNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo) Implements INSVotingSignals.AddSystem
    ''' <summary>
    ''' In place of nNumSignals and anRec this form takes nStartRec and nNumRec, and passes only
    ''' anSig and atPatternInfo.
    ''' </summary>
    Public MustOverride Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal nColor As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo) Implements INSVotingSignals.AddSystemRange
    Public MustOverride Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean) Implements INSVotingSignals.UpdateTrackIndex
    Public MustOverride Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements INSVotingSignals.ClearTracks
    Public MustOverride Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements INSVotingSignals.ClearFilters
    ''' <summary>
    ''' Returns an Integer and hands the long and short Boolean arrays back through ByRef.
    ''' SetVotedFilter takes the same pair plus an explicit lNumRec.
    ''' </summary>
    Public MustOverride Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer Implements INSVotingSignals.VotedFilter
    Public MustOverride Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, ByRef abLongs() As Boolean, ByRef abShorts() As Boolean) Implements INSVotingSignals.SetVotedFilter
    Public MustOverride Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sFilterName As String, ByVal sShortName As String, ByVal nNumRec As Integer, ByRef abLongs() As Boolean, ByRef abShorts() As Boolean) Implements INSVotingSignals.AddFilter
    Public MustOverride Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sShortFilterName As String, ByRef abLongs() As Boolean, ByRef abShorts() As Boolean) As Integer Implements INSVotingSignals.TrackFilter
    Public MustOverride Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVotingSignals.NumFilters
    Public MustOverride Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumOrders As Integer, ByRef aoOrders() As COrderStrategy) Implements INSVotingSignals.SetOrders
    ''' <summary>
    ''' There is no Implements clause, so this member and the others here without one are reached
    ''' only through a CVotingSignalsBase reference.
    ''' </summary>
    Public MustOverride Sub GetSignalSources(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSources() As String)
    ''' <summary>
    ''' Takes the concrete CNSDPBase where INSVotingSignals.SaveOrders takes INSDP. Because the
    ''' shapes differ, the interface is met by the Private vs_SaveOrders adapter, which casts and
    ''' forwards here. SignalStatistics, CalcVotedStatistics and CalcTrackStatistics follow the same
    ''' pattern.
    ''' </summary>
    Public MustOverride Sub SaveOrders(ByVal oDP As CNSDPBase, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    Public MustOverride Sub SignalStatistics(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)
    Public MustOverride Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef t_Stats As TypeSysStats) Implements INSVotingSignals.TrackStatistics
    ''' <summary>
    ''' tAnalyzeSettings is ByRef, so changes the override makes to the structure reach the caller.
    ''' The record arguments come as begin and length pairs after nRec.
    ''' </summary>
    Public MustOverride Sub CalcVotedStatistics(ByVal oDP As CNSDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nRec As Integer, ByVal nBegBT As Integer, ByVal nLenBT As Integer, ByVal nBegFT As Integer, ByVal nLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    Public MustOverride Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS) Implements INSVotingSignals.SetVotedStatistics
    ''' <summary>
    ''' Takes the same nIndex and dBTEndDate as TrackStatistics and SetTrackStatistics. Unlike
    ''' TrackStatistics it has no ByRef output, since every parameter is ByVal.
    ''' </summary>
    Public MustOverride Sub CalcTrackStatistics(ByVal oDP As CNSDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal nRec As Integer, ByVal nBegBT As Integer, ByVal nLenBT As Integer, ByVal nBegFT As Integer, ByVal nLenFT As Integer)
    Public MustOverride Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats) Implements INSVotingSignals.SetTrackStatistics
    ''' <summary>
    ''' The three Convert members take a source and a target provider as CNSDPBase. Their adapters
    ''' cast both oDPFrom and oDPTo, so through the interface both must be CNSDPBase instances.
    ''' </summary>
    Public MustOverride Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal oSymbolTo As INSSymbol, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
    Public MustOverride Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
    Public MustOverride Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As CNSDPBase, ByVal oDPTo As CNSDPBase, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean)
    ''' <summary>
    ''' CopyTo and Merge take the other side as CVotingSignalsBase. Their adapters cast an
    ''' INSVotingSignals argument, so an implementation that does not derive from this class fails
    ''' the cast with InvalidCastException.
    ''' </summary>
    Public MustOverride Sub CopyTo(ByVal oDestSignals As CVotingSignalsBase, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilter As Boolean)
    Public MustOverride Sub Merge(ByVal oSourceSignals As CVotingSignalsBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)
    ''' <summary>
    ''' NumChildSignals implements the interface directly, while ChildSignals returns
    ''' CVotingSignalsBase and has no Implements clause.
    ''' </summary>
    Public MustOverride Property NumChildSignals() As Integer Implements INSVotingSignals.NumChildSignals
    Public MustOverride Property ChildSignals(ByVal nIndex As Integer) As CVotingSignalsBase
    ''' <summary>
    ''' Fills a CVotingSignalsBase array and returns an Integer. vs_GetAlignedSignals copies that
    ''' array into the interface-typed array that INSVotingSignals.GetAlignedSignals expects.
    ''' </summary>
    Public MustOverride Function GetAlignedSignals(ByRef aoAlignSignals() As CVotingSignalsBase) As Integer
    ''' <summary>
    ''' GetSignals and GetStrategySignals reach the interface through adapters that widen the result
    ''' to INSVotingSignals. GetSignalsEx, with its nMaxLevelDeep bound, has no interface
    ''' counterpart here.
    ''' </summary>
    Public MustOverride Function GetSignals(ByVal sUniqueId As String) As CVotingSignalsBase
    Public MustOverride Function GetStrategySignals(ByVal sStrategy As String) As CVotingSignalsBase
    Public MustOverride Function GetSignalsEx(ByVal sUniqueId As String, ByVal nMaxLevelDeep As Integer) As CVotingSignalsBase
    Public MustOverride ReadOnly Property UniqueID() As String Implements INSVotingSignals.UniqueID
    Public MustOverride Property HasVote() As Boolean Implements INSVotingSignals.HasVote
    Public MustOverride Property HasTracks() As Boolean Implements INSVotingSignals.HasTracks
    Public MustOverride Property HasFilters() As Boolean Implements INSVotingSignals.HasFilters
    ''' <summary>
    ''' Reads the object's state from a BinaryReader together with a date array and a condition
    ''' manager. It has no Implements clause, so loading goes through the class type.
    ''' </summary>
    Public MustOverride Sub FromBinary(ByVal oBin As IO.BinaryReader, ByVal adActualDPDates() As Date, ByVal oConditionsMgr As CConditionManager)
    Public MustOverride ReadOnly Property Symbol() As String Implements INSVotingSignals.Symbol
    Public MustOverride Sub SetSymbol(ByVal sSymbol As String) Implements INSVotingSignals.SetSymbol
    Public MustOverride ReadOnly Property Country() As String Implements INSVotingSignals.Country
    Public MustOverride Sub SetCountry(ByVal sCountry As String) Implements INSVotingSignals.SetCountry
    Public MustOverride ReadOnly Property Exchange() As String Implements INSVotingSignals.Exchange
    Public MustOverride Sub SetExchange(ByVal sExchange As String) Implements INSVotingSignals.SetExchange
    Public MustOverride ReadOnly Property SymbolType() As enuSymbolType Implements INSVotingSignals.SymbolType
    Public MustOverride Sub SetSymbolType(ByVal nSymbolType As enuSymbolType) Implements INSVotingSignals.SetSymbolType
    Public MustOverride Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVotingSignals.NumTracks
    Public MustOverride Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef lColor As Integer) As Integer Implements INSVotingSignals.TrackSignals
    Public MustOverride Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer Implements INSVotingSignals.TrackSignalsRange
    Public MustOverride Property VotedPassed() As Boolean Implements INSVotingSignals.VotedPassed
    ''' <summary>
    ''' Being the parameterized Default property, it can be read or set as oSignals(nPeriodicity,
    ''' nCompression) without naming TickCount.
    ''' </summary>
    Default Public MustOverride Property TickCount(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Carries Short long and short score arrays beside the signal and pattern arrays. SetVoteLine
    ''' and SetVoteLineRange take the same four arrays; the full form adds nNumRec, nNumSignals and
    ''' anRec.
    ''' </summary>
    Public MustOverride Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer Implements INSVotingSignals.VotedSignalsRange
    Public MustOverride Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer Implements INSVotingSignals.VotedSignalsSource
    Public MustOverride Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal nNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) Implements INSVotingSignals.SetVoteLine
    Public MustOverride Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) Implements INSVotingSignals.SetVoteLineRange


#Region "INSVotingSignals adapters"
    ''' <summary>
    ''' Each adapter in this region is Private, so it is callable only through an INSVotingSignals
    ''' reference. It forwards to the class member that does the work. Here the shapes already
    ''' agree, so the arguments pass through unchanged and the ByRef array written by the callee
    ''' reaches the interface caller.
    ''' </summary>
    Private Function vs_GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer Implements INSVotingSignals.GetOrders
        Return GetOrders(nPeriodicity, nCompression, atOrders)
    End Function

    ''' <summary>
    ''' Differs from vs_GetOrders only in the element type of the array, IOrderStrategy instead of
    ''' COrderStrategy.
    ''' </summary>
    Private Function vs_GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As IOrderStrategy) As Integer Implements INSVotingSignals.GetOrdersEx
        Return GetOrdersEx(nPeriodicity, nCompression, atOrders)
    End Function

    ''' <summary>
    ''' CType to CNSDPBase throws InvalidCastException when the INSDP object is of another class,
    ''' while Nothing passes through as Nothing. The same holds for each provider cast below.
    ''' </summary>
    Private Sub vs_SaveOrders(ByVal oDP As INSDP, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings) Implements INSVotingSignals.SaveOrders
        SaveOrders(CType(oDP, CNSDPBase), sProfileName, nPeriodicity, nCompression, tAnalyzeSettings)
    End Sub

    Private Function vs_NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVotingSignals.NumOrders
        Return NumOrders(nPeriodicity, nCompression)
    End Function

    Private Sub vs_VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS) Implements INSVotingSignals.VotedStatistics
        VotedStatistics(nPeriodicity, nCompression, tStats)
    End Sub

    Private Sub vs_SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS) Implements INSVotingSignals.SignalStatistics
        SignalStatistics(CType(oDP, CNSDPBase), nPeriodicity, nCompression, dDate, bAllStrategies, tStats)
    End Sub

    ''' <summary>
    ''' The interface names the record arguments lRec, lBegBT and so on, while the override names
    ''' them nRec, nBegBT. They bind by position, so the order here must match CalcVotedStatistics
    ''' exactly.
    ''' </summary>
    Private Sub vs_CalcVotedStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings) Implements INSVotingSignals.CalcVotedStatistics
        CalcVotedStatistics(CType(oDP, CNSDPBase), nNumBarsPerYear, oSymbol, oProfitData, nPeriodicity, nCompression, lRec, lBegBT, lLenBT, lBegFT, lLenFT, bAllStrategies, tAnalyzeSettings)
    End Sub

    Private Sub vs_CalcTrackStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer) Implements INSVotingSignals.CalcTrackStatistics
        CalcTrackStatistics(CType(oDP, CNSDPBase), nNumBarsPerYear, oSymbol, oProfitData, nPeriodicity, nCompression, nIndex, dBTEndDate, lRec, lBegBT, lLenBT, lBegFT, lLenFT)
    End Sub

    ''' <summary>
    ''' tCommissions stays ByRef through the forward, so a change the override makes to it reaches
    ''' the interface caller.
    ''' </summary>
    Private Sub vs_ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal oSymbolTo As INSSymbol, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer) Implements INSVotingSignals.ConvertVoteLine
        ConvertVoteLine(nPeriodicity, nCompression, CType(oDPFrom, CNSDPBase), CType(oDPTo, CNSDPBase), oSymbolTo, tCommissions, bPreventCheating, bSignalsOnly, nToleranceBefore, nToleranceAfter)
    End Sub

    Private Sub vs_ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer) Implements INSVotingSignals.ConvertTracks
        ConvertTracks(nPeriodicity, nCompression, CType(oDPFrom, CNSDPBase), CType(oDPTo, CNSDPBase), bPreventCheating, bSignalsOnly, nToleranceBefore, nToleranceAfter)
    End Sub

    Private Sub vs_ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean) Implements INSVotingSignals.ConvertFilters
        ConvertFilters(nPeriodicity, nCompression, CType(oDPFrom, CNSDPBase), CType(oDPTo, CNSDPBase), bPreventCheating, bPreviousBar)
    End Sub

    ''' <summary>
    ''' The three flags are passed in the same order (tracks, vote, filters), with bFilters landing
    ''' in CopyTo's bFilter.
    ''' </summary>
    Private Sub vs_CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean) Implements INSVotingSignals.CopyTo
        CopyTo(CType(oSignals, CVotingSignalsBase), bTracks, bVote, bFilters)
    End Sub

    Private Sub vs_Merge(ByVal oSignalsSource As INSVotingSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean) Implements INSVotingSignals.Merge
        Merge(CType(oSignalsSource, CVotingSignalsBase), nStartRec, nEndRec, bOverwriteEntireSection)
    End Sub

    Private Function vs_GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer Implements INSVotingSignals.GetAlignedSignals
        ' Starts as Nothing so that a result the override leaves unset can be told apart from a
        ' filled array.
        Dim aoBase() As CVotingSignalsBase = Nothing
        ' Assigning to the function name sets the return value. The override's count is returned
        ' as is, whether or not the array was filled.
        vs_GetAlignedSignals = GetAlignedSignals(aoBase)
        ' If the override leaves aoBase as Nothing, aoAlignedSignals is not touched and keeps
        ' whatever the caller passed in.
        If aoBase IsNot Nothing Then
            ' ReDim without Preserve gives a fresh array of the same length and drops the caller's
            ' old contents. For example, a 3-element aoBase gives ReDim aoAlignedSignals(2), which
            ' has slots 0 to 2.
            ReDim aoAlignedSignals(aoBase.Length - 1)
            ' Array.Copy copies references, so both arrays point at the same signal objects. The
            ' copy across element types works because each CVotingSignalsBase implements
            ' INSVotingSignals.
            Array.Copy(aoBase, aoAlignedSignals, aoBase.Length)
        End If
    End Function

    ''' <summary>
    ''' The CVotingSignalsBase result widens implicitly to INSVotingSignals, which this class
    ''' implements, and Nothing comes back as Nothing.
    ''' </summary>
    Private Function vs_GetSignals(ByVal sUniqueId As String) As INSVotingSignals Implements INSVotingSignals.GetSignals
        Return GetSignals(sUniqueId)
    End Function

    ''' <summary>
    ''' The interface names this argument sUniqueId, but it is passed as GetStrategySignals's
    ''' sStrategy argument.
    ''' </summary>
    Private Function vs_GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals Implements INSVotingSignals.GetStrategySignals
        Return GetStrategySignals(sUniqueId)
    End Function

    Private Function vs_NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements INSVotingSignals.NumVotedSignals
        Return NumVotedSignals(nPeriodicity, nCompression)
    End Function

    ''' <summary>
    ''' Forwards all seven arguments unchanged. The five arrays are ByRef at both levels, so arrays
    ''' the callee allocates reach the interface caller.
    ''' </summary>
    Private Function vs_VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer Implements INSVotingSignals.VotedSignals
        Return VotedSignals(nPeriodicity, nCompression, anSig, anRec, atPatternInfo, anLongScore, anShortScore)
    End Function
#End Region

End Class
