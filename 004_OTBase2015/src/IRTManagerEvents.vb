' Declares the COM-visible callback contract for a real-time data manager. It covers connection
' events (logon, disconnect and connect) with error codes, status, user and error messages, and
' the seconds since the last update. It also delivers data as bar arrays, as field changes, or as
' server corrections for one symbol and period.
#If COMPILED Then
Imports OTInterfaces2015
#End If

Imports System
Imports System.Runtime.InteropServices

''' <exclude />
<Guid("835DBAD7-E835-4140-A56A-F504AE540072")> _
Public Interface IRTManagerEvents
	Sub OnLogon(ByVal nErrCode As enuErrorCode)
	Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
	Sub OnConnect()
	Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)
	Sub OnStatusMessage(ByVal sMessage As String)
	Sub OnUserMessage(ByVal sMessage As String)
	Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)
	Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer)
	''' <summary>
	''' Each bar is spread across parallel arrays at the same index (date, open, high, low, close,
	''' volume, open interest). nNumRecs is passed beside the arrays rather than taken from their
	''' length.
	''' </summary>
	Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime As Date(), ByVal afOpen As Single(), ByVal afHigh As Single(), ByVal afLow As Single(), ByVal afClose As Single(), ByVal afVolume As Single(), ByVal afOpenInt As Single(), ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
	''' <summary>
	''' anFields and avValues are paired by index: avValues(i) is the new value of field
	''' anFields(i). Values are Object, so each field can carry its own type.
	''' </summary>
	Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields As enuField(), ByVal avValues As Object(), ByVal bCorrection As Boolean)
	''' <summary>
	''' Passes a count and an array of t_RTFieldChange records, instead of the two parallel arrays
	''' that OnFieldChange uses.
	''' </summary>
	Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges As t_RTFieldChange())
	Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
