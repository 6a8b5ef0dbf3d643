' Describes a disposable hub for market data. Listeners register for all symbols with AddNotify or
' for one symbol with Notify, each with a tick variant, and leave through the matching Remove or
' UnNotify call; data objects and per-timeframe data providers are obtained by symbol, single
' real-time field values come back with a timestamp, and symbols can be resolved against a
' reference symbol.
Option Explicit On

Imports System.Runtime.InteropServices


<Runtime.InteropServices.Guid("95D6D14C-C6DB-4342-BAAD-8192916F7984")>
Public Interface ITelvoDexager
  Inherits IDisposable

  Sub AddNotify(ByVal oDataNotify As IOTDataNotify)
  Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
  Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)
  Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
  ''' <summary>
  ''' UnNotify and UnNotifyTicks take the same symbol key and listener as these, so removal must
  ''' repeat the key used to register.
  ''' </summary>
  Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
  Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)
  Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
  Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)
  Function GetDP(ByVal sSymbol As String,
                 ByVal sCountry As String,
                 ByVal sExchange As String,
                 ByVal nSymbolType As enuSymbolType,
                 ByVal nPeriodicity As enuPeriodicity,
                 ByVal nCompression As Int16) As CNSDPBase

  Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
  Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTRTData
  Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

  ''' <summary>
  ''' GetRTFieldValueEx reads the same value from an already obtained IOTRTData instead of symbol
  ''' parts; both return the timestamp by reference.
  ''' </summary>
  Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                           ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField, ByVal bRealTime As Boolean,
                           ByRef dTimeStamp As Date) As Double

  Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, ByVal nRTField As enuField,
                             ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double

  Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)
  ''' <summary>
  ''' All three tSymbol parameters are ByRef, so the callee may write to any of them; the Boolean is
  ''' the only returned value.
  ''' </summary>
  Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean
  ''' <summary>
  ''' ObtainDataObject and FreeDataObject take the same four-part key, while the plural forms take
  ''' none.
  ''' </summary>
  Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  Sub FreeDataObjects()
  Sub ObtainDataObjects()
End Interface
