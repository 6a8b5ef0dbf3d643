''' <summary>
''' Declares the market data hub: sinks register for all data or per symbol, for general or tick
''' updates; data objects are obtained, checked, fetched and freed per symbol; and chart data comes
''' back as CNSDPBase per symbol and timeframe. Field values are read with a timestamp, either by
''' symbol keys or from an IOTRTData already in hand. Each Add or Notify registration has a matching
''' Remove or UnNotify call that takes the same sink, and the hub is released with Dispose.
''' </summary>
<System.Runtime.InteropServices.Guid("4153F7C4-FBE6-4C99-B7AE-78BAA03C4A10")> _
Public Interface ITelvoDexager

    Inherits IDisposable

#Region " ITelvoDexager Methods "

    Sub AddNotify(ByVal oDataNotify As IOTDataNotify)

    Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)

    Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)

    Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)

    ''' <summary>
    ''' Notify and UnNotify, and their Ticks forms, tie a sink to one symbol's four keys, unlike
    ''' AddNotify and RemoveNotify, which take only the sink.
    ''' </summary>
    Sub Notify(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal oDataNotify As IOTDataNotify)

    Sub NotifyTicks(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal oDataNotify As IOTDataNotifyTicks)

    Sub UnNotify(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal oDataNotify As IOTDataNotify)

    Sub UnNotifyTicks(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal oDataNotify As IOTDataNotifyTicks)

    Function GetDP(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short) As CNSDPBase

    Function ContainsDataObject(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType) As Boolean

    Function GetDataObject(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType) As IOTRTData

    Sub FreeDataObject(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType)

    Function GetRTFieldValue(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal nRTField As enuField, _
     ByVal bRealTime As Boolean, _
     ByRef dTimeStamp As Date) As Double

    ''' <summary>
    ''' Takes an IOTRTData, such as one returned by GetDataObject, in place of the four symbol keys
    ''' that GetRTFieldValue uses.
    ''' </summary>
    Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, _
     ByVal nRTField As enuField, _
     ByVal bRealTime As Boolean, _
     ByRef dTimeStamp As Date) As Double

    Sub GetLastBarInfo(ByVal oDP As CNSDPBase, _
     ByRef nEndRec As Integer, _
     ByRef dEndDate As Date, _
     ByRef dLastClose As Double)

    ''' <summary>
    ''' All three tSymbol arguments are ByRef, so the implementation can write to the symbol being
    ''' resolved and to the reference symbol as well as to the result.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, _
     ByRef tRefSymbol As tSymbol, _
     ByRef tSymbolResolved As tSymbol) As Boolean

    Sub ObtainDataObject(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType)

#End Region 'ITelvoDexager Methods

End Interface
