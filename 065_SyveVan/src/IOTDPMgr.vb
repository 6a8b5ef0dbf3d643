' Declares the COM-visible manager that hands out IOTDP series by symbol, country, exchange,
' symbol type and timeframe. It also creates series from an IPeriod and resolves symbols. Several
' lookups take a tSymbol ByRef, so the caller's structure can be filled or changed.
' GetDataReference returns an IOTRTData through a ByRef argument, and FreeDataReference accepts an
' IOTRTData.
Imports System.Runtime.InteropServices

'~~> GUID for the Interface -----> OTDPMgr
<Guid("39b7ecfe-8bc5-44ed-8718-b1c2be10ddde")> Public Interface IOTDPMgr

    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean) As IOTDP
    ''' <summary>
    ''' Same as GetDPEx with a trailing bKeepReference.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByVal bKeepReference As Boolean) As IOTDP

    '///////////////////////////////////////////////////////////////////////////////
    'new functions for reference
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByRef oRTData As IOTRTData) As IOTDP
    Sub FreeDataReference(ByVal oRTData As IOTRTData)
    '///////////////////////////////////////////////////////////////////////////////
    Function GetTradePeriod(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

    ''' <summary>
    ''' Being a Sub, it returns its answer entirely through the four ByRef symbol, country, exchange
    ''' and type arguments.
    ''' </summary>
    Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByVal sDPSymbol As String, ByVal sDPCountry As String, ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType)

    Function GetSymbolObject(ByVal oDP As IOTDP) As INSSymbol

    Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oTimeframe As IPeriod) As IOTDP

    ''' <summary>
    ''' All three tSymbol arguments are ByRef. tSymbolResolved is named for the answer, and the
    ''' Boolean result comes with it.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean

    ''' <summary>
    ''' Only a Boolean comes back for the symbol checked against sList.
    ''' </summary>
    Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

End Interface
