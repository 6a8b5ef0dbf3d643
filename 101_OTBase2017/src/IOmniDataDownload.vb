' Declares the COM-visible contract for one data vendor connection. Initialize takes credentials
' plus a timeout and retry counts. Connect and Disconnect manage the session, with Connected and
' Busy reporting its status. Download methods return history, quotes, optionable history and
' option chains, and VendorName and VendorSymbol deal with the vendor's own naming.
Option Strict On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<GuidAttribute("4540ACE3-5328-494B-AB0F-FBA1D1A9ED1C")> _
Public Interface IOmniDataDownload

#Region "Interface properties and methods"
    ReadOnly Property Busy() As Boolean

    '
    '   Initialization
    '
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)

    ''' <summary>
    ''' Returns Boolean, so a failed connection is signalled through the return value rather than
    ''' the Connected property.
    ''' </summary>
    Function Connect() As Boolean
    Sub Disconnect()
    ''' <summary>
    ''' Bars come back through ByRef arrays of dates and Single prices, volume and open interest.
    ''' nNumRecs is a Short, so the count it can report tops out at 32767.
    ''' </summary>
    Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean
    ''' <summary>
    ''' Batch form of DownloadQuote. Inputs arrive as symbol, country, exchange and type arrays with
    ''' nNumSymbols as a Short. abArrSuccess, the price arrays and the bid and ask arrays are ByRef
    ''' outputs.
    ''' </summary>
    Function DownloadQuotes(ByVal nNumSymbols As Short, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single, ByRef afBid() As Single, ByRef afAsk() As Single) As Boolean
    Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single, ByRef fBid As Single, ByRef fAsk As Single) As Boolean
    ''' <summary>
    ''' Unlike DownloaHistory, the record count here is an Integer and the records arrive as
    ''' TypeOptionableHistoryRecord structures.
    ''' </summary>
    Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean
    ''' <summary>
    ''' The contracts come back as the return list. The market date, last-update date, call and put
    ''' parameter structures, underlying price and interest rate come back through ByRef.
    ''' </summary>
    Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef dMarketDate As Date, ByRef dLastUpdated As Date, ByRef tCallParams As TypeIVParamsDouble, ByRef tPutParams As TypeIVParamsDouble, ByRef fUnderlyingPrice As Single, ByRef fInterestRate As Single) As IList(Of IOptionContract)
    ReadOnly Property Connected() As Boolean

    ReadOnly Property VendorName() As String

    ReadOnly Property QuotesSeperate() As Boolean
    ''' <summary>
    ''' Takes the application's symbol and exchange and returns the vendor's form as a String.
    ''' </summary>
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

#End Region

End Interface
