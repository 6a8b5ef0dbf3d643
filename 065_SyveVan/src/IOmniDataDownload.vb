' Declares a single-vendor download connection, exposed to COM. The caller gives credentials,
' timeout and retry counts, connects, then pulls history, quotes, optionable history or an option
' chain. Price data comes back in caller-supplied ByRef arrays or scalars, each with a Boolean
' result. The vendor properties describe the feed and map program symbols to the vendor's own.
Imports System.Runtime.InteropServices
<Guid("9F6A029C-1FB1-4331-BF47-A30D0363D631")>
Public Interface IOmniDataDownload

    ''' <summary>
    ''' Lets a caller check for a call still in progress before starting another one.
    ''' </summary>
    ReadOnly Property Busy() As Boolean

    ''' <summary>
    ''' The timeout and retry counts are Int16, so each is limited to 32767.
    ''' </summary>
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Int16, ByVal nReTries As Int16, ByVal nLoginRetries As Int16)

    ''' <summary>
    ''' Connect reports success as a Boolean, and Disconnect closes the session.
    ''' </summary>
    Function Connect() As Boolean
    Sub Disconnect()

    '-----------------------------------------------------------------------
    'DownloaHistory
    '   OUTPUT: nNumrecs = number of records downloaded
    '---------------------------------------------------------------------
    Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByRef nNumRecs As Int16, ByRef adArrDate As DateTime(), ByRef afArrOpen As Single(), ByRef afArrHigh As Single(), ByRef afArrLow As Single(), ByRef afArrClose As Single(), ByRef afArrVolume As Single(), ByRef afArrOpenInt As Single()) As Boolean

    '------------------------------------------------------------------------
    'DownloadQuotes
    '   Download quotes for the specified symbol list
    '------------------------------------------------------------------------
    Function DownloadQuotes(ByVal nNumSymbols As Int16, ByRef asSymbol As String(), ByRef asCountry As String(), ByRef asExchange As String(), ByRef anSymbolType As enuSymbolType(), ByVal dQuoteDate As DateTime, ByRef abArrSuccess As Boolean(), ByRef afArrOpen As Single(), ByRef afArrHigh As Single(), ByRef afArrLow As Single(), ByRef afArrClose As Single(), ByRef afArrVolume As Single(), ByRef afArrOpenInt As Single()) As Boolean
    ''' <summary>
    ''' The single-symbol form of DownloadQuotes writes each price field into its own ByRef Single
    ''' instead of a parallel array slot.
    ''' </summary>
    Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single) As Boolean

    '   Purpose:  Downloads optable history.
    '------------------------------------------------------------------------
    Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByRef nNumRecs As Integer, ByRef atHistory As TypeOptionableHistoryRecord()) As Boolean

    ''' <summary>
    ''' The chain comes back as the return value, while dMarketDate and dLastUpdated are ByRef
    ''' outputs that describe it.
    ''' </summary>
    Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef dMarketDate As DateTime, ByRef dLastUpdated As DateTime) As IList(Of IOptionContract)

    '***** Base Properties *****
    ReadOnly Property Connected() As Boolean
    ''' <summary>
    ''' The vendor's display name.
    ''' </summary>
    ReadOnly Property VendorName() As String
    ''' <summary>
    ''' Reports whether this vendor serves quotes apart from history.
    ''' </summary>
    ReadOnly Property QuotesSeperate() As Boolean

    '-----------------------------------------------------------------------
    'VendorSymbol
    '   Purpose : returns the vendor symbol given the OT symbol,exchange and 
    '         Symboltype
    '------------------------------------------------------------------------
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface
