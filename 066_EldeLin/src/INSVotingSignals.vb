'***************************************************************************************************************************
'*  INSVotingSignals.vbc-handle Voted Signals
'***************************************************************************************************************************
Option Strict On
Imports System.Math

''' <summary>
''' Keeps several data sets for each periodicity and compression pair: a voted line, a list of
''' tracks, a list of filters, orders and statistics. It also keeps symbol identity and links to
''' other INSVotingSignals objects. Most members take nPeriodicity and nCompression first to select
''' the timeframe.
''' </summary>
<Runtime.InteropServices.Guid("98EA8152-4FFD-4A6F-89F8-1FADA002B4E2")> Public Interface INSVotingSignals

  ReadOnly Property Symbol() As String
  ReadOnly Property Country() As String
  ReadOnly Property Exchange() As String
  ReadOnly Property SymbolType() As enuSymbolType
  ''' <summary>
  ''' VotedPassed is read-write and takes no timeframe, unlike the vote-line members that follow.
  ''' </summary>
  Property VotedPassed() As Boolean
  Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, _
                           ByVal nCompression As Short) As Integer
  ''' <summary>
  ''' The full form returns the record array anRec together with signals, pattern info and long and
  ''' short scores, all through ByRef arrays.
  ''' </summary>
  Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short, _
                        ByRef anSig() As Integer, _
                        ByRef anRec() As Integer, _
                        ByRef atPatternInfo() As TypePatternSystemInfo, _
                        ByRef anLongScore() As Short, _
                        ByRef anShortScore() As Short) As Integer
  ''' <summary>
  ''' The range form has no anRec array. It addresses records through lStartRec and lNumRec instead,
  ''' and keeps the same remaining outputs.
  ''' </summary>
  Function VotedSignalsRange(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short, _
                        ByVal lStartRec As Integer, _
                        ByVal lNumRec As Integer, _
                        ByRef anSig() As Integer, _
                        ByRef atPatternInfo() As TypePatternSystemInfo, _
                        ByRef anLongScore() As Short, _
                        ByRef anShortScore() As Short) As Integer
  ''' <summary>
  ''' The source strings come back in their own ByRef array, apart from the signal data.
  ''' </summary>
  Function VotedSignalsSource(ByVal nPeriodicity As enuPeriodicity, _
                              ByVal nCompression As Short, _
                              ByRef asSource() As String) As Integer

  ''' <summary>
  ''' This takes the same arrays as VotedSignals plus nNumRec and lNumSignals, so arrays read with
  ''' VotedSignals can be passed straight back in.
  ''' </summary>
  Sub SetVoteLine(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRec As Integer, ByVal lNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short)
  ''' <summary>
  ''' The parameter list matches VotedSignalsRange exactly, which makes it the write side of that
  ''' read.
  ''' </summary>
  Sub SetVoteLineRange(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short, _
                        ByVal lStartRec As Integer, _
                        ByVal lNumRec As Integer, _
                        ByRef anSig() As Integer, _
                        ByRef atPatternInfo() As TypePatternSystemInfo, _
                        ByRef anLongScore() As Short, _
                        ByRef anShortScore() As Short)
  ''' <summary>
  ''' This pairs with VotedSignalsSource and adds lNumSignals for the source array.
  ''' </summary>
  Sub SetVoteLineSource(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short, _
                        ByVal lNumSignals As Integer, _
                        ByRef asSource() As String)

  ''' <summary>
  ''' This adds a track with a name, passed and forced flags, a color and signal arrays.
  ''' TrackSignals later returns the same items by index, plus a periodicity and compression that
  ''' this call does not take.
  ''' </summary>
  Sub AddSystem(ByVal nPeriodicity As enuPeriodicity, _
                ByVal nCompression As Short, _
                ByVal sSystem As String, _
                ByVal bPassed As Boolean, _
                ByVal bForced As Boolean, _
                ByVal lColor As Integer, _
                ByVal lNumSignals As Integer, _
                ByRef anSig() As Integer, _
                ByRef anRec() As Integer, _
                ByRef atPatternInfo() As TypePatternSystemInfo)
  ''' <summary>
  ''' This is the range form of AddSystem: lStartRec and lNumRec replace lNumSignals, and there is
  ''' no anRec array.
  ''' </summary>
  Sub AddSystemRange(ByVal nPeriodicity As enuPeriodicity, _
                    ByVal nCompression As Short, _
                    ByVal sSystem As String, _
                    ByVal bPassed As Boolean, _
                    ByVal bForced As Boolean, _
                    ByVal lColor As Integer, _
                    ByVal lStartRec As Integer, _
                    ByVal lNumRec As Integer, _
                    ByRef anSig() As Integer, _
                    ByRef atPatternInfo() As TypePatternSystemInfo)
  ''' <summary>
  ''' NumTracks gives a per-timeframe number that goes with the nIndex argument of TrackSignals,
  ''' TrackSignalsRange, UpdateTrackIndex and the track statistics members.
  ''' </summary>
  Function NumTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
  ''' <summary>
  ''' Every descriptive field of the track comes back ByRef, including the system's own periodicity
  ''' and compression, while the function returns an Integer.
  ''' </summary>
  Function TrackSignals(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short, _
                        ByVal nIndex As Integer, _
                        ByRef sSystemName As String, _
                        ByRef bPassed As Boolean, _
                        ByRef bForced As Boolean, _
                        ByRef nSystemPeriodicity As enuPeriodicity, _
                        ByRef nSystemCompression As Short, _
                        ByRef anSig() As Integer, _
                        ByRef anRec() As Integer, _
                        ByRef atPatternInfo() As TypePatternSystemInfo, _
                        ByRef lColor As Integer) As Integer
  ''' <summary>
  ''' The range form omits both anRec and atPatternInfo and returns only signals for the record
  ''' span.
  ''' </summary>
  Function TrackSignalsRange(ByVal nPeriodicity As enuPeriodicity, _
                             ByVal nCompression As Short, _
                             ByVal nIndex As Integer, _
                             ByVal lStartRec As Integer, _
                             ByVal lNumRec As Integer, _
                             ByRef sSystemName As String, _
                             ByRef bPassed As Boolean, _
                             ByRef bForced As Boolean, _
                             ByRef nSystemPeriodicity As enuPeriodicity, _
                             ByRef nSystemCompression As Short, _
                             ByRef anSig() As Integer, _
                             ByRef lColor As Integer) As Integer


  ''' <summary>
  ''' A track is identified by both a system name and an index here, and its passed and forced flags
  ''' are given again.
  ''' </summary>
  Sub UpdateTrackIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
  ''' <summary>
  ''' ClearTracks works per timeframe only, and ClearFilters below does the same for filters.
  ''' </summary>
  Sub ClearTracks(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

  ''' <summary>
  ''' The voted filter is a pair of Boolean arrays, one for long and one for short, with lNumRec
  ''' passed beside them.
  ''' </summary>
  Sub SetVotedFilter(ByVal nPeriodicity As enuPeriodicity, _
                    ByVal nCompression As Short, _
                    ByVal lNumRec As Integer, _
                    ByRef abLong() As Boolean, _
                    ByRef abShort() As Boolean)
  Function VotedFilter(ByVal nPeriodicity As enuPeriodicity, _
                    ByVal nCompression As Short, _
                    ByRef abLong() As Boolean, _
                    ByRef abShort() As Boolean) As Integer
  ''' <summary>
  ''' A track filter carries both a full name and a short name. TrackFilter returns both by index,
  ''' together with the two Boolean arrays.
  ''' </summary>
  Sub AddFilter(ByVal nPeriodicity As enuPeriodicity, _
                ByVal nCompression As Short, _
                ByVal sName As String, _
                ByVal sShortName As String, _
                ByVal lNumRec As Integer, _
                ByRef abLong() As Boolean, _
                ByRef abShort() As Boolean)
  Function NumFilters(ByVal nPeriodicity As enuPeriodicity, _
                          ByVal nCompression As Short) As Integer
  Function TrackFilter(ByVal nPeriodicity As enuPeriodicity, _
                    ByVal nCompression As Short, _
                    ByVal nIndex As Integer, _
                    ByRef sFilterName As String, _
                    ByRef sFilterShortName As String, _
                    ByRef abLong() As Boolean, _
                    ByRef abShort() As Boolean) As Integer
  Sub ClearFilters(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

  Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
  ''' <summary>
  ''' GetOrders fills an array of the COrderStrategy class and GetOrdersEx an array of the
  ''' IOrderStrategy interface. SetOrders accepts only COrderStrategy, so orders can be written back
  ''' only in the class form.
  ''' </summary>
  Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
  Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As IOrderStrategy) As Integer
  Sub SetOrders(ByVal nPeriodicity As enuPeriodicity, _
                ByVal nCompression As Short, _
                ByVal lNumOrders As Integer, _
                ByRef atOrders() As COrderStrategy)
  ''' <summary>
  ''' SaveOrders needs a data source and a profile name as well as the timeframe, and takes the
  ''' analysis settings ByRef.
  ''' </summary>
  Sub SaveOrders(ByVal oDP As INSDP, ByVal sProfileName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
  ''' <summary>
  ''' This takes two begin and length pairs, lBegBT/lLenBT and lBegFT/lLenFT, plus lRec and a
  ''' bars-per-year figure, so the caller supplies every range explicitly.
  ''' </summary>
  Sub CalcVotedStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As TypeAnalyzeSettings)
  ''' <summary>
  ''' The voted statistics use TSTATS, while the track statistics members use TypeSysStats and are
  ''' also keyed by dBTEndDate as well as index.
  ''' </summary>
  Sub SetVotedStatistics(ByVal nPeriodicity As enuPeriodicity, _
                         ByVal nCompression As Short, _
                         ByRef tStats As TSTATS)
  ''' <summary>
  ''' This takes the same ranges as CalcVotedStatistics plus a track index and dBTEndDate, but has
  ''' no bAllStrategies or settings argument.
  ''' </summary>
  Sub CalcTrackStatistics(ByVal oDP As INSDP, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal lRec As Integer, ByVal lBegBT As Integer, ByVal lLenBT As Integer, ByVal lBegFT As Integer, ByVal lLenFT As Integer)
  Sub SetTrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As TypeSysStats)
  Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
  ''' <summary>
  ''' SignalStatistics is keyed by a single date and a data source, not by record ranges.
  ''' </summary>
  Sub SignalStatistics(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)
  Sub TrackStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tStats As TypeSysStats)

  ''' <summary>
  ''' This moves tracks from one data source to another. The two tolerance values are the before and
  ''' after windows, and bSignalsOnly and bPreventCheating are passed through as flags.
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
  ''' Filter conversion takes bPreviousBar in place of tolerances and bSignalsOnly.
  ''' </summary>
  Sub ConvertFilters(ByVal nPeriodicity As enuPeriodicity, _
                      ByVal nCompression As Short, _
                      ByVal oDPFrom As INSDP, _
                      ByVal oDPTo As INSDP, _
                      ByVal bPreventCheating As Boolean, _
                      ByVal bPreviousBar As Boolean)
  ''' <summary>
  ''' Vote-line conversion also needs the target symbol and commissions, the latter passed ByRef as
  ''' a structure.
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

  ''' <summary>
  ''' UniqueId is read-only, while the three Has flags and NumChildSignals can be set by callers.
  ''' </summary>
  ReadOnly Property UniqueId() As String
  Property HasVote() As Boolean
  Property HasTracks() As Boolean
  Property HasFilters() As Boolean
  Property NumChildSignals() As Integer

  ''' <summary>
  ''' The ByRef array lets the call resize and fill the caller's array of INSVotingSignals,
  ''' alongside an Integer return.
  ''' </summary>
  Function GetAlignedSignals(ByRef aoAlignedSignals() As INSVotingSignals) As Integer
  ''' <summary>
  ''' GetSignals and GetStrategySignals both look up another container by unique id.
  ''' </summary>
  Function GetSignals(ByVal sUniqueId As String) As INSVotingSignals
  Function GetStrategySignals(ByVal sUniqueId As String) As INSVotingSignals

  ''' <summary>
  ''' The three flags choose separately whether tracks, vote and filters are copied into oSignals.
  ''' </summary>
  Sub CopyTo(ByVal oSignals As INSVotingSignals, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilters As Boolean)
  ''' <summary>
  ''' Merge takes a start and end record and a flag for overwriting the entire section from the
  ''' source.
  ''' </summary>
  Sub Merge(ByVal oSignalsSource As INSVotingSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)
  ''' <summary>
  ''' These four setters are the write side of the read-only Symbol, Country, Exchange and
  ''' SymbolType properties, which have no setters of their own.
  ''' </summary>
  Sub SetSymbol(ByVal sSymbol As String)
  Sub SetCountry(ByVal sCountry As String)
  Sub SetExchange(ByVal sExchange As String)
  Sub SetSymbolType(ByVal SymbolType As enuSymbolType)

End Interface
