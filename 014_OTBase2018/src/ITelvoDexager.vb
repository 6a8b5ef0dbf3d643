' Registers bar and tick listeners and subscribes them per symbol key, with matching unsubscribe
' and remove calls. It also obtains, looks up and frees real-time data objects per symbol key or
' all together. It returns price series and field values. Disposable.
Imports System.Runtime.InteropServices

<Guid("6C1503DD-22D2-457D-A9DE-1CCE780E4873")> _
Public Interface ITelvoDexager
    Inherits IDisposable

    ''' <summary>
    ''' Bar and tick listeners use separate interfaces, so each kind has its own Add, Remove, Notify
    ''' and UnNotify member.
    ''' </summary>
    Sub AddNotify(ByVal oDataNotify As IOTDataNotify)
    Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
    Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)
    Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
    Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)
    Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)

    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTRTData
    Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Looks up by symbol key, while GetRTFieldValueEx takes an IOTRTData already held; both return
    ''' a Double and a ByRef timestamp.
    ''' </summary>
    Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
    Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
    ''' <summary>
    ''' End record, end date and last close all come back ByRef.
    ''' </summary>
    Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)
    ''' <summary>
    ''' tSymbolToResolve is resolved against tRefSymbol into tSymbolResolved, all ByRef structures.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As OTBase2018.tSymbol, ByRef tRefSymbol As OTBase2018.tSymbol, ByRef tSymbolResolved As OTBase2018.tSymbol) As Boolean
    ''' <summary>
    ''' Takes a symbol key but returns nothing, unlike GetDataObject.
    ''' </summary>
    Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub FreeDataObjects()
    Sub ObtainDataObjects()

End Interface
