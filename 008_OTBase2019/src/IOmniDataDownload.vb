' Describes a vendor connection that downloads price history, quotes, optionable history and
' option chains for securities keyed by symbol, country, exchange and symbol type. Initialize
' supplies credentials along with timeout, retry and login-retry counts. Connect and Disconnect
' drive the session state exposed through Connected and Busy. The download functions hand their
' data back through ByRef arrays or scalars alongside a Boolean result, except
' DownloadOptionChain, which returns the contracts directly. VendorSymbol translates an internal
' symbol and exchange into the vendor's naming.
Option Explicit On
Imports System.Runtime.InteropServices

'*****************************************************************************
'Interface IOmniDataDownload
'*****************************************************************************
<Guid("A9BEDDE6-1571-42E5-8E3E-23B820D35994")> _
Public Interface IOmniDataDownload

  ReadOnly Property Busy() As Boolean
  ''' <summary>
  ''' All three counts and the timeout are Short, so each is limited to the range -32768 to 32767.
  ''' </summary>
  Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)
  Function Connect() As Boolean
  Sub Disconnect()

  ''' <summary>
  ''' Bars come back as seven ByRef parallel arrays (dates, open, high, low, close, volume, open
  ''' interest), with the ByRef nNumRecs beside them. Because nNumRecs is Short, one call can report
  ''' at most 32767 records.
  ''' </summary>
  Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                          ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date,
                          ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single,
                          ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

  ''' <summary>
  ''' This is the batch form of DownloadQuote. Each per-symbol input and output is a parallel array
  ''' sized by nNumSymbols, and abArrSuccess gives a separate outcome per symbol on top of the
  ''' overall Boolean.
  ''' </summary>
  Function DownloadQuotes(ByVal nNumSymbols As Short, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String,
                          ByRef anSymbolType() As enuSymbolType, ByVal adQuoteDate() As Date, ByRef abArrSuccess() As Boolean,
                          ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single,
                          ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single, ByRef afBid() As Single, ByRef afAsk() As Single) As Boolean

  Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                         ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single,
                         ByRef fVolume As Single, ByRef fOpenInt As Single, ByRef fBid As Single, ByRef fAsk As Single) As Boolean

  ''' <summary>
  ''' Unlike DownloaHistory, the record count here is an Integer rather than a Short. The records
  ''' arrive as one array of TypeOptionableHistoryRecord structures instead of parallel arrays.
  ''' </summary>
  Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType,
                                     ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer,
                                     ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean

  ''' <summary>
  ''' The contracts are the return value. Market date, last update time, call and put IV parameters,
  ''' underlying price and interest rate all come back through ByRef arguments.
  ''' </summary>
  Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                               ByRef dMarketDate As Date, ByRef dLastUpdated As Date, ByRef tCallParams As TypeIVParamsDouble,
                               ByRef tPutParams As TypeIVParamsDouble, ByRef fUnderlyingPrice As Single,
                               ByRef fInterestRate As Single) As IList(Of IOptionContract)

  ReadOnly Property Connected() As Boolean
  ReadOnly Property VendorName() As String
  ReadOnly Property QuotesSeperate() As Boolean
  Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface 'IOmniDataDownload
