' Declares callbacks from a real-time data manager: logon, connect and disconnect, status and user
' messages, errors, a seconds-since-last-update tick, and data for a symbol handle. Bars arrive in
' OnDataChange as separate arrays for date, open, high, low, close, volume and open interest, with
' a count and flags for end of data and correction. Field updates arrive one by one in
' OnFieldChange or batched in OnMultiFieldChange.
Imports System.Runtime.InteropServices


<Guid("4F9A4D54-6E0B-4D2E-B948-50F923D91365")> _
Public Interface IRTManagerEvents
    Sub OnLogon(ByVal nErrCode As enuErrorCode)
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
    Sub OnConnect()
    Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)
    Sub OnStatusMessage(ByVal sMessage As String)
    Sub OnUserMessage(ByVal sMessage As String)
    Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)
    Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer)
    Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields() As enuField, ByVal avValues() As Object, ByVal bCorrection As Boolean)
    Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As t_RTFieldChange)
    ''' <summary>
    ''' Names the corrected series by symbol key and period rather than by the symbol handle that
    ''' the other data callbacks use.
    ''' </summary>
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
