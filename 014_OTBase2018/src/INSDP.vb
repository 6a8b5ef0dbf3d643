' Gives read-only access to one price series and its IPeriod. It offers whole arrays of open,
' high, low, close, volume, date and open interest, plus per-record accessors and ATR values.
' GetDP, GetDPEx and GetDPExEx obtain other series, the last with a flag about keeping a
' reference. FindRecordByDate and FindRecordByCloseDate map a date to a record index.
Imports System.Runtime.InteropServices

<Guid("94361264-5B8D-4877-A55D-90F0752500FD")> _
Public Interface INSDP

    ReadOnly Property Period() As IPeriod

    '### Any changes made to the order of these functions must be made in
    '### VB6 class INSDP as well.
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
    ReadOnly Property CloseDate(ByVal lRec As Integer) As Date
    ''' <summary>
    ''' ATR takes only a record, while ATREx also takes the lookback as lPeriods.
    ''' </summary>
    ReadOnly Property ATR(ByVal lRec As Integer) As Single
    ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single
    ''' <summary>
    ''' GetDP takes no symbol key, only a confirmation type and timeframe, while GetDPEx adds the
    ''' full symbol key.
    ''' </summary>
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByCloseDate(ByVal dDate As Date) As Integer
    ReadOnly Property ArrOpenInt() As Single()
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
    Property OptionData() As IOptionable
    ReadOnly Property SupportsOptions As Boolean
    ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

End Interface
