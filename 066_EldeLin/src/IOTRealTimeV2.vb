' Describes a real-time vendor connection. Initialize supplies the host and credentials, and
' OpenSymbol returns an Int32 handle that RequestData, RequestFields, IsDataDelayed and
' CloseSymbol take. Advise registers an IOTRealTimeClient for the event kinds in lAdvEventMask and
' returns a cookie that Unadvise takes.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
<Guid("4E506D7E-FE35-44D2-BA53-57DCBD620C5D")> _
Public Interface IOTRealTimeV2
    ReadOnly Property VendorName() As String

    ''' <summary>
    ''' This is a default indexed property, so connection(service) reports the state of one
    ''' enuService.
    ''' </summary>
    Default ReadOnly Property Connected(ByVal nService As enuService) As Boolean

    Sub Initialize(ByVal sHost As String, ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short)

    Sub Terminate()

    Function OpenSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUsePrePostMarketData As Boolean) As Int32

    Function RequestData(ByVal lSymbolHandle As Int32, ByVal dStartDatetime As Date, ByVal dEndDateTime As Date, ByVal nNumRecs As Int32, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nDownloadCompression As Short, ByVal bDownloadPrePostMarketData As Boolean) As Boolean

    ''' <summary>
    ''' It is an indexed read-write Int32 kept for each symbol handle.
    ''' </summary>
    Property RequestFields(ByVal lSymbolHandle As Int32) As Int32

    Sub CloseSymbol(ByVal lSymbolHandle As Int32)

    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

    ''' <summary>
    ''' oRTClient is ByRef, so the implementation could replace the caller's reference.
    ''' </summary>
    Function Advise(ByRef oRTClient As IOTRealTimeClient, ByVal lAdvEventMask As Int32) As Int32

    Sub Unadvise(ByVal lCookie As Int32)
    ReadOnly Property EnableFastNotify() As Boolean
    Function IsDataDelayed(ByVal lSymbolHandle As Int32) As Boolean
End Interface
