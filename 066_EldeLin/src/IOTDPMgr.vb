' Acts as the central source of IOTDP series. Callers identify a series by symbol, country,
' exchange, symbol type and timeframe and receive an IOTDP. GetDPEx, GetDPExEx and
' GetDataReference share that leading argument list together with a ByRef tSymbol and a bUselDP
' flag. GetDataReference also hands back an IOTRTData through a ByRef argument, and
' FreeDataReference accepts an IOTRTData. The remaining members resolve symbols, fetch trade
' periods and symbol objects, build series and read fundamentals for arrays of dates.
Option Strict On
Imports EldeLin.enuPeriodicity
Imports EldeLin.enuSymbolType
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.String
Imports System.Windows.Forms

<Runtime.InteropServices.Guid("DD2C10A1-15D1-4306-AE18-F6E74E12CC8F")> Public Interface IOTDPMgr

  ''' <summary>
  ''' tDPSymbol is ByRef, so the call can fill the caller's structure while it returns the series.
  ''' </summary>
  Function GetDPEx(ByVal sSymbol As String, _
                   ByVal sCountry As String, _
                   ByVal sExchange As String, _
                   ByVal nSymbolType As enuSymbolType, _
                   ByRef tDPSymbol As tSymbol, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, _
                   ByVal bUselDP As Boolean) As IOTDP


  ''' <summary>
  ''' The argument list is the same as GetDPEx with bKeepReference added at the end.
  ''' </summary>
  Function GetDPExEx(ByVal sSymbol As String, _
                   ByVal sCountry As String, _
                   ByVal sExchange As String, _
                   ByVal nSymbolType As enuSymbolType, _
                   ByRef tDPSymbol As tSymbol, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, _
                   ByVal bUselDP As Boolean, _
                   ByVal bKeepReference As Boolean) As IOTDP

  ''' <summary>
  ''' oRTData is ByRef, so the caller receives an IOTRTData object along with the returned series.
  ''' </summary>
  Function GetDataReference(ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType, _
                            ByRef tDPSymbol As tSymbol, _
                            ByVal nPeriodicity As enuPeriodicity, _
                            ByVal nCompression As Short, _
                            ByVal bUselDP As Boolean, _
                            ByRef oRTData As IOTRTData) As IOTDP


  Sub FreeDataReference(oRTData As IOTRTData)

  Function GetTradePeriod(ByVal sSymbol As String, _
                          ByVal sCountry As String, _
                          ByVal sExchange As String, _
                          ByVal nPeriodicity As enuPeriodicity, _
                          ByVal nCompression As Short) As INSTradePeriodPC
  ''' <summary>
  ''' This is a Sub, so the confirming symbol's four values reach the caller only through the ByRef
  ''' arguments.
  ''' </summary>
  Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, _
                            ByVal sDPSymbol As String, _
                            ByVal sDPCountry As String, _
                            ByVal sDPExchange As String, _
                            ByVal nDPSymbolType As enuSymbolType, _
                            ByRef sSymbol As String, _
                            ByRef sCountry As String, _
                            ByRef sExchange As String, _
                            ByRef nSymbolType As enuSymbolType)
  Function GetSymbolObject(ByVal oDP As IOTDP) As INSSymbol
  ''' <summary>
  ''' CreateDP takes an IPeriod object for the timeframe rather than a periodicity and compression
  ''' pair.
  ''' </summary>
  Function CreateDP(ByVal sSymbol As String, _
                    ByVal sCountry As String, _
                    ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType, _
                    ByVal oTimeframe As IPeriod) As IOTDP

  ''' <summary>
  ''' All three tSymbol structures are ByRef, so any of them can be changed in the caller, and the
  ''' Boolean result comes back separately.
  ''' </summary>
  Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, _
                         ByRef tRefSymbol As tSymbol, _
                         ByRef tSymbolResolved As tSymbol) As Boolean
  Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

  ''' <summary>
  ''' adDates is ByVal, so the call cannot replace the caller's array, though an array's contents
  ''' remain reachable. nNumRec is passed beside the array.
  ''' </summary>
  Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer, ByVal nQuartersBack As Integer) As Single()
  ''' <summary>
  ''' This returns a Date array for the same inputs as GetFundamentalsSingle, without nQuartersBack.
  ''' </summary>
  Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date()

End Interface
