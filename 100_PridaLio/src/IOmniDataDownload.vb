''' <summary>
''' Declares, under a fixed COM Guid, a download client that Initialize configures with credentials,
''' a timeout and retry counts, that Connect and Disconnect open and close, and whose state Busy and
''' Connected report. DownloaHistory returns nNumRecs records spread over parallel ByRef arrays of
''' dates and Single open, high, low, close, volume and open interest. DownloadQuotes uses the same
''' parallel layout across nNumSymbols symbols and adds a success array. DownloadOptionChain returns
''' its contracts as a list and also fills, ByRef, the market date, the last update, the call and
''' put IV parameters, the underlying price and the interest rate. VendorSymbol maps a symbol and
''' exchange to the vendor's form.
''' </summary>
<System.Runtime.InteropServices.Guid("C5628A7D-EA37-4718-9EC2-0FC2C3110A5A")> _
Public Interface IOmniDataDownload

    ReadOnly Property Busy() As Boolean
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)
    Function Connect() As Boolean
    Sub Disconnect()
    Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                            ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, _
                            ByRef nNumRecs As Short, _
                            ByRef adArrDate() As Date, ByRef afArrOpen() As Single, _
                            ByRef afArrHigh() As Single, ByRef afArrLow() As Single, _
                            ByRef afArrClose() As Single, ByRef afArrVolume() As Single, _
                            ByRef afArrOpenInt() As Single) As Boolean

    Function DownloadQuotes(ByVal nNumSymbols As Short, ByRef asSymbol() As String, _
                            ByRef asCountry() As String, _
                            ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, _
                            ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, _
                            ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, _
                            ByRef afArrLow() As Single, ByRef afArrClose() As Single, _
                            ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, ByVal dQuoteDate As Date, _
                           ByRef fOpen As Single, ByRef fHigh As Single, _
                           ByRef fLow As Single, ByRef fClose As Single, _
                           ByRef fVolume As Single, ByRef fOpenInt As Single) As Boolean

    Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, _
                                       ByVal sExchange As String, _
                                       ByVal nType As enuSymbolType, _
                                       ByVal dStartDate As Date, ByVal dEndDate As Date, _
                                       ByRef nNumRecs As Integer, ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean

    ''' <summary>Downloads the following:
    ''' -- Option Contracts which are newly listed or have been newly revised.
    ''' -- Interest rates which have been newly revised.
    ''' Does NOT download data for the underlier.  The user should download underlier data separately.</summary>
    ''' <returns>A list of downloaded option contracts.</returns>
    Function DownloadOptionChain(ByVal sSymbol As String, _
                                 ByVal sCountry As String, ByVal sExchange As String, _
                                 ByVal nSymbolType As enuSymbolType, ByRef dMarketDate As Date, _
                                 ByRef dLastUpdated As Date, ByRef tCallParams As TypeIVParamsDouble, _
                                 ByRef tPutParams As TypeIVParamsDouble, ByRef fUnderlyingPrice As Single, ByRef fInterestRate As Single) As System.Collections.Generic.IList(Of IOptionContract)

    ReadOnly Property Connected() As Boolean
    ReadOnly Property VendorName() As String
    ReadOnly Property QuotesSeperate() As Boolean
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
End Interface
