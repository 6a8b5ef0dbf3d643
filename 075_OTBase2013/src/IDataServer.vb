' Declares the contract for shared real-time data references keyed by symbol, country, exchange
' and symbol type. The default Period indexer gives access to data for each periodicity and
' compression.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports OTBase2013.CNSDPBase

<Guid("810A4327-5622-4004-8189-D539460899C2")> Public Interface IDataServer

    Property UIDetectorFeatureEnabled() As Boolean

    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod
    ReadOnly Property IntradayDataFeed() As Boolean

    Function PCLoadedEx(ByVal nPeriodicity As OTBase2013.enuPeriodicity, ByVal nCompression As Short) As Boolean

    ' Core functions
    Sub SetSymbolPriority(ByVal sSymbol As String, ByVal Country As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSource As String, ByVal nPriorityTo As enuEventPriority)

    ''' <summary>
    ''' A reference obtained here is given back through FreeDataReference, which takes the data
    ''' object along with the same two kinds of notify sink.
    ''' </summary>
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)
    Function ContainsData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

End Interface
