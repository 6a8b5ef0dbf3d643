' Declares a data-series interface and a bar notification callback. INSDP exposes high, low,
' close, volume, date and open-interest values both as whole arrays and per record, while open
' values come only as the ArrOpen array. It also offers ATR per record with an optional period
' count and record lookups by date or close date. Other INSDP series are available by confirmation
' type, or by symbol key with periodicity and compression.
Imports OpenTick
#Region " Interfaces "
<System.Runtime.InteropServices.Guid("E95CB161-C24D-4257-B12E-C26F2F3FCE61")> _
Public Interface INSDP
    ' Properties 
    ReadOnly Property Period() As IPeriod
    Readonly Property ArrOpen() As Single()
    Readonly Property ArrHigh() As Single()
    Readonly Property ArrLow() As Single()
    Readonly Property ArrClose() As Single()
    Readonly Property ArrVolume() As Single()
    Readonly Property ArrDate() As Date()

    Readonly Property High(ByVal lRec As Integer) As Single
    Readonly Property Low(ByVal lRec As Integer) As Single
    Readonly Property Close(ByVal lRec As Integer) As Single
    Readonly Property Volume(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' The name is bracketed because Date is a Visual Basic keyword.
    ''' </summary>
    Readonly Property [Date](ByVal lRec As Integer) As Date
    ''' <summary>
    ''' CloseDate and FindRecordByCloseDate form a second date lookup beside Date and
    ''' FindRecordByDate.
    ''' </summary>
    Readonly Property CloseDate(ByVal lRec As Integer) As Date
    Readonly Property ATR(ByVal lRec As Integer) As Single
    Readonly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single

    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    ''' <summary>
    ''' Takes the same arguments as GetDPEx, plus bKeepReference.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByCloseDate(ByVal dDate As Date) As Integer

    Readonly Property ArrOpenInt() As Single()
    Readonly Property OpenInt(ByVal lRec As Integer) As Single
    Property OptionData() As IOptionable
    ReadOnly Property SupportsOptions() As Boolean
    ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
End Interface


<System.Runtime.InteropServices.Guid("7E0CA4E7-30E4-41F6-A9DD-D97F03AC47CA")> _
Public Interface INSDataNotify
    ReadOnly Property Name() As String
    ''' <summary>
    ''' Unlike the other symbol-keyed calls here, NotifyBars receives no symbol type.
    ''' </summary>
    Sub NotifyBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
#End Region
