' Declares a store of signals for one symbol, kept per periodicity and compression pair. It holds
' a voted line, tracks added per system, voted and per-filter Boolean arrays, orders and
' statistics, with writers and readers for each. Every member in those groups takes the pair. Only
' the symbol properties, VotedPassed, UniqueId, the Has flags, NumChildSignals and the child
' lookup, copy, merge and setter members do not. Array data moves through ByRef parameters, so
' readers may resize the caller's arrays.
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
<Guid("5B08C205-8F62-4E14-8067-F01D846CD9DA")> _
Public Interface INSVotingSignals

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType

    '************************
    'Voted
    '************************
    Property VotedPassed() As Boolean
    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' The full form returns record numbers in anRec. VotedSignalsRange drops anRec and takes
    ''' lStartRec and lNumRec instead.
    ''' </summary>
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    ''' <summary>
    ''' Source strings are kept apart from the signal arrays; they are read here and written by
    ''' SetVoteLineSource.
    ''' </summary>
    Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer
    ''' <summary>
    ''' Writes the same shape that VotedSignals reads: nNumRec and lNumSignals come first, followed
    ''' by the same five arrays including anRec.
    ''' </summary>
    Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef asSource() As String)
    ''' <summary>
    ''' AddSystem and AddSystemRange take the voted arrays without scores, plus a name, passed and
    ''' forced flags, and a colour. TrackSignals reads those fields back by index.
    ''' </summary>
    Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo)
    Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo)

    '*************************
    'Tracks
    '*************************
    Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Besides the fields AddSystem takes, also hands back a separate periodicity and compression
    ''' through nSystemPeriodicity and nSystemCompression.
    ''' </summary>
    Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef lColor As Integer) As Integer
    Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer
    ''' <summary>
    ''' Takes a system name, an index and the passed and forced flags, with no signal arrays.
    ''' </summary>
    Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
    Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    '*************************
    'Voted Filter
    '*************************
    Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    ''' <summary>
    ''' Each added filter carries a name and a short name besides its long and short arrays.
    ''' TrackFilter returns those four by index, and ClearFilters takes only the pair.
    ''' </summary>
    Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal sShortName As String, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sFilterShortName As String, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    '************************
    'Orders
    '************************
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As IOrderStrategy) As Integer
    ''' <summary>
    ''' Only the COrderStrategy form can be set; GetOrdersEx reads orders as IOrderStrategy.
    ''' </summary>
    Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumOrders As Integer, ByRef atOrders() As COrderStrategy)
    ''' <summary>
    ''' Takes an INSDP, a profile name and a ByRef TypeAnalyzeSettings besides the pair; the orders
    ''' themselves are not passed in.
    ''' </summary>
    Sub SaveOrders(ByVal oDP As INSDP, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)

    '*************************
    'Statistics
    '*************************
    Sub CalcVotedStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    ''' <summary>
    ''' SetVotedStatistics writes a TSTATS, and VotedStatistics returns the same structure ByRef.
    ''' </summary>
    Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

    Sub CalcTrackStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer)
    ''' <summary>
    ''' Track statistics use TypeSysStats rather than TSTATS. The calc, set and read forms all
    ''' address them by both nIndex and dBTEndDate.
    ''' </summary>
    Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats)

    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
    Sub SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)
    Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tStats As TypeSysStats)

    '*************************
    'Convert systems
    '*************************
    Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
    Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean)
    Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal oSymbolTo As INSSymbol, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)

    ReadOnly Property UniqueId() As String
    Property HasVote() As Boolean
    Property HasTracks() As Boolean
    Property HasFilters() As Boolean
    Property NumChildSignals() As Integer

    ''' <summary>
    ''' Returns an Integer and fills a ByRef array typed as this same interface, so child signal
    ''' objects expose the same members.
    ''' </summary>
    Function GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer
    Function GetSignals(ByVal sUniqueId As String) As INSVotingSignals
    Function GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals

    ''' <summary>
    ''' The three flags match by name the track, vote and filter groups.
    ''' </summary>
    Sub CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean)

    ''' <summary>
    ''' Takes another INSVotingSignals and a record span from nStartRec to nEndRec;
    ''' bOverwriteEntireSection is the only mode flag.
    ''' </summary>
    Sub Merge(ByVal oSignalsSource As INSVotingSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)

    ''' <summary>
    ''' These setters are the only way this interface offers to change the four read-only identity
    ''' properties at its top.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String)
    Sub SetCountry(ByVal sCountry As String)
    Sub SetExchange(ByVal sExchange As String)
    Sub SetSymbolType(ByVal SymbolType As enuSymbolType)

End Interface
