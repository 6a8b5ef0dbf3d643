' Declares a per-symbol signal container in which most members are keyed by periodicity and
' compression, so one object holds a separate set for each timeframe. Each set holds a voted line
' with long and short scores, named tracks with passed and forced flags and a color, Boolean long
' and short filters, orders and statistics. Signals come in a form with parallel signal and record
' arrays and a Range form over a start record and a count. Conversion methods carry tracks,
' filters and the vote line from one INSDP to another, and copy, merge and aligned-signal methods
' combine containers.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("0CA752A2-1119-47A7-8ED8-6A67AE3091F4")> _
Public Interface INSVotingSignals

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType

    ''' <summary>
    ''' Single read-write flag for the voted line, separate from the bPassed flag each track
    ''' carries.
    ''' </summary>
    Property VotedPassed() As Boolean
    'For OT Voting Method
    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Same signature as INSVoteLine.VotedSignals, although this interface does not inherit
    ''' INSVoteLine; anSig, anRec, anLongScore and anShortScore are passed together as parallel
    ''' ByRef arrays.
    ''' </summary>
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    ''' <summary>
    ''' Range form has no anRec array; the record window comes from lStartRec and lNumRec instead.
    ''' </summary>
    Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Int32, ByVal lNumRec As Int32, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    ''' <summary>
    ''' Source names come back as a String array, written through SetVoteLineSource with its own
    ''' signal count.
    ''' </summary>
    Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer
    ''' <summary>
    ''' Writer matching VotedSignals: the four arrays arrive in the same order, together with
    ''' lNumSignals and a separate nNumRec.
    ''' </summary>
    Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Int32, ByVal lNumRec As Int32, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef asSource() As String)

    'For OT Voting Method
    Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer)
    ''' <summary>
    ''' Range counterpart of AddSystem: same name, flags and color, but a single anSig array over
    ''' lStartRec and lNumRec and no anRec.
    ''' </summary>
    Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lStartRec As Int32, ByVal lNumRec As Int32, ByRef anSig() As Integer)
    Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Reads the track at nIndex, returning its name, flags, color, signals, and its own
    ''' periodicity and compression as outputs separate from the key passed in.
    ''' </summary>
    Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef lColor As Integer) As Integer
    Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lStartRec As Int32, ByVal lNumRec As Int32, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer
    ''' <summary>
    ''' Takes a system name and an index with new passed and forced flags, and no signal arrays.
    ''' </summary>
    Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
    Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ' Filters
    Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Int32, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    ''' <summary>
    ''' Filters are pairs of Boolean arrays, abLong and abShort; the setters take lNumRec with them.
    ''' </summary>
    Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal sShortName As String, ByVal lNumRec As Int32, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Returns a filter by index with both its name and its short name, matching what AddFilter
    ''' stores.
    ''' </summary>
    Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sFilterShortName As String, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
    ''' <summary>
    ''' Orders travel as COrderStrategy arrays; the setter takes an explicit lNumOrders count
    ''' alongside the array.
    ''' </summary>
    Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumOrders As Int32, ByRef atOrders() As COrderStrategy)
    ''' <summary>
    ''' Unlike the other order members, saving needs the INSDP, a profile name and the analyze
    ''' settings.
    ''' </summary>
    Sub SaveOrders(ByVal oDP As INSDP, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)

    ''' <summary>
    ''' Takes price and profit data plus lRec and two record windows, each a begin and length pair,
    ''' and bAllStrategies; the settings structure is passed ByRef.
    ''' </summary>
    Sub CalcVotedStatistics(ByVal oDP As INSDP, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Int32, ByVal lBegBT As Int32, ByVal lLenBT As Int32, ByVal lBegFT As Int32, ByVal lLenFT As Int32, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    ''' <summary>
    ''' Setter counterpart that takes a finished TSTATS instead of computing it.
    ''' </summary>
    Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

    ''' <summary>
    ''' Track counterpart of CalcVotedStatistics for the track at nIndex, with an extra dBTEndDate;
    ''' track results use TypeSysStats rather than TSTATS.
    ''' </summary>
    Sub CalcTrackStatistics(ByVal oDP As INSDP, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer)
    Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats)

    'Voted Signals Statistics
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
    ''' <summary>
    ''' Statistics here are requested for a single dDate rather than for the whole line.
    ''' </summary>
    Sub SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)

    'Track statistics
    Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tStats As TypeSysStats)

    'Signals Conversion
    Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
    ''' <summary>
    ''' Filter conversion takes bPreviousBar instead of the signals-only flag and tolerances that
    ''' ConvertTracks takes.
    ''' </summary>
    Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean)
    ''' <summary>
    ''' Vote line conversion also needs the target symbol and a commissions structure beyond the
    ''' track conversion parameters.
    ''' </summary>
    Sub ConvertVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As INSDP, ByVal oDPTo As INSDP, ByVal oSymbolTo As INSSymbol, ByRef tCommissions As TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)

    'Specific properties for Vote possibility - those just return True on tracks/filters/vote no need to redefine vote object
    'Force unique id and HasVote, HasTracks
    ReadOnly Property UniqueId() As String

    'Specific properties for Vote possibility - those just return True on tracks/filters/vote no need to redefine vote object
    'Force unique id and HasVote, HasTracks
    ReadOnly Property HasVote() As Boolean
    ReadOnly Property HasTracks() As Boolean
    ReadOnly Property HasFilters() As Boolean

    'Specific property for Call Evaluation
    Property NumChildSignals() As Integer

    'Aligned Signals Methods
    Function GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer
    ''' <summary>
    ''' Both lookups return another INSVotingSignals for a unique id string.
    ''' </summary>
    Function GetSignals(ByVal sUniqueId As String) As INSVotingSignals
    Function GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals
    ''' <summary>
    ''' Copies into oSignals; three independent flags choose tracks, vote and filters.
    ''' </summary>
    Sub CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean)
    ''' <summary>
    ''' Merges records nStartRec to nEndRec from oSignalsSource; bOverwriteEntireSection selects how
    ''' that section is written.
    ''' </summary>
    Sub Merge(ByVal oSignalsSource As INSVotingSignals, ByVal nStartRec As Int32, ByVal nEndRec As Int32, ByVal bOverwriteEntireSection As Boolean)

    'Cloning setup methods
    Sub SetSymbol(ByVal sSymbol As String)
    ''' <summary>
    ''' These setters mirror the read-only Symbol, Country, Exchange and SymbolType properties at
    ''' the top.
    ''' </summary>
    Sub SetCountry(ByVal sCountry As String)
    Sub SetExchange(ByVal sExchange As String)
    Sub SetSymbolType(ByVal SymbolType As enuSymbolType)

End Interface
