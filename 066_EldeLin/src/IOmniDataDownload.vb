' Declares a vendor download client. Initialize supplies credentials with timeout and retry
' counts, and Connect and Disconnect bracket a session. The download members fetch history,
' quotes, optionable history and option chains into ByRef arrays or values. Busy and Connected
' expose session state, and VendorSymbol maps a symbol and exchange to the vendor's form.
Imports System.Runtime.InteropServices
<Guid("628F149F-D0D5-44A0-9002-4491785E6031")> _
Public Interface IOmniDataDownload
    ReadOnly Property Busy() As Boolean

    ''' <summary>
    ''' Timeout and retry counts are Int16, so each is limited to 32767.
    ''' </summary>
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Int16, ByVal nReTries As Int16, ByVal nLoginRetries As Int16)
    Function Connect() As Boolean
    Sub Disconnect()

    ''' <summary>
    ''' nNumRecs is Int16, so one call can report at most 32767 records. The seven ByRef arrays
    ''' carry date, open, high, low, close, volume and open interest.
    ''' </summary>
    Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, _
                                                 ByRef nNumRecs As Int16, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, _
                                                    ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    ''' <summary>
    ''' nNumSymbols requests are described by the four key arrays and adQuoteDate. abArrSuccess
    ''' holds per-entry results, so the Boolean return alone does not show which quotes arrived.
    ''' </summary>
    Function DownloadQuotes(ByVal nNumSymbols As Int16, ByRef asSymbol() As String, ByRef asCountry() As String, _
                            ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, _
                            ByVal adQuoteDate() As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, _
                            ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, _
                            ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single, _
                            ByRef afBid() As Single, ByRef afAsk() As Single) As Boolean

    Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                            ByVal dQuoteDate As Date, _
                            ByRef fOpen As Single, _
                            ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, _
                            ByRef fVolume As Single, ByRef fOpenInt As Single, _
                            ByRef fBid As Single, ByRef fAsk As Single) As Boolean


    Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, ByRef atHistory As TypeOptionableHistoryRecord()) As Boolean

    ''' <summary>
    ''' Market date, last-updated time, call and put volatility parameters, underlying price and
    ''' interest rate come back ByRef, while the contracts are the return value.
    ''' </summary>
    Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef dMarketDate As Date, ByRef dLastUpdated As Date, ByRef tCallParams As TypeIVParamsDouble, ByRef tPutParams As TypeIVParamsDouble, ByRef fUnderlyingPrice As Single, ByRef fInterestRate As Single) As IList(Of IOptionContract)

    ReadOnly Property Connected() As Boolean
    ReadOnly Property VendorName() As String
    ReadOnly Property QuotesSeperate() As Boolean
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
End Interface
