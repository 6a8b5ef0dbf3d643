' Central lookup for price series. It returns IOTDP objects for a symbol and aggregation and
' creates new ones. It also supplies trading calendars and symbol objects, resolves confirming and
' contract symbols, tests list membership and returns fundamentals for arrays of dates.
' GetDataReference returns a series and also hands out an IOTRTData through a ByRef argument;
' FreeDataReference takes an IOTRTData of that type.
Option Strict Off
Option Explicit On 
''' <summary>
''' Summary of INSDP.
''' </summary>
<Runtime.InteropServices.Guid("6F457F1D-77E9-4618-9872-0CA3907F3E3B")> _
Public Interface IOTDPMgr

    ' ***********************************
    ' Functions to query DP manager
    ' ***********************************

    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean) As IOTDP
    ''' <summary>
    ''' GetDPExEx adds bKeepReference to GetDPEx. All three lookups take tDPSymbol ByRef, so the
    ''' caller's tSymbol can be written back.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByVal bKeepReference As Boolean) As IOTDP
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByRef oRTData As IOTRTData) As IOTDP

    Sub FreeDataReference(ByVal oRTData As IOTRTData)
    ''' <summary>
    ''' Unlike the other lookups, GetTradePeriod takes no symbol type.
    ''' </summary>
    Function GetTradePeriod(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

    ' SYMBOL RESOLUTION
    ' Symbol can be stored as a confirming symbol, not just as base symbols
    Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByVal sDPSymbol As String, ByVal sDPCountry As String, ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType)
    ''' <summary>
    ''' This form takes the IOTDP as an argument, while IOTDP.GetSymbolObject takes none.
    ''' </summary>
    Function GetSymbolObject(ByVal oDP As IOTDP) As INSSymbol

    ''' <summary>
    ''' CreateDP takes an IPeriod timeframe rather than a periodicity/compression pair.
    ''' </summary>
    Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oTimeframe As IPeriod) As IOTDP

    ' Resolution of contract symbols (aka root symbol or generated symbol) for back month or nearest forwards days.
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean

    ' Filters, whether a symbol/exchange is in a list
    Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean


    ' Fundamentals, date based
    Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer, ByVal nQuartersBack As Integer) As Single()

    ''' <summary>
    ''' GetFundamentalsDate returns a Date array for the given dates and record count, and unlike
    ''' GetFundamentalsSingle it has no nQuartersBack argument.
    ''' </summary>
    Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date()

End Interface
