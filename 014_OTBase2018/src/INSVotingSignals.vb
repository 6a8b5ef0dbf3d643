' Holds the signal data for one symbol, and nearly every member is keyed by a periodicity and
' compression pair. That data is a vote line with long and short scores, named system tracks, a
' voted filter plus named filters, orders and statistics. Vote-line and track signals come in two
' forms: a full form with an explicit anRec array, and a Range form addressed by lStartRec and
' lNumRec. The Convert methods take a source and a target INSDP. NumChildSignals,
' GetAlignedSignals, CopyTo and Merge relate several signal sets to each other.
Imports System.Runtime.InteropServices

<Guid("BDE4AD67-315E-4308-ADFE-334E3A449A84")> _
Public Interface INSVotingSignals

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ' in limbo 
    Property VotedPassed() As Boolean

    ' Vote Line
    ' Retrieve vote line and pass back even number of signals?
    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Returns a count and fills four ByRef arrays. Unlike VotedSignalsRange, it returns an anRec
    ''' array alongside anSig instead of taking a start record and a length.
    ''' </summary>
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    ''' <summary>
    ''' Source strings come back through asSource. SetVoteLineSource takes an asSource array of the
    ''' same kind together with an lNumSignals count.
    ''' </summary>
    Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer

    ' Set vote line and pass in even number of signals?
    Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    ' Set vote line and pass in even number of signals?
    Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef asSource() As String)

    ' Tracks
    Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer)
    ''' <summary>
    ''' The Range form of AddSystem: it takes lStartRec and lNumRec in place of lNumSignals and
    ''' anRec.
    ''' </summary>
    Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer)
    ''' <summary>
    ''' The count covers one periodicity and compression pair. The nIndex used by TrackSignals,
    ''' TrackSignalsRange, UpdateTrackIndex, CalcTrackStatistics, SetTrackStatistics and
    ''' TrackStatistics selects a track within that pair.
    ''' </summary>
    Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Everything about one track comes back ByRef: its name, the bPassed and bForced flags, its
    ''' own nSystemPeriodicity and nSystemCompression next to the pair used for the lookup, its
    ''' signals and its colour.
    ''' </summary>
    Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef lColor As Integer) As Integer
    Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer
    ''' <summary>
    ''' The track is named both by sSystem and by nIndex, and the call carries new bPassed and
    ''' bForced values for it.
    ''' </summary>
    Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
    ''' <summary>
    ''' Scoped to the given periodicity and compression pair, as is ClearFilters.
    ''' </summary>
    Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ' Filter
    Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    ''' <summary>
    ''' Fills the ByRef abLong and abShort arrays and returns a count. SetVotedFilter takes the same
    ''' pair of arrays with an lNumRec length.
    ''' </summary>
    Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    ' Filters
    Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal sShortName As String, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Returns one named filter chosen by nIndex: its full name, its short name and its long and
    ''' short Boolean arrays, all through ByRef parameters.
    ''' </summary>
    Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sFilterShortName As String, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ' order information
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' GetOrders and SetOrders pass a COrderStrategy array by reference. Only SetOrders is given
    ''' the count, in lNumOrders.
    ''' </summary>
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumOrders As Integer, ByRef atOrders() As COrderStrategy)
    ''' <summary>
    ''' Unlike the other order members, saving needs an INSDP, a profile name and the analysis
    ''' settings by reference.
    ''' </summary>
    Sub SaveOrders(ByVal oDP As INSDP, _
                   ByVal sProfileName As String, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, _
                   ByRef tAnalyzeSettings As TypeAnalyzeSettings)


    ' returns the number of systems voting at the period begin of a given bar.
    Sub CalcVotedStatistics(ByVal oDP As INSDP, _
                            ByVal nNumBarsPerYear As Integer, _
                            ByVal oSymbol As INSSymbol, _
                            ByVal oProfitData As IProfitData, _
                            ByVal nPeriodicity As enuPeriodicity, _
                            ByVal nCompression As Short, _
                            ByVal lRec As Integer, _
                            ByVal lBegBT As Integer, _
                            ByVal lLenBT As Integer, _
                            ByVal lBegFT As Integer, _
                            ByVal lLenFT As Integer, _
                            ByVal bAllStrategies As Boolean, _
                            ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    ''' <summary>
    ''' Stores a TSTATS supplied by the caller. CalcVotedStatistics instead builds statistics from
    ''' the INSDP, the symbol and the profit data, using the begin and length pairs lBegBT/lLenBT
    ''' and lBegFT/lLenFT.
    ''' </summary>
    Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

    ''' <summary>
    ''' The per-track counterpart of CalcVotedStatistics. It selects a track by nIndex and also
    ''' takes dBTEndDate, which SetTrackStatistics and TrackStatistics take as well, so callers must
    ''' pass the same date on both the storing and the reading side.
    ''' </summary>
    Sub CalcTrackStatistics(ByVal oDP As INSDP, _
                            ByVal nNumBarsPerYear As Integer, _
                            ByVal oSymbol As INSSymbol, _
                            ByVal oProfitData As IProfitData, _
                            ByVal nPeriodicity As enuPeriodicity, _
                            ByVal nCompression As Short, _
                            ByVal nIndex As Integer, _
                            ByVal dBTEndDate As Date, _
                            ByVal lRec As Integer, _
                            ByVal lBegBT As Integer, _
                            ByVal lLenBT As Integer, _
                            ByVal lBegFT As Integer, _
                            ByVal lLenFT As Integer)

    ' This makes sure that the stats calc came from the strategy they asked for and
    ' that the stats calculation date isnt inconsistent with me.
    Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats)

    ''' <summary>
    ''' Reads the stored voted statistics into a ByRef TSTATS. The signature matches
    ''' INSVoteLine.VotedStatistics.
    ''' </summary>
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
    ' Same as before except for one bar 
    Sub SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)
    ' Get the statistics by individual system
    Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tStats As TypeSysStats)

    ''' <summary>
    ''' ConvertTracks, ConvertFilters and ConvertVoteLine all take a source oDPFrom, a target oDPTo
    ''' and bPreventCheating. The track and vote-line conversions also take bSignalsOnly and before
    ''' and after tolerances, while ConvertFilters takes bPreviousBar instead.
    ''' </summary>
    Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, _
                      ByVal nCompression As Short, _
                      ByVal oDPFrom As INSDP, _
                      ByVal oDPTo As INSDP, _
                      ByVal bPreventCheating As Boolean, _
                      ByVal bSignalsOnly As Boolean, _
                      ByVal nToleranceBefore As Integer, _
                      ByVal nToleranceAfter As Integer)

    Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short, _
                       ByVal oDPFrom As INSDP, _
                       ByVal oDPTo As INSDP, _
                       ByVal bPreventCheating As Boolean, _
                       ByVal bPreviousBar As Boolean)

    ''' <summary>
    ''' Only the vote-line conversion takes the target symbol and a ByRef TypeTradeCommissions.
    ''' </summary>
    Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short, _
                        ByVal oDPFrom As INSDP, _
                        ByVal oDPTo As INSDP, _
                        ByVal oSymbolTo As INSSymbol, _
                        ByRef tCommissions As TypeTradeCommissions, _
                        ByVal bPreventCheating As Boolean, _
                        ByVal bSignalsOnly As Boolean, _
                        ByVal nToleranceBefore As Integer, _
                        ByVal nToleranceAfter As Integer)


    ' Related to hierarchial signals
    ReadOnly Property UniqueId() As String
    ''' <summary>
    ''' HasVote, HasTracks and HasFilters repeat the queries that INSStrategyBlock declares, so a
    ''' signal set can answer them without its block.
    ''' </summary>
    ReadOnly Property HasVote() As Boolean
    ReadOnly Property HasTracks() As Boolean
    ReadOnly Property HasFilters() As Boolean
    ''' <summary>
    ''' NumChildSignals is writable, unlike the other hierarchy members.
    ''' </summary>
    Property NumChildSignals() As Integer
    Function GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer ' for now, just the first level
    ''' <summary>
    ''' GetSignals and GetStrategySignals both take an sUniqueId and return an INSVotingSignals, so
    ''' a caller can reach another signal set by id through this one.
    ''' </summary>
    Function GetSignals(ByVal sUniqueId As String) As INSVotingSignals
    Function GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals
    ''' <summary>
    ''' The three flags select which parts are copied into oSignals: tracks, vote line and filters.
    ''' </summary>
    Sub CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean)
    ''' <summary>
    ''' Takes a source set and a record span from nStartRec to nEndRec. bOverwriteEntireSection
    ''' chooses how the whole span is handled.
    ''' </summary>
    Sub Merge(ByVal oSignalsSource As INSVotingSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)

    ''' <summary>
    ''' These four setters change the identity read back through Symbol, Country, Exchange and
    ''' SymbolType.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String)
    Sub SetCountry(ByVal sCountry As String)
    Sub SetExchange(ByVal sExchange As String)
    Sub SetSymbolType(ByVal SymbolType As enuSymbolType)

End Interface
