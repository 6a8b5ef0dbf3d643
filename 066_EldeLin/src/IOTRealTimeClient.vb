' Event sink that a real-time feed calls. It receives logon, connect and disconnect status,
' per-symbol field updates, batches of bars, symbol errors, messages, errors, time since the last
' update and server corrections. Symbols are identified by Int32 handles like those that
' IOTRealTimeV2.OpenSymbol returns, and instances are registered through IOTRealTimeV2.Advise.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
<Guid("025C6FEE-C703-49F4-84A1-B6F6CEC9F6DF")> _
Public Interface IOTRealTimeClient
    Sub OnLogon(ByVal nErrCode As enuErrorCode)

    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)

    Sub OnConnect()

    ''' <summary>
    ''' The field and value arrays are paired by index over nNumFields entries. Values are Object so
    ''' one call can carry fields of different types.
    ''' </summary>
    Sub OnFieldChange(ByVal lSymbolHandle As Int32, ByVal nNumFields As Short, ByVal anArrFields() As enuField, ByVal aoArrvalues() As Object, ByVal bCorrection As Boolean)

    ''' <summary>
    ''' Bars arrive as nNumRecs-long parallel arrays with times as Double, not Date.
    ''' </summary>
    Sub OnDataChange(ByVal lSymbolHandle As Int32, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Int32, ByVal adArrDateTime() As Double, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)

    Sub OnSymbolError(ByVal lSymbolHandle As Int32, ByVal nErrCode As enuErrorCode)

    Sub OnStatusMessage(ByVal sMessage As String)

    Sub OnUserMessage(ByVal sMessage As String)

    Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)

    Sub OnTimeSinceLastUpdate(ByVal lNumSeconds As Int32)
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
