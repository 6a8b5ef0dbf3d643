' Per-instrument price series for one period. It offers whole arrays (open, high, low, close,
' volume, date, open interest) and per-record lookups by an Integer lRec index. Record indices
' come from FindRecordByDate and FindRecordByCloseDate. GetDP, GetDPEx and GetDPExEx return
' further INSDP objects for other periodicities or other instruments, so calls can be chained.
' Option data hangs off OptionData, with SupportsOptions as a read-only flag.
Imports System.Runtime.InteropServices

''--------------------------------------------------------------------------------------------------
'' DP INTERFACE
''--------------------------------------------------------------------------------------------------
<Guid("1CFF04F1-86A1-4BB6-9882-E7A798B40AFC")> _
Public Interface INSDP

#Region "Properties & Methods"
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
	ReadOnly Property CloseDate(ByVal lRec As Integer) As Date
	ReadOnly Property ATR(ByVal lRec As Integer) As Single
	''' <summary>
	''' ATR takes only a record. ATREx also takes the number of periods lPeriods.
	''' </summary>
	ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single

	''' <summary>
	''' Each variant adds parameters. GetDP picks a confirmation type plus timeframe, GetDPEx names
	''' a different instrument, and GetDPExEx also takes bKeepReference.
	''' </summary>
	Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
	Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
	Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP

	''' <summary>
	''' Returns an Integer, the same type as the lRec arguments of the per-record properties above.
	''' The second function matches on close date instead.
	''' </summary>
	Function FindRecordByDate(ByVal dDate As Date) As Integer
	Function FindRecordByCloseDate(ByVal dDate As Date) As Integer

	'' OPEN INTEREST
	ReadOnly Property ArrOpenInt() As Single()
	ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
  Property OptionData() As IOptionable
  ReadOnly Property SupportsOptions() As Boolean

#End Region

  ''' <summary>
  ''' Lives outside the Properties &amp; Methods region but is part of the same interface. It is
  ''' keyed by periodicity and compression, like GetDP.
  ''' </summary>
  ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

End Interface
