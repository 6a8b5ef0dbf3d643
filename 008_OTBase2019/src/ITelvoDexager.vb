' Hub for per-symbol data objects and notification sinks. Listeners register with AddNotify or
' AddNotifyTicks (no symbol) or with Notify or NotifyTicks (per symbol), and leave through the
' matching Remove or UnNotify call. Data objects are obtained, read and freed by symbol, country,
' exchange and type, and GetDP returns a CNSDPBase for one timeframe. Inheriting IDisposable lets
' callers wrap it in Using.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("7828253C-4073-40D8-B2E3-D50820B991CA")> _
Public Interface ITelvoDexager
    Inherits IDisposable

    Sub AddNotify(ByVal oDataNotify As IOTDataNotify)
    Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
    Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)
    Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
    Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)
    ''' <summary>
    ''' Takes the same four-part key and sink as Notify, so the caller keeps both to unregister.
    ''' </summary>
    Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)
    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' GetDataObject, FreeDataObject and ObtainDataObject share the four-part symbol key, but only
    ''' GetDataObject returns the IOTRTData.
    ''' </summary>
    Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTRTData
    Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
    ''' <summary>
    ''' The Ex form takes an IOTRTData already in hand instead of the four symbol keys. Both forms
    ''' return a Double and write a time through ByRef dTimeStamp.
    ''' </summary>
    Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
    ''' <summary>
    ''' End record, end date and last close all come back through ByRef arguments; bBroker is the
    ''' only input besides oDP.
    ''' </summary>
    Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)
    ''' <summary>
    ''' All three tSymbol arguments are ByRef, with the result reported as a Boolean.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean
    Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' The plural forms take no symbol arguments, unlike ObtainDataObject and FreeDataObject.
    ''' </summary>
    Sub FreeDataObjects()
    Sub ObtainDataObjects()
End Interface
