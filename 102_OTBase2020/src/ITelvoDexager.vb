' Listeners register for all data with AddNotify/AddNotifyTicks or per symbol with
' Notify/NotifyTicks, and each of these has a matching remove call taking the same arguments.
' Per-symbol data objects are obtained, checked and freed, and data providers are looked up by
' symbol and timeframe. It also reads real-time field values and last-bar info. It is disposable.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices


<Guid("4D7BFBDB-8301-4816-8584-FB027204C074")>
Public Interface ITelvoDexager
    Inherits IDisposable

#Region "Notifications"

    ''' <summary>
    ''' Adds IOTDataNotify object to the notification framework
    ''' </summary>
    ''' <param name="oDataNotify"></param>
    ''' <remarks></remarks>
    Sub AddNotify(ByVal oDataNotify As IOTDataNotify)
    ''' <summary>
    ''' Tick listeners are a separate type, IOTDataNotifyTicks, so they have their own registration
    ''' method and cannot go through AddNotify.
    ''' </summary>
    Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)

    ''' <summary>
    ''' Removes IOTDataNotify object from the notification framework
    ''' </summary>
    ''' <param name="oDataNotify"></param>
    ''' <remarks></remarks>
    Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)
    ''' <summary>
    ''' Pairs with AddNotifyTicks; RemoveNotify cannot remove a tick listener because the parameter
    ''' types differ.
    ''' </summary>
    Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)

    ''' <summary>
    ''' Add a notification to the notification framework
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="oDataNotify"></param>
    ''' <remarks></remarks>
    Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    ''' <summary>
    ''' Per-symbol counterpart of AddNotifyTicks; undo it with UnNotifyTicks, using the same four
    ''' symbol fields and the same listener.
    ''' </summary>
    Sub NotifyTicks(ByVal sSymbol As String,
                    ByVal sCountry As String,
                    ByVal sExchange As String,
                    ByVal nSymbolType As enuSymbolType,
                    ByVal oDataNotify As IOTDataNotifyTicks)
    ''' <summary>
    ''' Delete a notification from the notification framework
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="oDataNotify"></param>
    ''' <remarks></remarks>
    Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    ''' <summary>
    ''' Has to receive the same symbol, country, exchange, type and listener that were given to
    ''' NotifyTicks.
    ''' </summary>
    Sub UnNotifyTicks(ByVal sSymbol As String,
                      ByVal sCountry As String,
                      ByVal sExchange As String,
                      ByVal nSymbolType As enuSymbolType,
                      ByVal oDataNotify As IOTDataNotifyTicks)

#End Region

#Region "Properties"

    'searches for dp by sSymbol, sCountry, sExchange
    Function GetDP(ByVal sSymbol As String,
                   ByVal sCountry As String,
                   ByVal sExchange As String,
                   ByVal nSymbolType As enuSymbolType,
                   ByVal nPeriodicity As enuPeriodicity,
                   ByVal nCompression As Short) As CNSDPBase

    ''' <summary>
    ''' Uses the same four identifying fields as GetDataObject and FreeDataObject.
    ''' </summary>
    Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTRTData
    ''' <summary>
    ''' FreeDataObject takes only the symbol fields, not the IOTRTData that GetDataObject returned.
    ''' </summary>
    Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

#End Region

#Region "Methods"

    ''' <summary>
    ''' dTimeStamp is ByRef, so the call can hand back a time alongside the Double value.
    ''' </summary>
    Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
    ''' <summary>
    ''' Takes an IOTRTData obtained earlier, for example from GetDataObject, instead of the four
    ''' symbol fields.
    ''' </summary>
    Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double

    ''' <summary>
    ''' nEndRec, dEndDate and dLastClose are ByRef outputs; oDP and bBroker are inputs.
    ''' </summary>
    Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)
    ''' <summary>
    ''' All three tSymbol arguments are ByRef; the Boolean gives the outcome of the resolution.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean

    ''' <summary>
    ''' Unlike GetDataObject, ObtainDataObject is a Sub and hands nothing back. The plural
    ''' ObtainDataObjects and FreeDataObjects take no arguments.
    ''' </summary>
    Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub FreeDataObjects()
    Sub ObtainDataObjects()

#End Region

End Interface
