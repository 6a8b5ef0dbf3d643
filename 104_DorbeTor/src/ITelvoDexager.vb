' Manages real-time data by symbol key. It registers notifiers globally or per symbol, obtains,
' checks and frees data objects, builds data processors for a timeframe, reads real-time field
' values, and resolves symbols. Every notifier operation comes in a plain form taking
' IOTDataNotify and a Ticks form taking IOTDataNotifyTicks, so bar and tick listeners are
' registered separately.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("61EFECB9-2D63-41EC-ACFE-5AF1E018FB65")>
Public Interface ITelvoDexager
    Inherits IDisposable

    ''' <summary>
    ''' AddNotify and RemoveNotify take no symbol, unlike Notify and UnNotify, which attach a
    ''' notifier to one symbol key.
    ''' </summary>
    Sub AddNotify(ByVal oDataNotify As IOTDataNotify)

    Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)

    Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)

    Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)

    ''' <summary>
    ''' Notify and UnNotify pair up per symbol key and notifier, and their Ticks forms do the same
    ''' for tick notifiers.
    ''' </summary>
    Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)

    Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)

    Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)

    Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)

    ''' <summary>
    ''' GetDP adds periodicity and compression to the symbol key and returns a CNSDPBase.
    ''' </summary>
    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity,
                   ByVal nCompression As Short) As CNSDPBase

    Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' GetDataObject, ContainsDataObject, FreeDataObject and ObtainDataObject all share the same
    ''' four-part symbol key.
    ''' </summary>
    Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTRTData

    Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    'GetRTFieldValue functionality now merged into GetFieldValueEx. Left here for backward compat.
    Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField,
                             ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double

    ''' <summary>
    ''' GetRTFieldValueEx takes an already obtained IOTRTData instead of a symbol key, and returns
    ''' the timestamp through the ByRef dTimeStamp.
    ''' </summary>
    Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double

    ''' <summary>
    ''' The end record, end date and last close are all returned through ByRef outputs. bBroker is
    ''' passed alongside the data processor.
    ''' </summary>
    Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)

    ''' <summary>
    ''' All three tSymbol arguments are ByRef, so any of them can be written; tSymbolResolved is the
    ''' one named as the result, and the Boolean reports success.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean

    Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' FreeDataObjects and ObtainDataObjects take no key, unlike their singular forms.
    ''' </summary>
    Sub FreeDataObjects()

    Sub ObtainDataObjects()

End Interface
