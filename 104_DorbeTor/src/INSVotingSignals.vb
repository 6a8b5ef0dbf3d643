''' <summary>
''' Voting signals of a symbol
''' </summary>
<Runtime.InteropServices.Guid("72037388-B0F2-42F3-BD8D-CF3E2046370E")> _
Public Interface INSVotingSignals


    ' Symbol properties
    ReadOnly Property Symbol() As String
    ''' <summary>
    ''' Country, Exchange and SymbolType are read-only here; within this interface they are set only
    ''' through SetSymbol, SetCountry, SetExchange and SetSymbolType.
    ''' </summary>
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ''' <summary>
    ''' Apart from this object-wide flag, a separate bPassed flag is stored for each track: it is
    ''' passed to AddSystem and UpdateTrackIndex and read back by TrackSignals.
    ''' </summary>
    Property VotedPassed() As Boolean


    ' Voted
    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Signal, filter, order and statistics members are keyed by a periodicity/compression pair, so
    ''' each aggregation is addressed separately. VotedSignalsRange takes a start record and a count
    ''' instead and has no anRec output.
    ''' </summary>
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo As TypePatternSystemInfo(), ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo As TypePatternSystemInfo(), ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    ''' <summary>
    ''' The source strings are written separately through SetVoteLineSource, which takes its own
    ''' signal count.
    ''' </summary>
    Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer

    ''' <summary>
    ''' SetVoteLine is the write counterpart of VotedSignals and takes both a record count and a
    ''' signal count. SetVoteLineRange matches VotedSignalsRange, with a start record and a count.
    ''' </summary>
    Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo As TypePatternSystemInfo(), ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo As TypePatternSystemInfo(), ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef asSource() As String)

    ' Tracks
    Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo As TypePatternSystemInfo())
    ''' <summary>
    ''' AddSystem registers a track with a name, passed and forced flags and a colour.
    ''' AddSystemRange takes lStartRec/lNumRec and omits anRec, matching TrackSignalsRange.
    ''' </summary>
    Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo As TypePatternSystemInfo())
    Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Tracks are addressed by nIndex. TrackSignals returns the system's own periodicity and
    ''' compression through ByRef parameters, separately from the key pair passed in.
    ''' </summary>
    Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo As TypePatternSystemInfo(), ByRef lColor As Integer) As Integer
    Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer
    ''' <summary>
    ''' UpdateTrackIndex receives both the system name and an index, together with new passed and
    ''' forced flags.
    ''' </summary>
    Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
    Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ' Voted filter
    Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    ''' <summary>
    ''' The voted filter is one long and one short Boolean array. SetVotedFilter takes a record
    ''' count with them, and VotedFilter returns an Integer while filling both arrays ByRef.
    ''' </summary>
    Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer

    ' Filters
    Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal sShortName As String, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    ''' <summary>
    ''' Filters are added with a name and a short name and are read back by index through
    ''' TrackFilter.
    ''' </summary>
    Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sFilterShortName As String, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ' Orders
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Orders can be read as COrderStrategy or as IOrderStrategy, but in this interface they are
    ''' written only as COrderStrategy, through SetOrders.
    ''' </summary>
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As IOrderStrategy) As Integer
    Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumOrders As Integer, ByRef atOrders() As COrderStrategy)
    ''' <summary>
    ''' Besides the aggregation key and the analysis settings, SaveOrders needs a data object and a
    ''' profile name.
    ''' </summary>
    Sub SaveOrders(ByVal oDP As INSDP, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)

    ' Statistics

    ' 1- Calculation functions
    Sub CalcVotedStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    ''' <summary>
    ''' Each statistics group has a Calc method, a Set method that takes a finished structure, and a
    ''' get method that returns it ByRef (TSTATS for voted, TypeSysStats for tracks).
    ''' </summary>
    Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

    ''' <summary>
    ''' Track statistics are also keyed by track index and dBTEndDate, and SetTrackStatistics takes
    ''' the same TypeSysStats type that TrackStatistics returns.
    ''' </summary>
    Sub CalcTrackStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer)
    Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats)

    ' 2 - Get functions
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
    ''' <summary>
    ''' Unlike VotedStatistics, SignalStatistics takes a data object, a date and a bAllStrategies
    ''' flag.
    ''' </summary>
    Sub SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)
    Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tStats As TypeSysStats)

    ' Pricing tracks to another aggregation
    Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
    ''' <summary>
    ''' Each Convert method takes source and target data objects (oDPFrom, oDPTo) plus a
    ''' bPreventCheating flag. ConvertVoteLine additionally needs the target symbol and a commission
    ''' structure.
    ''' </summary>
    Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean)
    Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal oSymbolTo As INSSymbol, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)

    ' Other properties, relative to the strategy used in DDE
    ReadOnly Property UniqueId() As String
    ''' <summary>
    ''' These flags are read-write here, while INSStrategyBlock exposes read-only flags with the
    ''' same names.
    ''' </summary>
    Property HasVote() As Boolean
    Property HasTracks() As Boolean
    Property HasFilters() As Boolean
    Property NumChildSignals() As Integer

    ''' <summary>
    ''' GetAlignedSignals fills a ByRef array of INSVotingSignals and returns an Integer. GetSignals
    ''' and GetStrategySignals each return one INSVotingSignals for a unique id.
    ''' </summary>
    Function GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer
    Function GetSignals(ByVal sUniqueId As String) As INSVotingSignals
    Function GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals
    ''' <summary>
    ''' CopyTo takes a target object and three flags selecting tracks, vote and filters. Merge takes
    ''' a source object, a start and end record and an overwrite flag.
    ''' </summary>
    Sub CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean)
    Sub Merge(ByVal oSignalsSource As INSVotingSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)

    ''' <summary>
    ''' These setters are the only write path, within this interface, for the read-only Symbol,
    ''' Country, Exchange and SymbolType properties.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String)
    Sub SetCountry(ByVal sCountry As String)
    Sub SetExchange(ByVal sExchange As String)
    Sub SetSymbolType(ByVal SymbolType As enuSymbolType)

End Interface
