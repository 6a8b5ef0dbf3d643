Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
' This interface defines the methods OneTick Charts follow. OneTick calls on this interface to 
' access methods relating to Data Processing
<GuidAttribute("F55357B8-84F4-438C-809D-653E39C64D94")> _
Public Interface INSDP

    ' Method to retrieve the DP's period
    ReadOnly Property Period() As IPeriod

    ' Methods to retrieve arrays relating to price data 
    ReadOnly Property ArrOpen() As Single()
    ''' <summary>
    ''' The array properties and the per-record properties below share the same lRec indexing.
    ''' </summary>
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()

    ' Methods to retrieve indivudal members relating to price data
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' Brackets are needed because Date is a Visual Basic keyword.
    ''' </summary>
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ReadOnly Property CloseDate(ByVal lRec As Integer) As Date

    ''' <summary>
    ''' ATR takes no period count. ATREx adds lPeriods.
    ''' </summary>
    ReadOnly Property ATR(ByVal lRec As Integer) As Single
    ' Extended ATR method. Allows for the calculation of an ATR using an arbitrary number of periods
    ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single

    ' Method to return a DP based on the enuDPConfirmation enumeration
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP


    'Extended methos
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
            ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP

    ' For views compatibility

    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
            ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP


    ' FindRecord Functions
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    ''' <summary>
    ''' FindRecordByDate matches the Date values, while this matches CloseDate, so the two can
    ''' return different records.
    ''' </summary>
    Function FindRecordByCloseDate(ByVal dDate As Date) As Integer


    ' Methods to retrieve arrays relating to price data 

    ReadOnly Property ArrOpenInt() As Single()


    ' Methods to retrieve indivudal members relating to price data
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single


    'Add Option Data Object to the DP
    '
    Property OptionData() As IOptionable
    ''' <summary>
    ''' SupportsOptions sits beside the OptionData property.
    ''' </summary>
    ReadOnly Property SupportsOptions() As Boolean

    ' Access to trade dates and times per periocidity 
    ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

End Interface
