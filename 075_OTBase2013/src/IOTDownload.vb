Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' The Guid fixes the COM identity of this interface.
''' </summary>
<Guid("D27134F6-976D-460A-961E-7DD041F62E8A")> _
Public Interface IOTDownload

    ' DLL/OCX interface.

    ' The following two methods need to be called before
    '   any of the other methods.
    '
    ' Any other methods will return failure until this has been done.

    Sub Initialize(ByVal sUser As String, _
                ByVal sPassword As String, _
                ByVal nTimeOut As Short, _
                ByVal nReTries As Short, _
                ByVal nLoginRetries As Short)
    Function Connect() As Boolean
    Sub Disconnect()

    ''' <summary>
    ''' nNumRecs is a Short, so one call can report at most 32,767 records. A longer history needs a
    ''' narrower dStartDate to dEndDate span per call.
    ''' </summary>
    Function GetHistory(ByVal sOTSymbol As String, _
                        ByVal sOTExchange As String, _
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

    ''' <summary>
    ''' abArrSuccess reports each symbol on its own, so check it together with the overall Boolean
    ''' result.
    ''' </summary>
    Function GetQuote(ByVal nNumSymbols As Short, _
                      ByRef asArrOTSymbol() As String, _
                      ByRef asArrOTExchange() As String, _
                      ByRef anArrOTSymbolType() As enuSymbolType, _
                      ByVal dQuoteDate As Date, _
                      ByRef abArrSuccess() As Boolean, _
                      ByRef afArrOpen() As Single, _
                      ByRef afArrHigh() As Single, _
                      ByRef afArrLow() As Single, _
                      ByRef afArrClose() As Single, _
                      ByRef afArrVolume() As Single, _
                      ByRef afArrOpenInt() As Single) As Boolean

    ' Is there a connection or not

    ReadOnly Property Connected() As Boolean

    ' Returns the download vendor name to the calling component. (i.e Vendor1 or Vendor2)

    ReadOnly Property VendorName() As String

    ' Is the quote data downloadable as opposed to quote data
    ' gotten from an historical download.

    ReadOnly Property QuotesSeperate() As Boolean

    ' Get the vendor (CQG) symbol equivalent name to convert from OT symbol to vendor symbol

    Function VendorSymbol(ByVal sOTSymbol As String, _
                          ByVal sOTExchange As String, _
                          ByVal nSymbolType As enuSymbolType) As String

End Interface
