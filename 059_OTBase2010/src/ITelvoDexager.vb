' Hands out data objects and data providers for symbols identified by symbol, country, exchange
' and symbol type, and routes updates to IOTDataNotify and IOTDataNotifyTicks sinks. Sinks
' register either with no symbol through AddNotify and AddNotifyTicks, or for one symbol through
' Notify and NotifyTicks, and each form has a matching remove call. Data objects are checked,
' obtained, fetched and freed by the same four-part key. Real-time field values come back as
' Doubles with a ByRef timestamp.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("4D4151CD-C967-495F-B7FF-8B675FE23DDC")> _
Public Interface ITelvoDexager
    Inherits System.IDisposable

    Sub AddNotify(ByVal oDataNotify As IOTDataNotify)
    Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
    Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)
    Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
    ''' <summary>
    ''' UnNotify and UnNotifyTicks take the same four keys and the same sink as these registration
    ''' calls.
    ''' </summary>
    Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2010.enuSymbolType, ByVal oDataNotify As OTBase2010.IOTDataNotify)
    Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2010.enuSymbolType, ByVal oDataNotify As OTBase2010.IOTDataNotifyTicks)
    Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2010.enuSymbolType, ByVal oDataNotify As OTBase2010.IOTDataNotify)
    Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2010.enuSymbolType, ByVal oDataNotify As OTBase2010.IOTDataNotifyTicks)
    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As OTBase2010.IOTRTData
    Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
    ''' <summary>
    ''' Takes an IOTRTData, such as one returned by GetDataObject, in place of the four symbol keys.
    ''' </summary>
    Function GetRTFieldValueEx(ByVal oRTData As OTBase2010.IOTRTData, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
    Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)
    Function ResolveSymbol(ByRef tSymbolToResolve As OTBase2010.tSymbol, ByRef tRefSymbol As OTBase2010.tSymbol, ByRef tSymbolResolved As OTBase2010.tSymbol) As Boolean
    Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
End Interface
