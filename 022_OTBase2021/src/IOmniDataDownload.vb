' Declares a vendor connection for history, quotes and option data. Initialize takes credentials,
' a timeout and retry counts, and Connect and Disconnect bracket the session. The download
' functions return a Boolean and write the data into ByRef scalars, arrays or a returned list.
' Busy and Connected expose status, and VendorSymbol maps an internal symbol and exchange to a
' vendor string.
Imports System.Runtime.InteropServices
<System.Runtime.InteropServices.Guid("2814611C-7214-4E15-A9FF-A59D12540873")> _
Public Interface IOmniDataDownload

    ReadOnly Property Busy() As Boolean
    ''' <summary>
    ''' The timeout and both retry counts are Short, so values above 32767 do not fit.
    ''' </summary>
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)
    Function Connect() As Boolean
    Sub Disconnect()
    ''' <summary>
    ''' nNumRecs comes back as a Short, which caps it at 32767. The seven ByRef arrays can be
    ''' resized by the implementer.
    ''' </summary>
    Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean
    ''' <summary>
    ''' This is the array form of DownloadQuote below: the same per-symbol key and price outputs,
    ''' plus abArrSuccess, counted by nNumSymbols. adQuoteDate is the only array passed ByVal.
    ''' </summary>
    Function DownloadQuotes(ByVal nNumSymbols As Short, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByVal adQuoteDate() As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single, ByRef afBid() As Single, ByRef afAsk() As Single) As Boolean
    Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single, ByRef fBid As Single, ByRef fAsk As Single) As Boolean
    Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean
    ''' <summary>
    ''' Unlike the other downloads, this one returns the contracts as an IList of IOptionContract.
    ''' The market date, update time, call and put parameters, underlying price and rate come back
    ''' through ByRef arguments.
    ''' </summary>
    Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef dMarketDate As Date, ByRef dLastUpdated As Date, ByRef tCallParams As TypeIVParamsDouble, ByRef tPutParams As TypeIVParamsDouble, ByRef fUnderlyingPrice As Single, ByRef fInterestRate As Single) As Collections.Generic.IList(Of IOptionContract)

    ReadOnly Property Connected() As Boolean
    ReadOnly Property VendorName() As String
    ReadOnly Property QuotesSeperate() As Boolean
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
End Interface
