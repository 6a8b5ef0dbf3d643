Imports System.Runtime.InteropServices

''' <summary>
''' Interface Wrapper for the NS Data Provider Object,
''' </summary>

<GuidAttribute("C1CE4434-7723-4F69-ADCD-AD71CEC9630B")> _
Public Interface INSDP
    'Ease of use only. You can get to this through Data!
    ReadOnly Property Period() As IPeriod

    'Start NS Arrays, Record 0 is current
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()

    ''' <summary>
    ''' Scalar accessors for one record, using the same record numbering as the arrays above.
    ''' </summary>
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ReadOnly Property CloseDate(ByVal lRec As Integer) As Date
    ReadOnly Property ATR(ByVal lRec As Integer) As Single 'Uses Fibonacci ATREX(lRec, 5)
    ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single 'ATR calculated as Avg(TR)
    'End NS Arrays

    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    ''' <summary>
    ''' Fetches data for another security given its four-part key and timeframe.
    ''' </summary>
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
    ''' <summary>
    ''' Same as GetDPEx plus bKeepReference.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP

    ''' <summary>
    ''' Matches the bar's date, while FindRecordByCloseDate matches its close date. Use the one that
    ''' fits the date you hold.
    ''' </summary>
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByCloseDate(ByVal dDate As Date) As Integer


    ' Opening Interest
    ReadOnly Property ArrOpenInt() As Single()
    ''' <summary>
    ''' OpenInt reads one record from ArrOpenInt.
    ''' </summary>
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single

    ''' <summary>
    ''' Check SupportsOptions before relying on OptionData.
    ''' </summary>
    Property OptionData() As IOptionable
    ReadOnly Property SupportsOptions() As Boolean

    ' latest TREND data for the time period of the DP
    ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
End Interface
