' Callbacks raised by a real-time data connection: logon, connect and disconnect status, messages,
' errors and data arriving for a symbol handle. Bar data comes through OnDataChange, while field
' values come through OnFieldChange or OnMultiFieldChange. OnServerCorrection names an instrument
' and period directly, and error codes use enuErrorCode throughout.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("F478E684-4B85-482C-AF56-316E8812071D")> _
Public Interface IRTManagerEvents

    Sub OnLogon(ByVal nErrCode As enuErrorCode)
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
    Sub OnConnect()

    Sub OnSymbolError(ByVal lSymbolHandle As Int32, _
                      ByVal nErrCode As enuErrorCode)

    Sub OnStatusMessage(ByVal sMessage As String)
    Sub OnUserMessage(ByVal sMessage As String)

    Sub OnError(ByVal nErrCode As enuErrorCode, _
                ByVal sErrDesc As String, _
                ByVal sSource As String)

    ''' <summary>
    ''' Reports the elapsed time as a whole number of seconds in an Int32.
    ''' </summary>
    Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Int32)

    ''' <summary>
    ''' Bars arrive as separate arrays for date, open, high, low, close, volume and open interest,
    ''' with nNumRecs passed alongside them and bEndOfData and bCorrection as flags for the batch.
    ''' </summary>
    Sub OnDataChange(ByVal lSymbolHandle As Int32, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Int16, _
                     ByVal nNumRecs As Int32, _
                     ByVal adDateTime() As Date, _
                     ByVal afOpen() As Single, _
                     ByVal afHigh() As Single, _
                     ByVal afLow() As Single, _
                     ByVal afClose() As Single, _
                     ByVal afVolume() As Single, _
                     ByVal afOpenInt() As Single, _
                     ByVal bEndOfData As Boolean, _
                     ByVal bCorrection As Boolean)

    ''' <summary>
    ''' anFields and avValues are paired arrays, with values typed Object so each field can carry
    ''' its own type; the count is an Int16 here but an Int32 in OnMultiFieldChange.
    ''' </summary>
    Sub OnFieldChange(ByVal lSymbolHandle As Int32, _
                      ByVal nNumFields As Int16, _
                      ByVal anFields() As enuField, _
                      ByVal avValues() As Object, _
                      ByVal bCorrection As Boolean)

    Sub OnMultiFieldChange(ByVal lSymbolHandle As Int32, _
                           ByVal nNumFieldChanges As Int32, _
                           ByVal atFieldChanges() As t_RTFieldChange)

    ''' <summary>
    ''' Identifies the instrument by country, exchange, symbol type and symbol, in that order, plus
    ''' a period, rather than by a symbol handle.
    ''' </summary>
    Sub OnServerCorrection(ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, _
                           ByVal sSymbol As String, _
                           ByVal nPeriodicity As enuPeriodicity, _
                           ByVal nCompression As Int16)
End Interface
