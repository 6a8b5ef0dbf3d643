' Declares the contract for a bar and real-time data source. Callers get a per-symbol IOTRTData
' with GetDataReference and hand it back with FreeDataReference. Timeframes are read through the
' default Period indexer, alongside connection, enabling, EOD and pause state. Option Strict On
' makes implicit narrowing conversions and late binding compile errors in this file.
Option Strict On
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid attribute fixes the interface identifier seen through COM interop, so changing it gives
''' the interface a new identity.
''' </summary>
<Guid("0E9D071C-B5C3-498E-B1D4-08F5471A431D")> _
Public Interface IDataServer
    Property UIDetectorFeatureEnabled() As Boolean
    ''' <summary>
    ''' Default lets callers index the server directly: oServer(nPeriodicity, 5) reads the same as
    ''' oServer.Period(nPeriodicity, 5).
    ''' </summary>
    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod
    ReadOnly Property IntradayDataFeed() As Boolean
    ReadOnly Property Connected() As Boolean
    Property Enabled() As Boolean
    Property EOD() As Boolean
    Function PCLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    Sub SetSymbolPriority(ByVal sSymbol As String, ByVal Country As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSource As String, ByVal nPriorityTo As enuEventPriority)
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData
    ''' <summary>
    ''' Takes the same two notify sinks that GetDataReference received, so a caller has to keep
    ''' those references until it frees the data object.
    ''' </summary>
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)
    Function ContainsData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Sub Pause(ByVal bPaused As Boolean)
    Function GetIBSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
    Function DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
End Interface
