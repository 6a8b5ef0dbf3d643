Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes this interface's COM identity. Initialize must come before Connect.
''' DownloaHistory and DownloadQuotes count with Short, so one call covers at most 32,767
''' records or symbols; at about 252 trading days a year, that is roughly 130 years of daily
''' bars. The price and volume outputs are Single, which holds about seven significant digits. A
''' price of 123456.78 comes back as 123456.78125, and whole volumes above 16,777,216 are not
''' all exact; 16,777,217 is stored as 16,777,216. In DownloadQuotes the symbol, country,
''' exchange and type arrays describe one symbol per position, and abArrSuccess reports for that
''' same position. DownloadOptionChain returns the contracts and also overwrites its ByRef
''' market date, update time, parameters, underlying price and rate. VendorSymbol maps an
''' OptionVue symbol and exchange to the vendor's form, so vendor requests should use its
''' result.
''' </summary>
<Guid("5AC1EA80-8D22-40AB-A916-1FD8BC9E9A9D")>
Public Interface IOmniDataDownload
    ' Used to determine if the class is busy.
    ReadOnly Property Busy() As Boolean

    '******************************************************************************
    '                     I N I T I A L I Z E    V E N D O R                      *
    ' Initializes the vendor - Must be called before Connect.                    *
    '     sUser - The user name used to login.                                   *
    '     sPassword - The password used to login.                                *
    '     nTimeOut - The time in seconds allowed for commnication.               *
    '     nReTries - The number of retries for the overall activity.             *
    '     nLoginRetries - The number of retries for the login activity.          *
    Sub Initialize(ByVal sUser As String, _
                   ByVal sPassword As String, _
                   ByVal nTimeOut As Short, _
                   ByVal nReTries As Short, _
                   ByVal nLoginRetries As Short)

    ' Connects to the specified vendor.
    ' Returns True if the connection was successfull, else False.
    Function Connect() As Boolean

    ' Disconect from the vendor.
    Sub Disconnect()

    '                      D O W N L O A D    H I S T O R Y                       *
    ' Downloads the data needed to history-extend the appropriate              *
    ' databases.                                                                 *
    Function DownloaHistory(ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType, _
                            ByVal dStartDate As Date, _
                            ByVal dEndDate As Date, _
                            ByRef nNumRecs As Short, _
                            ByRef adArrDate() As Date, _
                            ByRef afArrOpen() As Single, _
                            ByRef afArrHigh() As Single, _
                            ByRef afArrLow() As Single, _
                            ByRef afArrClose() As Single, _
                            ByRef afArrVolume() As Single, _
                            ByRef afArrOpenInt() As Single) As Boolean


    '******************************************************************************
    '                D O W N L O A D    Q U O T E S    B A T C H                  *
    ' Downloads quotes data                                                      *
    Function DownloadQuotes(ByVal nNumSymbols As Short, _
                            ByRef asSymbol() As String, _
                            ByRef asCountry() As String, _
                            ByRef asExchange() As String, _
                            ByRef anSymbolType() As enuSymbolType, _
                            ByVal dQuoteDate As Date, _
                            ByRef abArrSuccess() As Boolean, _
                            ByRef afArrOpen() As Single, _
                            ByRef afArrHigh() As Single, _
                            ByRef afArrLow() As Single, _
                            ByRef afArrClose() As Single, _
                            ByRef afArrVolume() As Single, _
                            ByRef afArrOpenInt() As Single) As Boolean


    '******************************************************************************
    '                D O W N L O A D    Q U O T E    S I N G L E                  *
    ' Downloads quote data                                                       *
    Function DownloadQuote(ByVal sSymbol As String, _
                           ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, _
                           ByVal dQuoteDate As Date, _
                           ByRef fOpen As Single, _
                           ByRef fHigh As Single, _
                           ByRef fLow As Single, _
                           ByRef fClose As Single, _
                           ByRef fVolume As Single, _
                           ByRef fOpenInt As Single) As Boolean

    '******************************************************************************
    '                D O W N L O A D   O P T I O N A B L E    H I S T O R Y        *
    ' Downloads the optionable data                                              *
    '*****************************************************************************
    Function DownloadOptionableHistory(ByVal sSymbol As String, _
                                       ByVal sCountry As String, _
                                       ByVal sExchange As String, _
                                       ByVal nType As enuSymbolType, _
                                       ByVal dStartDate As Date, _
                                       ByVal dEndDate As Date, _
                                       ByRef nNumRecs As Integer, _
                                       ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean


    '******************************************************************************
    '                D O W N L O A D   O P T I O N  C H A I N                     *
    ' Downloads the optionable chain data                                        *
    '*****************************************************************************
    Function DownloadOptionChain(ByVal sSymbol As String, _
                                 ByVal sCountry As String, _
                                 ByVal sExchange As String, _
                                 ByVal nSymbolType As enuSymbolType, _
                                 ByRef dMarketDate As Date, _
                                 ByRef dLastUpdated As Date, _
                                 ByRef tCallParams As TypeIVParamsDouble, _
                                 ByRef tPutParams As TypeIVParamsDouble, _
                                 ByRef fUnderlyingPrice As Single, _
                                 ByRef fInterestRate As Single) As IList(Of IOptionContract)

    ' Indicates whether an integrated vendor is connected.
    ReadOnly Property Connected() As Boolean

    ' Vendor name.
    ReadOnly Property VendorName() As String

    ' Indicates whether quote data is available outside of a historical data request (i.e., separate)
    '  or as part of the current historical data request.
    ReadOnly Property QuotesSeperate() As Boolean

    ' Returns the vendor-specific symbol string corresponding to an OptionVue symbol.
    Function VendorSymbol(ByVal sOTSymbol As String, _
                          ByVal sOTExchange As String, _
                          ByVal nSymbolType As enuSymbolType) As String
End Interface
