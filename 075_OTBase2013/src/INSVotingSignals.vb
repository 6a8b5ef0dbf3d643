' Declares the container for a strategy's voted results, keyed by periodicity and compression.
' Vote lines, track signals, filters, orders and statistics can be stored and read back in
' whole-series or record-range form. Convert methods move tracks, filters and the vote line from
' one data series to another. The same interface also exposes child signals by unique id, and
' supports copying and merging between containers. All members except the symbol identity, id,
' flag and child-signal ones take a periodicity and compression pair, so results for different
' timeframes are kept apart inside one object.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices ' for COM Visibility attributes


''' <summary>
''' Fixed COM interface identifier; COM clients match against this value.
''' </summary>
<Guid("5E52C15C-7ECD-43BA-9E7F-D8702A0E2E83")> _
Public Interface INSVotingSignals
    ' NSVotingSignals object
    '
    ' Description:
    ' The NSSignals object is a container for:
    ' - the standard signal line
    ' - the standard filter line (when specified)
    ' - the track lines (when specified)
    ' - the standard record performance information (when specified)


    ReadOnly Property Symbol() As String
    ''' <summary>
    ''' Country, Exchange and SymbolType can only be read here; the SetSymbol family at the end of
    ''' the interface is the write path.
    ''' </summary>
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ''' <summary>
    ''' VotedPassed is read/write and, unlike the vote line itself, takes no periodicity or
    ''' compression.
    ''' </summary>
    Property VotedPassed() As Boolean
    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' The four arrays are ByRef so the implementation can ReDim them to the stored size and fill
    ''' them for the caller.
    ''' </summary>
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
    ''' <summary>
    ''' Unlike VotedSignals, this form has no anRec array; lStartRec and lNumRec select the part of
    ''' the vote line that is returned.
    ''' </summary>
    Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer

    ''' <summary>
    ''' Returns sources as strings through a ByRef array for the given timeframe.
    ''' </summary>
    Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSource() As String) As Integer

    ''' <summary>
    ''' Takes both nNumRec and lNumSignals, so the record count of the series and the number of
    ''' signal entries are supplied separately.
    ''' </summary>
    Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
    ''' <summary>
    ''' Range write that pairs with VotedSignalsRange; like it, this form has no record-number
    ''' array.
    ''' </summary>
    Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short)

    ''' <summary>
    ''' lNumSignals gives how many entries of asSource are stored.
    ''' </summary>
    Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumSignals As Integer, ByRef asSource() As String)

    ''' <summary>
    ''' Adds one system's signals as a track under the name sSystem, with its passed and forced
    ''' flags and a display colour.
    ''' </summary>
    Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer)

    ''' <summary>
    ''' Range form of AddSystem: signals are given for lNumRec records from lStartRec, with no
    ''' record-number array.
    ''' </summary>
    Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal lColor As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef anSig() As Integer)

    ''' <summary>
    ''' Tracks are read by index; NumTracks gives how many there are for the timeframe.
    ''' </summary>
    Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Besides the signals, this returns through ByRef parameters the system name, its flags, its
    ''' colour, and the periodicity and compression the system itself ran on, which can differ from
    ''' the key timeframe.
    ''' </summary>
    Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef lColor As Integer) As Integer

    Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef sSystemName As String, ByRef bPassed As Boolean, ByRef bForced As Boolean, ByRef nSystemPeriodicity As enuPeriodicity, ByRef nSystemCompression As Short, ByRef anSig() As Integer, ByRef lColor As Integer) As Integer

    ''' <summary>
    ''' Looks up the track by system name and sets its index along with the passed and forced flags.
    ''' </summary>
    Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
    ''' <summary>
    ''' Clears tracks for one timeframe only.
    ''' </summary>
    Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ''' <summary>
    ''' Stores one Boolean array per trade direction, both sized by lNumRec.
    ''' </summary>
    Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer

    ''' <summary>
    ''' Adds a named filter, with a short name, as a pair of per-direction Boolean arrays over
    ''' lNumRec records.
    ''' </summary>
    Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sName As String, ByVal sShortName As String, ByVal lNumRec As Integer, ByRef abLong() As Boolean, ByRef abShort() As Boolean)
    Function NumFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sFilterShortName As String, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
    ''' <summary>
    ''' Like ClearTracks, this clears filters for the given timeframe only.
    ''' </summary>
    Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short, _
                       ByRef atOrders() As COrderStrategy) As Integer
    ''' <summary>
    ''' lNumOrders gives how many entries of atOrders are stored; GetOrders and NumOrders read them
    ''' back.
    ''' </summary>
    Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, _
                  ByVal nCompression As Short, _
                  ByVal lNumOrders As Integer, _
                  ByRef atOrders() As COrderStrategy)

    ''' <summary>
    ''' Takes the data series, a profile name and the analysis settings by reference in addition to
    ''' the timeframe key.
    ''' </summary>
    Sub SaveOrders(ByVal oDP As INSDP, _
                   ByVal sProfileName As String, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, _
                   ByRef tAnalyzeSettings As TypeAnalyzeSettings)
    ''' <summary>
    ''' The back-test and forward-test sections are each given as a start record and a length;
    ''' bAllStrategies and the settings structure are also passed in.
    ''' </summary>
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
    ''' Lets a caller store a ready TSTATS structure for the timeframe instead of having it computed
    ''' by CalcVotedStatistics.
    ''' </summary>
    Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, _
                          ByVal nCompression As Short, _
                          ByRef tStats As TSTATS)


    ''' <summary>
    ''' Track statistics are computed per track index and also keyed by dBTEndDate, with the same
    ''' back-test and forward-test begin-and-length ranges as the voted form.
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

    ''' <summary>
    ''' Stores TypeSysStats for one track index and back-test end date; TrackStatistics reads with
    ''' the same three keys.
    ''' </summary>
    Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, _
                          ByVal nCompression As Short, _
                          ByVal nIndex As Integer, _
                          ByVal dBTEndDate As Date, _
                          ByRef tSysStats As TypeSysStats)

    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short, _
                        ByRef tStats As TSTATS)

    ''' <summary>
    ''' Statistics are requested for a single date on the given data series, optionally across all
    ''' strategies.
    ''' </summary>
    Sub SignalStatistics(ByVal oDP As INSDP, _
                         ByVal nPeriodicity As enuPeriodicity, _
                         ByVal nCompression As Short, _
                         ByVal dDate As Date, _
                         ByVal bAllStrategies As Boolean, _
                         ByRef tStats As TSTATS)

    Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short, _
                        ByVal nIndex As Integer, _
                        ByVal dBTEndDate As Date, _
                        ByRef tStats As TypeSysStats)

    ''' <summary>
    ''' nToleranceBefore and nToleranceAfter are integers passed with the cheating and signals-only
    ''' flags for moving tracks from oDPFrom onto oDPTo.
    ''' </summary>
    Sub ConvertTracks(ByVal nPeriodicity As enuPeriodicity, _
                      ByVal nCompression As Short, _
                      ByVal oDPFrom As INSDP, _
                      ByVal oDPTo As INSDP, _
                      ByVal bPreventCheating As Boolean, _
                      ByVal bSignalsOnly As Boolean, _
                      ByVal nToleranceBefore As Integer, _
                      ByVal nToleranceAfter As Integer)

    ''' <summary>
    ''' Filter conversion takes a previous-bar flag instead of the signals-only flag and tolerance
    ''' window used for tracks.
    ''' </summary>
    Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short, _
                       ByVal oDPFrom As INSDP, _
                       ByVal oDPTo As INSDP, _
                       ByVal bPreventCheating As Boolean, _
                       ByVal bPreviousBar As Boolean)

    ''' <summary>
    ''' Vote line conversion also takes the target symbol and trade commissions by reference.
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

    ReadOnly Property UniqueId() As String
    ReadOnly Property HasVote() As Boolean
    ReadOnly Property HasTracks() As Boolean
    ReadOnly Property HasFilters() As Boolean
    ''' <summary>
    ''' NumChildSignals is read/write, unlike the other flags here.
    ''' </summary>
    Property NumChildSignals() As Integer
    ''' <summary>
    ''' Fills a ByRef array of INSVotingSignals and returns an Integer.
    ''' </summary>
    Function GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer

    ''' <summary>
    ''' GetSignals and GetStrategySignals both look up a signals object by unique id.
    ''' </summary>
    Function GetSignals(ByVal sUniqueId As String) As INSVotingSignals
    Function GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals
    ''' <summary>
    ''' The three Booleans choose which parts, tracks, vote and filters, are copied into oSignals.
    ''' </summary>
    Sub CopyTo(ByVal oSignals As INSVotingSignals, _
               ByVal bTracks As Boolean, _
               ByVal bVote As Boolean, _
               ByVal bFilters As Boolean)

    ''' <summary>
    ''' Brings in records from nStartRec to nEndRec of oSignalsSource; bOverwriteEntireSection is
    ''' passed with that range.
    ''' </summary>
    Sub Merge(ByVal oSignalsSource As INSVotingSignals, _
              ByVal nStartRec As Integer, _
              ByVal nEndRec As Integer, _
              ByVal bOverwriteEntireSection As Boolean)

    ' Temporary helper to remove VotingSignal Symbol members
    Sub SetSymbol(ByVal sSymbol As String)
    ''' <summary>
    ''' Each of these setters changes one symbol field on its own, matching the read-only properties
    ''' at the top.
    ''' </summary>
    Sub SetCountry(ByVal sCountry As String)
    Sub SetExchange(ByVal sExchange As String)
    Sub SetSymbolType(ByVal SymbolType As enuSymbolType)
End Interface
