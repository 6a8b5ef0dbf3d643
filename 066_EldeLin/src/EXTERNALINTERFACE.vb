' Declares the callback contract a real-time data source uses to report connection state,
' per-symbol errors, messages and data updates, plus the contract for a seasonality analysis
' module that exists only when SYSDLL is not defined. Symbols are identified throughout by an
' Integer handle. Data updates come in three shapes: whole bar arrays, field and value pairs, and
' an array of t_RTFieldChange records.
Imports System.Runtime.InteropServices

<Guid("4D6A5DC3-14F0-4012-AE1D-AF2079377C6D")>
Public Interface IRTManagerEvents
    Sub OnLogon(ByVal nErrCode As enuErrorCode)
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
    Sub OnConnect()

    Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)

    Sub OnStatusMessage(ByVal sMessage As String)
    Sub OnUserMessage(ByVal sMessage As String)
    Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, _
                ByVal sSource As String)
    Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer)

    ''' <summary>
    ''' The bar data arrives as parallel arrays (date, open, high, low, close, volume, open
    ''' interest) together with the count nNumRecs and two flags, bEndOfData and bCorrection.
    ''' </summary>
    Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime() As Date, _
                     ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
                     ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)

    ''' <summary>
    ''' anFields and avValues pair up by position, with nNumFields as their count; the values are
    ''' typed Object, so each field can carry its own type.
    ''' </summary>
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields() As enuField, _
                      ByVal avValues() As Object, ByVal bCorrection As Boolean)

    Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As t_RTFieldChange)



    ''' <summary>
    ''' A server correction names the symbol by country, exchange, type and symbol text plus the
    ''' timeframe, not by the Integer handle the other callbacks use.
    ''' </summary>
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                           ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

End Interface


#If Not SYSDLL Then

<Guid("7EDC5C7D-59AF-4D49-9AEF-49CE011008DC")>
Public Interface ISeasonalityModuleBase
    ''' <summary>
    ''' Initialize receives an Integer parent handle rather than an object reference.
    ''' </summary>
    Sub Initialize(ByVal nParentHandle As Integer)
    Sub LoadSettings()
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose()
    ''' <summary>
    ''' Analyze takes the same symbol identity as ShowUI, plus the bReloadData flag.
    ''' </summary>
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
    Property MarketRelative() As Boolean
    Property ReferenceSymbol() As String
End Interface

#End If
