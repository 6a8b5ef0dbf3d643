' Declares the market data server. It exposes the available periods keyed by periodicity and
' compression, connection and feed capabilities, and real-time data references per symbol. Symbols
' are keyed throughout by symbol, country, exchange and symbol type. A reference obtained through
' GetDataReference or KeepGetReference is released through FreeDataReference with the same
' notifier objects.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("B53FD8B7-4FF1-45CB-8A03-28C1FAE5F691")>
Public Interface IDataServer

    Property UIDetectorFeatureEnabled() As Boolean

    'Collection of available periodicities
    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod

    ''' <summary>
    ''' Periods gives the full list of IPeriod objects, which the default Period indexer addresses
    ''' individually by periodicity and compression.
    ''' </summary>
    ReadOnly Property Periods() As List(Of IPeriod)

    ReadOnly Property IntradayDataFeed() As Boolean

    ReadOnly Property Connected() As Boolean

    ReadOnly Property SupportsTickCharts() As Boolean

    Property Enabled() As Boolean

    Property EOD() As Boolean

    ''' <summary>
    ''' PCLoadedEx answers per timeframe, keyed by the same periodicity and compression pair.
    ''' </summary>
    Function PCLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    ''' <summary>
    ''' SetSymbolPriority assigns an enuEventPriority to one symbol key together with a source
    ''' string.
    ''' </summary>
    Sub SetSymbolPriority(ByVal sSymbol As String, ByVal Country As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSource As String, ByVal nPriorityTo As enuEventPriority)

    ''' <summary>
    ''' Both a bar notifier and a tick notifier are passed in. Callers keep the returned IOTRTData
    ''' and both notifiers, because FreeDataReference takes all three.
    ''' </summary>
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData

    ''' <summary>
    ''' KeepGetReference has the same signature as GetDataReference.
    ''' </summary>
    Function KeepGetReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData

    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)

    Function ContainsData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' A single Boolean both pauses and resumes.
    ''' </summary>
    Sub Pause(ByVal bPaused As Boolean)

    'This function returns the IB symbol of a given Elratra symbol
    Function GetIBSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

    ''' <summary>
    ''' Returns a Date for the given periodicity and compression.
    ''' </summary>
    Function DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

    ''' <summary>
    ''' Starting from a reference timeframe and the Integer nUpperLower, it writes a target
    ''' periodicity and compression, a base periodicity and compression, a short description and a
    ''' non-time-based flag through ByRef arguments. The Boolean reports whether that succeeded.
    ''' </summary>
    Function GetUpperLowerTimeframe(ByVal nRefPeriodicity As enuPeriodicity, ByVal nRefCompression As Short, ByVal nUpperLower As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short,
                                    ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Short, ByRef sShortTimeframeDesc As String, ByRef bNonTimeBased As Boolean) As Boolean

End Interface
