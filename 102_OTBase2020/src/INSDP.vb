Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity.
''' </summary>
<Guid("1A401288-F7D2-4498-B0A9-E5ECC8DEEAAB")>
Public Interface INSDP


#Region "Properties"

    ReadOnly Property Period() As IPeriod

    ''' <summary>
    ''' Open has only this array accessor, with no per-record property like High or Low.
    ''' </summary>
    ReadOnly Property ArrOpen() As Single()

    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property ArrHigh() As Single()

    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property ArrLow() As Single()

    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property ArrClose() As Single()

    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property ArrVolume() As Single()

    ''' <summary>
    ''' Bracketed because Date is a Visual Basic keyword.
    ''' </summary>
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ReadOnly Property ArrDate() As Date()

    ''' <summary>
    ''' A separate per-record accessor from Date. FindRecordByCloseDate searches by this one.
    ''' </summary>
    ReadOnly Property CloseDate(ByVal lRec As Integer) As Date

    ReadOnly Property ATR(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' Takes the period count explicitly, unlike ATR.
    ''' </summary>
    ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single

    ''' <summary>
    ''' Selects by confirmation type as well as periodicity and compression.
    ''' </summary>
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP

    ''' <summary>
    ''' Retrieves the specific DP
    ''' </summary>
    ''' <param name="sSymbol">Symbol</param>
    ''' <param name="sCountry">Country</param>
    ''' <param name="sExchange">Exchange</param>
    ''' <param name="nSymbolType">Symbol Type</param>
    ''' <param name="nPeriodicity">Periodicity</param>
    ''' <param name="nCompression">Compression</param>
    ''' <returns>the DP object</returns>
    ''' <remarks></remarks>
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                     ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP

    ''' <summary>
    ''' Retrieves the specific DP and increments the reference without interacting with the data manager
    ''' </summary>
    ''' <param name="sSymbol">Symbol</param>
    ''' <param name="sCountry">Country</param>
    ''' <param name="sExchange">Exchange</param>
    ''' <param name="nSymbolType">Symbol Type</param>
    ''' <param name="nPeriodicity">Periodicity</param>
    ''' <param name="nCompression">Compression</param>
    ''' <returns>The DP object</returns>
    ''' <remarks></remarks>
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                     ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP

    ''' <summary>
    ''' Searches by bar date. Use FindRecordByCloseDate to search by close date.
    ''' </summary>
    Function FindRecordByDate(ByVal dDate As Date) As Integer

    ''' <summary>
    ''' Given a date, it returns the correct bar corresponding to that date. As opposed to FindRecordByDate, it searches the record by closedate instead than by date
    ''' </summary>
    ''' <param name="dDate">the specified date</param>
    ''' <returns>the bar corresponding to that date</returns>
    ''' <remarks></remarks>
    Function FindRecordByCloseDate(ByVal dDate As Date) As Integer

    ''' <summary>
    ''' Open interest has both an array and a per-record accessor.
    ''' </summary>
    ReadOnly Property ArrOpenInt() As Single()
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single

    ''' <summary>
    ''' Writable, unlike the price accessors.
    ''' </summary>
    Property OptionData() As IOptionable
    ''' <summary>
    ''' Returns true if DP objects has OptionData implementation. Synthetic data works. Native data from OTData certify true with the INST file defined in Symbology and Resources.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property SupportsOptions() As Boolean

    ''' <summary>
    ''' Indexed by periodicity and compression.
    ''' </summary>
    ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

#End Region

End Interface
