' Declares the COM contract of a data server. It gives access to periods by periodicity and
' compression, along with connection, feed and enable flags. It also hands out real-time data
' objects. GetDataReference returns an IOTRTData registered with bar and tick notify sinks.
' FreeDataReference takes that same object and those same sinks back, so callers use the two as a
' pair. Symbols are identified by the four-part key of symbol, country, exchange and symbol type.
Imports System.Runtime.InteropServices

''' <summary>
''' The fixed Guid gives the interface a stable COM identity, and changing it breaks clients bound
''' to the old one.
''' </summary>
<Guid("0638E0D6-3095-477C-A714-42F11A82F767")> _
Public Interface IDataServer

    Property UIDetectorFeatureEnabled() As Boolean

    ''' <summary>
    ''' Default indexer, so the server itself can be indexed by periodicity and compression to get
    ''' the matching IPeriod.
    ''' </summary>
    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod
    ReadOnly Property IntradayDataFeed As Boolean
    ReadOnly Property Connected As Boolean
    Property Enabled() As Boolean
    Property EOD As Boolean
    Function PCLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    Sub SetSymbolPriority(ByVal sSymbol As String, ByVal Country As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSource As String, ByVal nPriorityTo As enuEventPriority)
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)
    Function ContainsData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Sub Pause(ByVal bPaused As Boolean)
    Function GetIBSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
    Function DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

End Interface
