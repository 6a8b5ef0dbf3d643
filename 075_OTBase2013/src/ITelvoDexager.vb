' Declares a disposable contract over real-time data objects, each keyed by symbol, country,
' exchange and symbol type. There are two kinds of notify sink, IOTDataNotify and
' IOTDataNotifyTicks, and each kind has its own add, remove, per-symbol Notify and UnNotify calls.
' Data objects can be obtained and freed one at a time or all at once. Field values, last-bar
' details and chart data providers are read through the same key.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("6B772424-E097-4622-B5E3-5A4F2061D99E")> Public Interface ITelvoDexager
    Inherits System.IDisposable

    Sub AddNotify(ByVal oDataNotify As OTBase2013.IOTDataNotify)
    Sub AddNotifyTicks(ByVal oDataNotify As OTBase2013.IOTDataNotifyTicks)
    Sub RemoveNotify(ByVal oDataNotify As OTBase2013.IOTDataNotify)
    Sub RemoveNotifyTicks(ByVal oDataNotify As OTBase2013.IOTDataNotifyTicks)

    Sub ObtainDataObjects()

    Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2013.enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2013.enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)

    Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2013.enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2013.enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)

    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2013.enuSymbolType, ByVal nPeriodicity As OTBase2013.enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2013.enuSymbolType) As Boolean
    Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2013.enuSymbolType) As IOTRTData
    Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2013.enuSymbolType)

    ''' <summary>
    ''' The Ex form takes an IOTRTData already obtained, in place of the symbol key. Both forms
    ''' return a Double and hand the time stamp back through the ByRef date.
    ''' </summary>
    Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2013.enuSymbolType, ByVal nRTField As OTBase2013.enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
    Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, ByVal nRTField As OTBase2013.enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double

    ''' <summary>
    ''' All three outputs come back through ByRef arguments: the end record, the end date and the
    ''' last close.
    ''' </summary>
    Sub GetLastBarInfo(ByVal oDP As OTBase2013.CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)

    ''' <summary>
    ''' Takes the symbol to resolve and a reference symbol, and writes the outcome into the third
    ''' ByRef argument, separate from the Boolean result.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As OTBase2013.tSymbol, ByRef tRefSymbol As OTBase2013.tSymbol, ByRef tSymbolResolved As OTBase2013.tSymbol) As Boolean

    Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2013.enuSymbolType)
    Sub FreeDataObjects()

End Interface
