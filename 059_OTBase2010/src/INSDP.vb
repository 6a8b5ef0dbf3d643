Imports System.Runtime.InteropServices

<Guid("A995D53E-F62D-42B8-9437-18CDA46D2D80")> _
Public Interface INSDP

#Region " Properties "

    'Arrays
    ReadOnly Property ArrOpen() As Single()
    ''' <summary>
    ''' The arrays hold one element per record. There is no per-record Open property, so open prices
    ''' are read from ArrOpen.
    ''' </summary>
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()
    ReadOnly Property ArrOpenInt() As Single()

    'Records
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' Date is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ReadOnly Property ATR(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' ATREx takes an explicit period count, while ATR takes none.
    ''' </summary>
    ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single

#End Region

#Region " Methods "

    'DP in the same Periodicity, Compression but of a different type
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP

    'DP in the different Periodicity and Compression and of a different type
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP

    'Return the Record number as determined by a Date
    Function FindRecordByDate(ByVal dDate As Date) As Integer

    'Custom data for options
    Property OptionData() As IOptionable

    'Supports options
    ReadOnly Property SupportsOptions() As Boolean

#End Region

End Interface
