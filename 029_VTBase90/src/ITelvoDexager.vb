' Hands out real-time data objects and bar-series objects keyed by symbol, country, exchange and
' symbol type, and manages the listeners that receive their updates. Listeners come in two kinds,
' plain and tick, and each kind has its own add, remove, notify and unnotify calls. Those calls
' register a listener either without a symbol or for a single symbol. Data objects are obtained
' and freed one at a time, or all together through ObtainDataObjects and FreeDataObjects.
Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices

<Guid("620F93A8-B83F-4DF3-AAB9-9A573E8A7F86")> Public Interface ITelvoDexager
    Inherits IDisposable

    ''' <summary>
    ''' AddNotify and RemoveNotify take a listener with no symbol, while Notify and UnNotify tie it
    ''' to one symbol; each registration is undone by the call of the same shape.
    ''' </summary>
    Sub AddNotify(ByVal oDataNotify As IOTDataNotify)

    Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)

    Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)

    Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)

    Sub Notify(ByVal sSymbol As String, ByVal sCountry As String,
               ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
               ByVal oDataNotify As IOTDataNotify)

    Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String,
                    ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                    ByVal oDataNotify As IOTDataNotifyTicks)

    Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String,
                 ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                 ByVal oDataNotify As IOTDataNotify)

    Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String,
                      ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                      ByVal oDataNotify As IOTDataNotifyTicks)

    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase

    Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTRTData

    Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double

    ''' <summary>
    ''' The Ex form takes an already obtained IOTRTData in place of the four symbol keys. Both forms
    ''' return the value as a Double and its time through dTimeStamp.
    ''' </summary>
    Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double

    ''' <summary>
    ''' Returns nothing directly: nEndRec, dEndDate and dLastClose are all outputs.
    ''' </summary>
    Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)

    ''' <summary>
    ''' All three symbols are ByRef structures; the result comes back in tSymbolResolved, and the
    ''' Boolean says whether resolution succeeded.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean

    Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Sub FreeDataObjects()
    Sub ObtainDataObjects()

End Interface
