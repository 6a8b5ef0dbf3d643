' Declares the callbacks a real-time manager raises to a listener: logon, connection and
' disconnection status, messages, errors, staleness time, and data updates addressed by symbol
' handle.
Imports System.Runtime.InteropServices

<Guid("8E516476-0807-4A5C-A7BD-AEFBA3281A79")> _
    Public Interface IRTManagerEvents
        'RTManager Standard Events
        Sub OnLogon(ByVal nErrCode As enuErrorCode)
        Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
        Sub OnConnect()
        Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)
        Sub OnStatusMessage(ByVal sMessage As String)
        Sub OnUserMessage(ByVal sMessage As String)
        Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)
        Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer)
        ''' <summary>
        ''' Bar data comes as parallel arrays matched by index, nNumRecs entries long; bEndOfData
        ''' and bCorrection flag end of data and corrected values.
        ''' </summary>
        Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
        ''' <summary>
        ''' anFields and avValues pair up by index for nNumFields entries.
        ''' </summary>
        Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields() As enuField, ByVal avValues() As Object, ByVal bCorrection As Boolean)
        ''' <summary>
        ''' Many field changes arrive together as t_RTFieldChange records, nNumFieldChanges long.
        ''' </summary>
        Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As t_RTFieldChange)
        ''' <summary>
        ''' Identifies the symbol by its full key and bar period rather than by a handle.
        ''' </summary>
        Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    End Interface
