' Contract for a data source. Per-timeframe IPeriod objects come through the default indexer. Live
' data is taken with GetDataReference and given back with FreeDataReference. Connected, Enabled,
' EOD and Pause expose and steer its state.
Imports System.Runtime.InteropServices

<GuidAttribute("A7885DEF-5D40-473C-86B9-DABD7B75C686")> _
Public Interface IDataServer

    Property UIDetectorFeatureEnabled() As Boolean


    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod
    Function PCLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
   
    ReadOnly Property IntradayDataFeed() As Boolean
    ReadOnly Property Connected() As Boolean
    Property Enabled() As Boolean
    Property EOD() As Boolean

    Sub SetSymbolPriority(ByVal sSymbol As String, ByVal Country As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSource As String, ByVal nPriorityTo As enuEventPriority)
    ''' <summary>
    ''' FreeDataReference takes the same two notify sinks passed to GetDataReference, so a caller
    ''' must keep both to release its reference.
    ''' </summary>
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)

    Function ContainsData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Sub Pause(ByVal bPaused As Boolean)
    Function GetIBSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
    Function DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

    ''' <summary>
    ''' GetUpperLowerTimeframe starts from the reference timeframe and nUpperLower. It passes back
    ''' the found timeframe, its base timeframe, a short description and a non-time-based flag, all
    ''' ByRef.
    ''' </summary>
    Function GetUpperLowerTimeframe(ByVal nRefPeriodicity As enuPeriodicity, ByVal nRefCompression As Short, ByVal nUpperLower As Integer, _
        ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, _
        ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Short, _
         ByRef sShortTimeframeDesc As String, ByRef bNonTimeBased As Boolean) As Boolean

End Interface
