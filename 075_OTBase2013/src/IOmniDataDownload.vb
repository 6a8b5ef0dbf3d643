Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity. Keep member order and signatures stable for existing clients.
''' </summary>
<Guid("2D3D8A3D-10A2-4ABD-AE1C-9A805FB62DC6")> _
Public Interface IOmniDataDownload
    ReadOnly Property Busy() As Boolean
    ''' <summary>
    ''' The timeout and both retry counts are Short, so each is limited to 32767.
    ''' </summary>
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)

    ''' <remarks>
    '''  This function should check if the user has been subscribed.
    ''' </remarks>
    Function Connect() As Boolean
    Sub Disconnect()

    ''' <summary>
    ''' Use the name DownloaHistory exactly as spelled. nNumRecs is a Short, so one call reports at
    ''' most 32767 records through the ByRef arrays.
    ''' </summary>
    Function DownloaHistory( _
                ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                ByVal dStartDate As Date, ByVal dEndDate As Date, _
                ByRef nNumRecs As Short, _
                ByRef adArrDate() As Date, _
                ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) _
            As Boolean

    ''' <remarks>
    '''  The technical indicators should not be present if they cannot be calculated
    '''  which generally should be when they appear for the first time in the file.
    ''' </remarks>
    Function DownloadQuotes( _
                ByVal nNumSymbols As Short, _
                ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, _
                ByVal dQuoteDate As Date, _
                ByRef abArrSuccess() As Boolean, _
                ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) _
            As Boolean

    ''' <summary>
    ''' This is the single-symbol form of DownloadQuotes. It returns the quote fields as ByRef
    ''' Singles instead of arrays.
    ''' </summary>
    Function DownloadQuote( _
                ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                ByVal dQuoteDate As Date, _
                ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single) _
            As Boolean

    ''' <summary>
    ''' Unlike DownloaHistory, the record count here is an Integer. TypeOptionableHistoryRecord is
    ''' also what IOptionable.GetModeledDataRecord fills.
    ''' </summary>
    Function DownloadOptionableHistory( _
            ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, _
            ByVal dStartDate As Date, ByVal dEndDate As Date, _
            ByRef nNumRecs As Integer, _
            ByRef atHistory() As TypeOptionableHistoryRecord) _
        As Boolean

    ''' <remarks>
    '''  if vendor cannot provide a field value, no value is returned
    '''  if vendor returns an expiration date, it should be the LAST day of the expiration month
    '''   where applicable 
    ''' </remarks>
    Function DownloadOptionChain( _
            ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
            ByRef dMarketDate As Date, ByRef dLastUpdated As Date, ByRef tCallParams As TypeIVParamsDouble, ByRef tPutParams As TypeIVParamsDouble, ByRef fUnderlyingPrice As Single, ByRef fInterestRate As Single) _
        As System.Collections.Generic.IList(Of IOptionContract)

    ReadOnly Property Connected() As Boolean
    ReadOnly Property VendorName() As String
    ReadOnly Property QuotesSeperate() As Boolean
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface
