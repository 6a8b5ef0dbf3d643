' Declares a price series: open, high, low, close, volume, open interest and dates as whole arrays
' or per record, ATR with a default or given period count, and lookups from dates to record
' numbers. GetDP, GetDPEx and GetDPExEx return further series, either the same data at another
' periodicity and compression or another symbol. GetDPExEx also takes a keep-reference flag.
Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

<Guid("F11B99DF-F35B-435F-857D-4887DF8DB5DB")> _
Public Interface INSDP
    ReadOnly Property Period() As IPeriod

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
    ''' <summary>
    ''' Date and CloseDate are separate per-record dates, each with its own FindRecordByDate or
    ''' FindRecordByCloseDate lookup.
    ''' </summary>
    ReadOnly Property CloseDate(ByVal lRec As Integer) As Date
    ReadOnly Property ATR(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' ATREx takes the period count on each call, whereas ATR takes none.
    ''' </summary>
    ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
      ByVal nSymbolType As enuSymbolType, _
      ByVal nPeriodicity As enuPeriodicity, _
      ByVal nCompression As Short) As INSDP
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
      ByVal nSymbolType As enuSymbolType, _
      ByVal nPeriodicity As enuPeriodicity, _
      ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByCloseDate(ByVal dDate As Date) As Integer
    ReadOnly Property ArrOpenInt() As Single()
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
    Property OptionData() As IOptionable
    ReadOnly Property SupportsOptions() As Boolean
    ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

End Interface
