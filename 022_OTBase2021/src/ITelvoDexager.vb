' Contract for real-time data subscriptions and lookups. Sinks register without a symbol through
' AddNotify or per symbol through Notify, each with a tick variant and a matching remove call. It
' also obtains and frees data objects per symbol and returns a CNSDPBase per symbol and timeframe.
' It reads field values, resolves symbols and inherits IDisposable.
Imports System.Runtime.InteropServices

<GuidAttribute("1AFD2D45-802C-49E4-8600-E4F170286F52")> _
Public Interface ITelvoDexager
    Inherits IDisposable
    Sub AddNotify(ByVal oDataNotify As IOTDataNotify)
    Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
    Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)
    Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)

    ''' <summary>
    ''' UnNotify takes the same symbol key and sink as Notify, so a caller must repeat the exact
    ''' symbol, country, exchange and type it registered with.
    ''' </summary>
    Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)
    Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)
    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase

    Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTRTData
    Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' GetRTFieldValue looks the symbol up by key, while GetRTFieldValueEx takes an IOTRTData
    ''' directly. Both pass the value's timestamp back ByRef.
    ''' </summary>
    Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
    Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double

    Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)
    ''' <summary>
    ''' All three tSymbol arguments are ByRef, so an implementation can assign to the caller's
    ''' variables, not only to the resolved one.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean

    Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub FreeDataObjects()
    Sub ObtainDataObjects()
End Interface
