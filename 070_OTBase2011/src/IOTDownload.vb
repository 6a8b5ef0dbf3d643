' Declares a download vendor adapter. Initialize supplies credentials, a timeout and two retry
' counts, and Connect and Disconnect bracket the session. GetHistory fills one symbol's bars over
' a date range, while GetQuote fills one quote per symbol for a whole list at a given date.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("B2F83E20-79F9-4247-9BF2-F30816CE3C4A")> _
Public Interface IOTDownload
    Sub Initialize( _
                ByVal sUser As String, _
                ByVal sPassword As String, _
                ByVal nTimeOut As Short, _
                ByVal nReTries As Short, _
                ByVal nLoginRetries As Short)
    Function Connect() As Boolean
    Sub Disconnect()
    ''' <summary>
    ''' nNumRecs is a ByRef Short, so any record count passed through it must fit in 32,767; the
    ''' date, OHLC, volume and open interest arrays are parallel.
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
                        ByRef afArrOpenInt() As Single) _
                        As Boolean


    ''' <summary>
    ''' Symbol, exchange and type inputs and the success and price outputs are parallel arrays over
    ''' nNumSymbols entries, next to a single Boolean result for the call.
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
                        ByRef afArrOpenInt() As Single) _
                        As Boolean

    'Properties
    ReadOnly Property Connected() As Boolean
    ReadOnly Property VendorName() As String

    ' If Quotes are retrieved one by one ADO vendor
    ReadOnly Property QuotesSeperate() As Boolean
    ''' <summary>
    ''' Maps an OT symbol, exchange and type to the vendor's own symbol string.
    ''' </summary>
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface
