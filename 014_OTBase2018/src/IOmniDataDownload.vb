' Contract for a single vendor connection. Initialize sets the credentials, a timeout and retry
' counts, and Connect and Disconnect open and close the session. The download calls fetch history,
' quotes, optionable history and option chains; most report success as a Boolean and deliver data
' through ByRef arguments. Busy and Connected expose state, and VendorSymbol maps a symbol and
' exchange to the vendor's form.
Imports System.Runtime.InteropServices

<Guid("89BB2E46-116D-4EDF-B8DC-26378E6D090F")> _
Public Interface IOmniDataDownload
  ReadOnly Property Busy() As Boolean

  ''' <summary>
  ''' nTimeOut and both retry counts are Short, so each value must lie between -32768 and 32767.
  ''' </summary>
  Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)
  Function Connect() As Boolean
  Sub Disconnect()

  ''' <summary>
  ''' nNumRecs is a ByRef Short, so one history call can report at most 32767 records. The seven
  ''' data arrays are ByRef, so the callee may allocate them.
  ''' </summary>
  Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                          ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, _
                          ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, _
                          ByRef afArrOpenInt() As Single) As Boolean
  ''' <summary>
  ''' adQuoteDate is passed ByVal, so the callee can write its elements but cannot replace the
  ''' caller's array. Every other array here is ByRef and can be reallocated.
  ''' </summary>
  Function DownloadQuotes(ByVal nNumSymbols As Short, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, _
                          ByVal adQuoteDate() As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, _
                          ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, _
                          ByRef afArrOpenInt() As Single, ByRef afBid() As Single, ByRef afAsk() As Single) As Boolean

  Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                       ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, _
                       ByRef fOpenInt As Single, ByRef fBid As Single, ByRef fAsk As Single) As Boolean

  ''' <summary>
  ''' Unlike DownloaHistory, the record count here is an Integer, not a Short.
  ''' </summary>
  Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, _
                                     ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean
  ''' <summary>
  ''' Returns the chain as a list, and reports the market date, last update, call and put
  ''' parameters, underlying price and interest rate through ByRef arguments.
  ''' </summary>
  Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                           ByRef dMarketDate As Date, ByRef dLastUpdated As Date, ByRef tCallParams As TypeIVParamsDouble, ByRef tPutParams As TypeIVParamsDouble, _
                           ByRef fUnderlyingPrice As Single, ByRef fInterestRate As Single) As IList(Of IOptionContract)

  ReadOnly Property Connected() As Boolean
  ReadOnly Property VendorName() As String
  ReadOnly Property QuotesSeperate() As Boolean

  Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
End Interface
