Imports System.Runtime.InteropServices

<Guid("34FE73D0-511D-47BF-BA35-59F8134D8D5B")> _
Public Interface INSDP

    ' ---------------------- Period object from DP -------------
    ReadOnly Property Period As IPeriod

    ' ----------------------------------------------------------
    '       Return all arrays (speed optimization)
    ' ----------------------------------------------------------
    ReadOnly Property ArrOpen() As Single()
    ''' <summary>
    ''' These return array references. Writing into one can change the provider's bar data unless
    ''' the implementation hands out a copy.
    ''' </summary>
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()

    ' ----------------------------------------------------------
    '                   Data methods
    ' ----------------------------------------------------------
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' Date is bracketed because it is a Visual Basic keyword. CloseDate is a separate per-record
    ''' value with its own search function below.
    ''' </summary>
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ReadOnly Property CloseDate(ByVal lRec As Integer) As Date
    ''' <summary>
    ''' ATR takes only a record. ATREx also takes the number of periods to average over.
    ''' </summary>
    ReadOnly Property ATR(ByVal lRec As Integer) As Single

    ' Non-DP base Average True Range
    ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single

    ' ----------------------------------------------------------
    '      Links to Current Chart DP (Fully Managed by CoreAPI)
    ' ----------------------------------------------------------
    Function GetDP(ByVal nType As enuDPConfirmation, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short) As INSDP

    ' ----------------------------------------------------------
    '               Links to any DP (managed by API client)
    ' ----------------------------------------------------------
    Function GetDPEx(ByVal sSymbol As String, _
                     ByVal sCountry As String, _
                     ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short) As INSDP

    ''' <summary>
    ''' GetDPExEx takes the same instrument and timeframe arguments as GetDPEx, plus the
    ''' bKeepReference flag.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, _
                       ByVal sCountry As String, _
                       ByVal sExchange As String, _
                       ByVal nSymbolType As enuSymbolType, _
                       ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short, _
                       ByVal bKeepReference As Boolean) As INSDP

    ''' <summary>
    ''' FindRecordByDate and FindRecordByCloseDate search different date series. Use the one that
    ''' matches the kind of date being compared.
    ''' </summary>
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByCloseDate(ByVal dDate As Date) As Integer

    ' -------------------- Open Interest --------------------------
    ReadOnly Property ArrOpenInt() As Single()
    ''' <summary>
    ''' Open interest has its own array and per-record reader, apart from the price arrays above.
    ''' </summary>
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single

    ' -------------------- Optionable interface -------------------
    Property OptionData As IOptionable
    ' Useful for performance - check to see if there is a C-pointer to OTC
    ' in the OTDP object underneath - otherwise, no point copying data or 
    ' asking OTC any questions.
    ReadOnly Property SupportsOptions As Boolean

    ' -------------------- Trade Period ---------------------------
    ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

    ' ----------------------------------------------------------
    '                 Done - End Of Interface
    ' ----------------------------------------------------------

    ReadOnly Property NumRec() As Integer
    ReadOnly Property Symbol() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property TickSize() As Double
    Property ProfitData() As IProfitData
End Interface
