' Declares the COM-visible store of voting results for one symbol. Most members take a periodicity
' and compression pair to select the timeframe they act on. For each timeframe it holds a combined
' vote line (signals, records, long and short scores, sources), tracks added per system, long and
' short filters, orders and statistics. Setters and adders such as SetVoteLine, AddSystem,
' AddFilter and SetOrders are matched by readers such as VotedSignals, TrackSignals, TrackFilter
' and GetOrders. Range variants take a start record and a record count, and GetSignals,
' GetStrategySignals and GetAlignedSignals reach other INSVotingSignals objects.
Imports System.Runtime.InteropServices

'~~> GUID for interface INSVotingSignals
<Guid("4d928267-325d-4ef6-952d-6241511d512a")> Public Interface INSVotingSignals

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType

#Region "Vote"

    Property VotedPassed() As Boolean

    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

    ''' <summary>
    ''' All four arrays are ByRef, so the implementation can replace them; read them from the
    ''' caller's variables after the call.
    ''' </summary>
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer

    ''' <summary>
    ''' Unlike VotedSignals, the range form takes lStartRec and lNumRec and has no anRec array.
    ''' </summary>
    Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer

    Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer

    ''' <summary>
    ''' Takes a record count (nNumRec) and a signal count (lNumSignals) separately. Its arrays are
    ''' ByRef even in this setter, so an implementation is able to change the caller's arrays too.
    ''' </summary>
    Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)

    Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)

    ''' <summary>
    ''' Counterpart of VotedSignalsSource; lNumSignals is passed separately from the length of
    ''' asSource.
    ''' </summary>
    Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef asSource() As String)

    ''' <summary>
    ''' Adds one system as a track with its name, passed and forced flags and colour. TrackSignals
    ''' returns those same fields by index, plus the system's own periodicity and compression.
    ''' </summary>
    Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer)

    Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer)

    Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

    ''' <summary>
    ''' nIndex selects the track; every other output comes back through ByRef arguments.
    ''' </summary>
    Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef lColor As Integer) As Integer

    Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer

    Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)

    Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

#End Region

    Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)

    Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer

    ''' <summary>
    ''' TrackFilter returns the same name, short name and long and short arrays by index.
    ''' </summary>
    Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal sShortName As String, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)

    Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

    Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sFilterShortName As String, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer

    Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer

    ''' <summary>
    ''' Counterpart of GetOrders; lNumOrders is passed separately from the array's length.
    ''' </summary>
    Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumOrders As Integer, ByRef atOrders() As COrderStrategy)

    ''' <summary>
    ''' Needs the INSDP data source and a profile name, and takes the settings ByRef, so it can
    ''' change the caller's TypeAnalyzeSettings.
    ''' </summary>
    Sub SaveOrders(ByVal oDP As INSDP, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)

    ''' <summary>
    ''' Takes two record windows, lBegBT/lLenBT and lBegFT/lLenFT, each given as a start and a
    ''' length. As a Sub whose only ByRef argument is the settings, it returns no statistics
    ''' directly; VotedStatistics is the member that fills a TSTATS.
    ''' </summary>
    Sub CalcVotedStatistics(ByVal oDP As INSDP, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)

    Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

    ''' <summary>
    ''' Uses the same two windows plus a track index and dBTEndDate; SetTrackStatistics and
    ''' TrackStatistics take the same index and date pair.
    ''' </summary>
    Sub CalcTrackStatistics(ByVal oDP As INSDP, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer)

    Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats)

    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

    ''' <summary>
    ''' Selects by a date, where the other statistics members use records or a track index.
    ''' </summary>
    Sub SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)

    Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tStats As TypeSysStats)

    ''' <summary>
    ''' Each convert member takes a source and a target INSDP. ConvertVoteLine also needs the target
    ''' symbol and commission settings, and ConvertFilters takes bPreviousBar in place of the
    ''' signals-only and tolerance arguments.
    ''' </summary>
    Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)

    Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean)

    Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal oSymbolTo As INSSymbol, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)

    ReadOnly Property UniqueId() As String

    ReadOnly Property HasVote() As Boolean

    ReadOnly Property HasTracks() As Boolean

    ReadOnly Property HasFilters() As Boolean

    ''' <summary>
    ''' Read-write, unlike the other counts, which are functions keyed by timeframe.
    ''' </summary>
    Property NumChildSignals() As Integer

    Function GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer

    Function GetSignals(ByVal sUniqueId As String) As INSVotingSignals

    Function GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals

    ''' <summary>
    ''' The three flags choose which of tracks, vote line and filters go to oSignals.
    ''' </summary>
    Sub CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean)

    ''' <summary>
    ''' Takes a record span from oSignalsSource, given as nStartRec to nEndRec, together with the
    ''' bOverwriteEntireSection flag.
    ''' </summary>
    Sub Merge(ByVal oSignalsSource As INSVotingSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)


    ''' <summary>
    ''' These setters exist because the Symbol, Country, Exchange and SymbolType properties above
    ''' are ReadOnly.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String)
    Sub SetCountry(ByVal sCountry As String)
    Sub SetExchange(ByVal sExchange As String)
    Sub SetSymbolType(ByVal SymbolType As enuSymbolType)


End Interface
