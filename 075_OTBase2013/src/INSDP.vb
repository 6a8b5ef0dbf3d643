' Price-series contract: whole arrays of open, high, low, close, volume, date and open interest,
' per-record accessors, ATR values, and lookups from a date to a record. The GetDP methods return
' other series as INSDP, either for another timeframe or for another symbol identified by four
' keys.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("2010DC30-A1DA-40EA-9B54-633A6D3DB445")> _
Public Interface INSDP

    ReadOnly Property Period() As IPeriod

    ''' <summary>
    ''' These properties return whole arrays, while High, Low and the others return one element. The
    ''' per-record accessors take a record index lRec.
    ''' </summary>
    ReadOnly Property ArrOpen() As Single()

    ReadOnly Property ArrHigh() As Single()

    ReadOnly Property ArrLow() As Single()

    ReadOnly Property ArrClose() As Single()

    ReadOnly Property ArrVolume() As Single()

    ReadOnly Property ArrDate() As DateTime()
    ReadOnly Property High(ByVal lRec As Integer) As Single

    ReadOnly Property Low(ByVal lRec As Integer) As Single

    ReadOnly Property Close(ByVal lRec As Integer) As Single

    ReadOnly Property Volume(ByVal lRec As Integer) As Single

    ''' <summary>
    ''' Date is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    ReadOnly Property [Date](ByVal lRec As Integer) As DateTime
    ReadOnly Property CloseDate(ByVal lRec As Integer) As DateTime

    ''' <summary>
    ''' ATR takes only a record. ATREx also takes a period count.
    ''' </summary>
    ReadOnly Property ATR(ByVal lRec As Integer) As Single

    'added this overload for APO's CSxATR
    ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single

    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP

    'New 2008
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP

    ' Virtual for new data line
    'Method for 5.11
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    ''' <summary>
    ''' Both lookups return an Integer record index, one matching on Date and the other on
    ''' CloseDate.
    ''' </summary>
    Function FindRecordByCloseDate(ByVal dDate As Date) As Integer

    ReadOnly Property ArrOpenInt() As Single()
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single

    '8.0 - to populate when dp requires options data
    Property OptionData() As OTBase2013.IOptionable

    ''' <summary>
    ''' SupportsOptions is read-only beside the writable OptionData, so a caller can check it before
    ''' using options data.
    ''' </summary>
    ReadOnly Property SupportsOptions() As Boolean

    'New 2019
    ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

End Interface
