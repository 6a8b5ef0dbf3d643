' Contract for a market data server that hands out per-symbol IOTRTData references tied to
' notification sinks, exposes IPeriod objects by periodicity and compression, and reports feed
' capabilities and connection state. References come from GetDataReference or KeepGetReference and
' go back through FreeDataReference together with the notify objects.
Imports System.Runtime.InteropServices

<Guid("23B99750-D52A-4925-A3DA-CB4D85B40B34")> _
Public Interface IDataServer
    Property UIDetectorFeatureEnabled() As Boolean
    ''' <summary>
    ''' The default property takes periodicity and compression together, so server(p, c) returns the
    ''' IPeriod for that timeframe.
    ''' </summary>
    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod
    ReadOnly Property Periods() As List(Of IPeriod)
    ReadOnly Property IntradayDataFeed() As Boolean
    ReadOnly Property Connected() As Boolean
    ReadOnly Property SupportsTickCharts() As Boolean
    Property Enabled() As Boolean
    Property EOD() As Boolean

    Function PCLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ''' <summary>
    ''' SetSymbolPriority identifies the symbol with the same four keys as the reference members,
    ''' plus a source string and a target priority.
    ''' </summary>
    Sub SetSymbolPriority(ByVal sSymbol As String, ByVal Country As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSource As String, ByVal nPriorityTo As enuEventPriority)

    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData
    Function KeepGetReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData
    ''' <summary>
    ''' FreeDataReference takes the same two sink types as the get members, so a caller holds on to
    ''' them until release.
    ''' </summary>
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)
    Function ContainsData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Sub Pause(ByVal bPaused As Boolean)
    Function GetIBSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
    Function DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
    ''' <summary>
    ''' Takes a reference timeframe and an Integer direction and returns the target timeframe, its
    ''' base timeframe, a short description and a non-time-based flag, all by reference, with a
    ''' Boolean result.
    ''' </summary>
    Function GetUpperLowerTimeframe(ByVal nRefPeriodicity As enuPeriodicity, ByVal nRefCompression As Short, ByVal nUpperLower As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Short, ByRef sShortTimeframeDesc As String, ByRef bNonTimeBased As Boolean) As Boolean
End Interface
