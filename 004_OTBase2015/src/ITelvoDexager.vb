' Central real-time data hub. It registers bar and tick notify sinks globally or per symbol, and
' hands out data provider objects per interval and real-time data objects per symbol. It also
' reads single field values with timestamps and resolves symbols. It is IDisposable, and data
' objects can be obtained and freed one at a time or all together.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("79A06206-56D0-4151-8B6D-C4810513E516")> Public Interface ITelvoDexager
	Inherits IDisposable
    ''' <summary>
    ''' The Add and Remove calls take only the sink, while Notify and UnNotify also take a symbol
    ''' identity, so the first pair carries no symbol.
    ''' </summary>
    Sub AddNotify(ByVal oDataNotify As IOTDataNotify)
    Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
    Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)
    Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)
    Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
               ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
               ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)
    Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                 ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)
    Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                 ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)

    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                ByVal nSymbolType As enuSymbolType,
                ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                 ByVal nSymbolType As enuSymbolType) As Boolean
    Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                  ByVal nSymbolType As enuSymbolType) As IOTRTData
    Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                       ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' GetRTFieldValue names the data by symbol identity, while GetRTFieldValueEx takes an
    ''' IOTRTData already held; both return the value as a Double and the timestamp through ByRef
    ''' dTimeStamp.
    ''' </summary>
    Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                  ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField,
                  ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double
    Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, ByVal nRTField As enuField,
                    ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double

    ''' <summary>
    ''' Returns the end record, end date and last close through ByRef parameters.
    ''' </summary>
    Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double)
    ''' <summary>
    ''' Takes three tSymbol values ByRef (the symbol to resolve, a reference symbol and the result)
    ''' and returns a Boolean.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean

    ' Data object functions.
    Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                ByVal nSymbolType As enuSymbolType)
    Sub FreeDataObjects()
    Sub ObtainDataObjects()
End Interface
