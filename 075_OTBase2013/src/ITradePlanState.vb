' Declares a snapshot of a trade plan's drawable state. It holds step records plus lists of orders
' and stops, added one at a time with an index, step, abbreviation, level and flags. Each added
' value is read back through a matching indexed read-only property. Scalar properties carry the
' period, entry price, direction, activity, edit mode and current step and condition.
Imports System.Runtime.InteropServices

''' <exclude />
<Guid("65773DDC-F5B4-4DBA-A95D-09FB084F05E6")> _
Public Interface ITradePlanState
    ''' <summary>
    ''' Step records are read back through StepRecs. NumSteps, NumOrders and NumStops are writable
    ''' properties, so the counts can be set apart from the Add calls.
    ''' </summary>
    Sub AddStepRecord(ByVal nRec As Integer)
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

    ''' <summary>
    ''' As the default indexer, state(i) returns OrderAbbrev(i).
    ''' </summary>
    Default ReadOnly Property OrderAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property OrderIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property OrderLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property OrderError(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StopAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property StopIndexes(ByVal nIndex As Integer) As Integer
    ''' <summary>
    ''' AddStop takes the level as Single while StopLevel returns Double, so a stop level read back
    ''' has at most Single precision if it is stored as passed.
    ''' </summary>
    ReadOnly Property StopLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property StopLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property PriceBased(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StepRecs(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderSteps(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopSteps(ByVal nIndex As Integer) As Integer
End Interface
