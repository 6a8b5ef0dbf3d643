' Declares callbacks in two groups: server events for logon, connect, disconnect, symbol errors,
' status, user and error messages and the seconds since the last update, and data events for bars,
' field changes and corrections. Symbol-level events name the symbol by an Integer handle, except
' OnServerCorrection, which gives country, exchange, symbol type and symbol.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("54506108-289C-4053-82B1-CD4A5F87F016")>
Public Interface IRTManagerEvents

#Region "Server Events"
    Sub OnLogon(ByVal nErrCode As enuErrorCode)
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
    Sub OnConnect()
    Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)
    Sub OnStatusMessage(ByVal sMessage As String)
    Sub OnUserMessage(ByVal sMessage As String)
    Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)
    Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer)
#End Region

#Region "Data Events"
    ''' <summary>
    ''' Bars come as seven arrays (date-time, open, high, low, close, volume, open interest) with
    ''' nNumRecs, for one handle, periodicity and compression; bEndOfData and bCorrection are flags
    ''' beside them.
    ''' </summary>
    Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields() As enuField, ByVal avValues() As Object, ByVal bCorrection As Boolean)
    Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As t_RTFieldChange)
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
#End Region

End Interface
