'	Download of data from a data vendor.
<System.Runtime.InteropServices.Guid("45B886A2-51CD-4DBD-A052-BCE46341969C")> _
Public Interface IOmniDataDownload

   ''' <summary>
   ''' Get whether the download is busy.
   ''' </summary>
   ReadOnly Property Busy() As Boolean

   ''' <summary>
   ''' Initialize the download.
   ''' </summary>
   Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)

   ''' <summary>
   ''' Connect to the vendor.
   ''' </summary>
   Function Connect() As Boolean

   ''' <summary>
   ''' Disconnect from the vendor.
   ''' </summary>
   Sub Disconnect()

   ''' <summary>
   ''' Download the history of a symbol.
   ''' </summary>
   Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

   ''' <summary>
   ''' Download quotes for several symbols.
   ''' </summary>
   Function DownloadQuotes(ByVal nNumSymbols As Short, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

   ''' <summary>
   ''' Download the quote of a symbol.
   ''' </summary>
   Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single) As Boolean

   ''' <summary>
   ''' Download the optionable history of a symbol.
   ''' </summary>
   Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean

   ''' <summary>
   ''' Download the option chain of a symbol.
   ''' </summary>
   Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef dMarketDate As Date, ByRef dLastUpdated As Date) As IList(Of IOptionContract)

   ''' <summary>
   ''' Get whether connected.
   ''' </summary>
   ReadOnly Property Connected() As Boolean

   ''' <summary>
   ''' Get the vendor name.
   ''' </summary>
   ReadOnly Property VendorName() As String

   ''' <summary>
   ''' Get whether quotes are downloaded separately.
   ''' </summary>
   ReadOnly Property QuotesSeperate() As Boolean

   ''' <summary>
   ''' Get the vendor symbol.
   ''' </summary>
   Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface
