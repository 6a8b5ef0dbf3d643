' Declares a price data series with whole OHLC, volume, date and open interest arrays and
' per-record accessors including ATR. It also looks up other series, either by confirmation type
' or by symbol, periodicity and compression. FindRecordByDate maps a date to a record number.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("936F406D-C32F-4BEB-9DF8-798EE7CF3533")> _
Public Interface INSDP
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ReadOnly Property ATR(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' ATREx adds an explicit period count, where ATR takes only the record.
    ''' </summary>
    ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single

    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP

    ''' <summary>
    ''' Returns an Integer record number, the same index type that the per-record accessors take.
    ''' </summary>
    Function FindRecordByDate(ByVal dDate As Date) As Integer

    ReadOnly Property ArrOpenInt() As Single()
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single

    Property OptionData() As IOptionable
    ReadOnly Property SupportsOptions() As Boolean

    ''' <summary>
    ''' Its parameters carry no ByVal or ByRef, which in Visual Basic means ByVal.
    ''' </summary>
    Readonly Property TradePeriod(nPeriodicity as enuPeriodicity, nCompression as short) as INSTradePeriodPC
End Interface
