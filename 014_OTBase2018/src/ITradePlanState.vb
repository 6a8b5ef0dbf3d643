' Declares an accumulator of what a trade plan shows for a data series. Step records, stops and
' orders are appended with Add methods and read back by index through parallel read-only indexed
' properties, alongside NumSteps, NumOrders and NumStops. Further properties hold the periodicity,
' the direction, the current step and condition, and mode flags.
Imports System.Runtime.InteropServices

<Guid("8D98C8C6-D565-4D42-B0F6-C0F8B4D4AD3C")> _
Public Interface ITradePlanState
    Sub AddStepRecord(ByVal nRec As Integer)
    ''' <summary>
    ''' These arguments line up with the StopIndexes, StopSteps, StopAbbrev, StopLevel, PriceBased
    ''' and StopLossType indexers. fStopLevel arrives as Single while StopLevel reads back as
    ''' Double.
    ''' </summary>
    Sub AddStop(ByVal nStopIndex As Integer, ByVal nStopStep As Integer, ByVal sStopAbbrev As String, ByVal fStopLevel As Single, ByVal bPriceBased As Boolean, ByVal bStopLossType As Boolean)
    ''' <summary>
    ''' These arguments line up with the OrderIndexes, OrderSteps, OrderAbbrev, OrderLevel,
    ''' OrderError and OrderLossType indexers.
    ''' </summary>
    Sub AddOrder(ByVal nOrderIndex As Integer, ByVal nOrderStep As Integer, ByVal sOrderAbbrev As String, ByVal dOrderLevel As Double, ByVal bOrderError As Boolean, ByVal bOrderLossType As Boolean)
    Sub Terminate()
    ''' <summary>
    ''' As the default property, OrderAbbrev lets callers write state(i) to get an order's
    ''' abbreviation.
    ''' </summary>
    Default ReadOnly Property OrderAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property OrderIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property OrderLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property OrderError(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StopAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property StopIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property StopLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property PriceBased(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StepRecs(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderSteps(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopSteps(ByVal nIndex As Integer) As Integer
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
End Interface
