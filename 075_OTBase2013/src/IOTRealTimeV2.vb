' Declares a real-time data vendor. Initialize and Terminate bracket the session. OpenSymbol
' returns an Integer handle that RequestData, RequestFields and CloseSymbol take. Advise registers
' an IOTRealTimeClient for events and returns an Integer that Unadvise takes.
Imports System
Imports System.Runtime.InteropServices

<Guid("4F9CBDA4-A9B7-4D48-8E42-1FD182D24A87")> Public Interface IOTRealTimeV2
    ReadOnly Property VendorName() As String
    ''' <summary>
    ''' Default property, so for an IOTRealTimeV2 r the expression r(nService) reads Connected.
    ''' </summary>
    Default ReadOnly Property Connected(ByVal nService As enuService) As Boolean

    Sub Initialize(ByVal sHost As String, ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short)
    Sub Terminate()

    Function OpenSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUsePrePostMarketData As Boolean) As Integer

    ''' <summary>
    ''' Takes both a date range and nNumRecs, plus a download compression that is separate from
    ''' nCompression.
    ''' </summary>
    Function RequestData(ByVal lSymbolHandle As Integer, ByVal dStartDatetime As DateTime, ByVal dEndDateTime As DateTime, ByVal nNumRecs As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nDownloadCompression As Short, ByVal bDownloadPrePostMarketData As Boolean) As Boolean
    Property RequestFields(ByVal lSymbolHandle As Integer) As Integer
    Sub CloseSymbol(ByVal lSymbolHandle As Integer)

    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

    Function Advise(ByRef oRTClient As IOTRealTimeClient, ByVal lAdvEventMask As Integer) As Integer
    Sub Unadvise(ByVal lCookie As Integer)

    ReadOnly Property EnableFastNotify() As Boolean
End Interface
