' Contract for a data vendor link. Initialize with user, password, timeout and retry counts, then
' Connect and Disconnect. In between, it requests history for one symbol or quotes for several.
Imports System.Runtime.InteropServices

<Guid("D16A0BD0-405F-4797-A72D-3D67264B265C")> Public Interface IOTDownload

    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)

    Function Connect() As Boolean

    Sub Disconnect()
    ''' <summary>
    ''' nNumRecs is a ByRef Short, so the record count it carries cannot exceed 32,767.
    ''' </summary>
    Function GetHistory(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType, _
                          ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, _
                          ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, _
                          ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, _
                          ByRef afArrOpenInt() As Single) As Boolean

    ''' <summary>
    ''' abArrSuccess is an array beside the price arrays, separate from the call's single Boolean
    ''' result.
    ''' </summary>
    Function GetQuote(ByVal nNumSymbols As Short, ByRef asArrOTSymbol() As String, ByRef asArrOTExchange() As String, ByRef anArrOTSymbolType() As enuSymbolType, ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, _
              ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, _
              ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, _
              ByRef afArrOpenInt() As Single) As Boolean

    ReadOnly Property Connected() As Boolean

    ReadOnly Property VendorName() As String

    ReadOnly Property QuotesSeperate() As Boolean

    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String
End Interface
