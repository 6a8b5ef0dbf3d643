' Declares the events a real-time source raises to a client: logon, connect and disconnect
' results, field updates and bar data for an open symbol handle, errors, status and user messages,
' time since the last update, and server corrections. The lSymbolHandle values have the Integer
' type that IOTRealTimeV2.OpenSymbol returns.
Imports System
Imports System.Runtime.InteropServices

<Guid("78A27D8B-3825-405F-BE7B-20026768F70C")> Public Interface IOTRealTimeClient
    Sub OnLogon(ByVal nErrCode As enuErrorCode)
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
    Sub OnConnect()
    ''' <summary>
    ''' nNumFields counts the entries in the parallel anArrFields and aoArrvalues arrays.
    ''' </summary>
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anArrFields() As enuField, ByVal aoArrvalues() As Object, ByVal bCorrection As Boolean)
    ''' <summary>
    ''' nNumRecs counts the entries to use in the parallel date and price arrays. Dates arrive as
    ''' Double, while prices and volumes arrive as Single.
    ''' </summary>
    Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adArrDateTime() As Double, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
    Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)
    Sub OnStatusMessage(ByVal sMessage As String)
    Sub OnUserMessage(ByVal sMessage As String)
    Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)
    Sub OnTimeSinceLastUpdate(ByVal lNumSeconds As Integer)
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
