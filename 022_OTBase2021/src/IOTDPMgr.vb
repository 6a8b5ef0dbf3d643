' Declares the manager that hands out IOTDP series and trade periods by symbol, country, exchange,
' type and timeframe. It also resolves symbols, checks list membership and returns fundamentals
' for a caller's date array.
Imports System.Runtime.InteropServices
<Guid("81A76D9B-2305-4B0B-A5A3-C5A6D84C3900")> _
Public Interface IOTDPMgr

    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean) As IOTDP
    ''' <summary>
    ''' Same as GetDPEx, plus bKeepReference.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByVal bKeepReference As Boolean) As IOTDP
    ''' <summary>
    ''' Returns the series and also an IOTRTData through ByRef oRTData. FreeDataReference takes that
    ''' same type, so the two form a pair.
    ''' </summary>
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByRef oRTData As IOTRTData) As IOTDP
    Sub FreeDataReference(ByVal oRTData As IOTRTData)
    Function GetTradePeriod(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

    Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByVal sDPSymbol As String, ByVal sDPCountry As String, ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType)
    Function GetSymbolObject(ByVal oDP As IOTDP) As INSSymbol
    Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oTimeframe As IPeriod) As IOTDP
    ''' <summary>
    ''' Takes three ByRef tSymbol structures, one to resolve, one as reference and one for the
    ''' result, and returns a Boolean.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean
    Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    '********************************************************************
    'Fundamentals
    '********************************************************************
    Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Single()
    Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date()

End Interface
