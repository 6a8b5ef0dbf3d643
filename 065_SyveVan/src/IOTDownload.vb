' Declares the COM-visible contract for a data-vendor connection. Initialize takes credentials, a
' timeout and retry counts, and Connect and Disconnect open and close the session. GetHistory and
' GetQuote return prices through ByRef arrays.
Imports System.Runtime.InteropServices

'~~> GUID for the Interface -----> IOTDownload
<Guid("2C1A09D4-7471-4F89-9AEC-F5D7278C4829")> Public Interface IOTDownload

    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)
    Function Connect() As Boolean
    Sub Disconnect()
    ''' <summary>
    ''' nNumRecs is a ByRef Short, so the count it can report tops out at 32767. The arrays are
    ''' ByRef, so the implementation can resize them.
    ''' </summary>
    Function GetHistory(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    ''' <summary>
    ''' Works on nNumSymbols symbols at once; abArrSuccess comes back beside the overall Boolean
    ''' result.
    ''' </summary>
    Function GetQuote(ByVal nNumSymbols As Short, ByRef asArrOTSymbol() As String, ByRef asArrOTExchange() As String, ByRef anArrOTSymbolType() As enuSymbolType, ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    ReadOnly Property Connected() As Boolean
    ReadOnly Property VendorName() As String
    ReadOnly Property QuotesSeperate() As Boolean
    ''' <summary>
    ''' Maps a symbol, exchange and type to the vendor's own symbol string.
    ''' </summary>
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface
