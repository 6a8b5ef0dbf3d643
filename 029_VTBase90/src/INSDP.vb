' Supplies price data: whole open, high, low, close, volume, date and open-interest arrays,
' per-record accessors, ATR values, and record lookups by bar date or close date. GetDP, GetDPEx
' and GetDPExEx return other providers; the latter two accept any symbol, periodicity and
' compression, and GetDPExEx adds a bKeepReference flag. No Option lines appear, so the project
' defaults for Strict and Explicit apply.
Imports System.Runtime.InteropServices

<Guid("23B07CA2-63CB-4308-A98A-40D1E706CE8C")> _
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
	''' <summary>
	''' Date is a VB keyword, so the property name is bracketed in the declaration.
	''' </summary>
	ReadOnly Property [Date](ByVal lRec As Integer) As Date
	ReadOnly Property CloseDate(ByVal lRec As Integer) As Date
	ReadOnly Property ATR(ByVal lRec As Integer) As Single
	''' <summary>
	''' ATREx adds an explicit period count where ATR takes only the record.
	''' </summary>
	ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single
	Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
	Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
	Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP
	Function FindRecordByDate(ByVal dDate As Date) As Integer
	Function FindRecordByCloseDate(ByVal dDate As Date) As Integer
	ReadOnly Property ArrOpenInt() As Single()
	ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
	Property OptionData() As IOptionable
	ReadOnly Property SupportsOptions() As Boolean
	ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
End Interface
