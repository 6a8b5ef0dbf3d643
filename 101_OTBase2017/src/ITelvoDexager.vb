' Declares a disposable COM-visible data hub keyed by symbol, country, exchange and symbol type.
' Two listener kinds, IOTDataNotify and IOTDataNotifyTicks, register either without a symbol or
' for one symbol, and each kind has its own set of methods. Per-symbol real-time objects are
' obtained, checked, read and freed, and bar data comes back from GetDP as a CNSDPBase.
Imports System.Runtime.InteropServices
<Guid("19F42F91-BA19-44C3-A2CA-2DC03E42CFC9")> _
Public Interface ITelvoDexager
    Inherits IDisposable
    ''' <summary>
    ''' AddNotify and RemoveNotify take only the listener, while Notify and UnNotify also take the
    ''' symbol key. Each register call has a matching unregister call with the same arguments.
    ''' </summary>
    Sub AddNotify(ByVal oDataNotify As IOTDataNotify)
    Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
    Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)
    Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
    Sub Notify(ByVal sSymbol As String, sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    Sub NotifyTicks(ByVal sSymbol As String, sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)
    Sub UnNotify(ByVal sSymbol As String, sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    Sub UnNotifyTicks(ByVal sSymbol As String, sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)
    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTRTData
    Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' GetRTFieldValue takes the symbol key, while GetRTFieldValueEx takes an IOTRTData the caller
    ''' already holds. Both return the value as a Double and the timestamp through ByRef dTimeStamp.
    ''' </summary>
    Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
    Function GetRTFieldValueEx(oRTData As IOTRTData, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
    ''' <summary>
    ''' Returns the datetime and close of the last bar in the dp
    ''' </summary>
    ''' <param name="bBroker">when true, do specific adjustments needed by the broker code</param>
    Sub GetLastBarInfo(oDP As CNSDPBase, bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)
    ''' <summary>
    ''' All three tSymbol arguments are ByRef, so the implementation can write to any of them, and
    ''' the call reports its outcome as a Boolean.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean
    Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub FreeDataObjects()
    Sub ObtainDataObjects()
End Interface
