' Declares a snapshot of one trade plan's state: step records, and order and stop entries added
' one call at a time. It also holds direction, activity, edit mode, the current step and
' condition, and chart periodicity.
Imports System.Runtime.InteropServices

<Guid("ACBDA479-209D-4D9E-B6E2-C003E6B3DE48")> Public Interface ITradePlanState

	Sub AddStepRecord(ByVal nRec As Integer)

	''' <summary>
	''' The indexed properties below are parallel, so StopLevel(i), StopAbbrev(i), StopSteps(i) and
	''' StopIndexes(i) describe the same stop. The order properties work the same way for orders.
	''' </summary>
	Sub AddStop(ByVal nStopIndex As Integer, ByVal nStopStep As Integer, ByVal sStopAbbrev As String, ByVal fStopLevel As Single, ByVal bPriceBased As Boolean, ByVal bStopLossType As Boolean)
	Sub AddOrder(ByVal nOrderIndex As Integer, ByVal nOrderStep As Integer, ByVal sOrderAbbrev As String, ByVal dOrderLevel As Double, ByVal bOrderError As Boolean, ByVal bOrderLossType As Boolean)
	Sub Terminate()

	Property Periodicity() As enuPeriodicity
	Property Compression() As Short
	Property LastEntryPrice() As Double
	Property LastOrderAbbrev() As String
	Property InitialError() As Boolean
	Property NumSteps() As Integer
	Property NumOrders() As Integer
	Property NumStops() As Integer
	Property IsLong() As Boolean
	Property Active() As Boolean
	Property Exists() As Boolean
	Property EditMode() As Boolean
	Property CurrentStep() As Integer
	Property CurrentCondition() As Integer

	ReadOnly Property StepRecs(ByVal nIndex As Integer) As Integer	  'record numbers for each step
	ReadOnly Property OrderSteps(ByVal nIndex As Integer) As Integer
	ReadOnly Property OrderIndexes(ByVal nIndex As Integer) As Integer
	ReadOnly Property OrderLevel(ByVal nIndex As Integer) As Double
	ReadOnly Property OrderLossType(ByVal nIndex As Integer) As Boolean
	ReadOnly Property OrderError(ByVal nIndex As Integer) As Boolean
	''' <summary>
	''' As the default property, state(i) returns OrderAbbrev(i).
	''' </summary>
	Default ReadOnly Property OrderAbbrev(ByVal nIndex As Integer) As String
	ReadOnly Property StopSteps(ByVal nIndex As Integer) As Integer
	ReadOnly Property StopAbbrev(ByVal nIndex As Integer) As String
	ReadOnly Property StopIndexes(ByVal nIndex As Integer) As Integer
	ReadOnly Property StopLevel(ByVal nIndex As Integer) As Double
	ReadOnly Property StopLossType(ByVal nIndex As Integer) As Boolean
	ReadOnly Property PriceBased(ByVal nIndex As Integer) As Boolean

End Interface
