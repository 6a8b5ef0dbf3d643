' Declares a record of a trade plan's state made of per-step records and parallel lists of stops
' and orders, filled one entry at a time by AddStepRecord, AddStop and AddOrder. The indexed
' read-only properties read those entries back by position. NumSteps, NumOrders and NumStops are
' separate settable properties, and the interface adds timeframe, direction, mode and current
' position fields.
Imports System.Runtime.InteropServices

<Guid("437B822C-F2F8-4F9D-8506-2E1BEBC6D233")>
Public Interface ITradePlanState

    'Add a Steps and Record
    Sub AddStepRecord(ByVal nRec As Integer)

    ''' <summary>
    ''' Each argument has an indexed read-back: StopIndexes, StopSteps, StopAbbrev, StopLevel,
    ''' PriceBased and StopLossType; fStopLevel goes in as a Single but StopLevel returns a Double.
    ''' </summary>
    Sub AddStop(ByVal nStopIndex As Integer, ByVal nStopStep As Integer, ByVal sStopAbbrev As String, ByVal fStopLevel As Single, ByVal bPriceBased As Boolean, ByVal bStopLossType As Boolean)

    ''' <summary>
    ''' The arguments come back through OrderIndexes, OrderSteps, OrderAbbrev, OrderLevel,
    ''' OrderError and OrderLossType.
    ''' </summary>
    Sub AddOrder(ByVal nOrderIndex As Integer, ByVal nOrderStep As Integer, ByVal sOrderAbbrev As String, ByVal dOrderLevel As Double, ByVal bOrderError As Boolean, ByVal bOrderLossType As Boolean)

    Sub Terminate()

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property LastEntryPrice() As Double
    Property LastOrderAbbrev() As String
    Property InitialError() As Boolean

    ''' <summary>
    ''' These counts are settable properties in their own right, separate from the Add methods.
    ''' </summary>
    Property NumSteps() As Integer
    Property NumOrders() As Integer
    Property NumStops() As Integer

    Property IsLong() As Boolean
    Property Active() As Boolean
    Property Exists() As Boolean
    Property EditMode() As Boolean
    ''' <summary>
    ''' CurrentStep and CurrentCondition are plain Integers, with no link in this interface to
    ''' StepRecs.
    ''' </summary>
    Property CurrentStep() As Integer
    Property CurrentCondition() As Integer


    'order properties
    ReadOnly Property OrderIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property OrderLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property OrderError(ByVal nIndex As Integer) As Boolean
    ''' <summary>
    ''' OrderAbbrev is the Default property, so state(i) returns the abbreviation of order i.
    ''' </summary>
    Default ReadOnly Property OrderAbbrev(ByVal nIndex As Integer) As String

    'stops propertites
    ReadOnly Property StopAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property StopIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property StopLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property PriceBased(ByVal nIndex As Integer) As Boolean

    'given an index to step and condition get record
    ReadOnly Property StepRecs(ByVal nIndex As Integer) As Integer
    ''' <summary>
    ''' OrderSteps and StopSteps give the step of entry i, matching the nOrderStep and nStopStep
    ''' arguments of AddOrder and AddStop.
    ''' </summary>
    ReadOnly Property OrderSteps(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopSteps(ByVal nIndex As Integer) As Integer

End Interface
