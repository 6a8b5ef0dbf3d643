' Describes a historical-quote download source. Initialize takes credentials plus timeout and
' retry counts, Connect and Disconnect open and close a session whose state Connected reports, and
' GetHistory and GetQuote return their data through ByRef arrays with a Boolean result for the
' call as a whole.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
''' <summary>
''' The GUID fixes this interface's COM identity, so changing it, or reordering members, breaks
''' clients already bound to it.
''' </summary>
<Guid("CE86F618-5A46-438F-80C4-A90BA7289D51")> _
Public Interface IOTDownload
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)

    Function Connect() As Boolean

    Sub Disconnect()

    ''' <summary>
    ''' The seven arrays and nNumRecs are ByRef, so the implementation can reallocate the arrays to
    ''' fit the records it returns and report their count.
    ''' </summary>
    Function GetHistory(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    ''' <summary>
    ''' nNumSymbols sets how many entries of the symbol arrays are used. abArrSuccess carries a flag
    ''' for each symbol, next to the single Boolean returned for the whole call.
    ''' </summary>
    Function GetQuote(ByVal nNumSymbols As Short, ByRef asArrOTSymbol() As String, ByRef asArrOTExchange() As String, ByRef anArrOTSymbolType() As enuSymbolType, ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    ReadOnly Property Connected() As Boolean

    ReadOnly Property VendorName() As String

    ReadOnly Property QuotesSeperate() As Boolean

    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
End Interface
