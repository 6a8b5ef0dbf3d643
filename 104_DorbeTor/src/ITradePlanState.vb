' A snapshot of a trade plan's state: scalars for periodicity, direction, counts and the current
' step and condition, plus indexed read-only lists of orders, stops and step records. Entries are
' added one at a time through AddOrder, AddStop and AddStepRecord, each spreading its arguments
' across several parallel indexed properties. NumOrders and NumStops are settable properties
' beside those lists.
Imports System.Runtime.InteropServices

<Guid("3B2571DE-EA7D-4307-9B33-DFFDFE66A2BE")> _
Public Interface ITradePlanState
#Region "Properties"
    Property Periodicity As enuPeriodicity
    Property Compression As Short
    Property LastEntryPrice As Double
    Property LastOrderAbbrev As String
    Property InitialError As Boolean
    Property NumSteps As Integer
    Property NumOrders As Integer
    Property NumStops As Integer
    Property IsLong As Boolean
    Property Active As Boolean
    Property Exists As Boolean
    Property EditMode As Boolean

    ''' <summary>
    ''' CurrentStep and CurrentCondition together locate the plan's position within its steps.
    ''' </summary>
    Property CurrentStep As Integer
    Property CurrentCondition As Integer
#End Region

    ''' <summary>
    ''' OrderAbbrev is the default property, so state(i) reads the i-th order abbreviation.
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

    ''' <summary>
    ''' StepRecs holds the records added by AddStepRecord; OrderSteps and StopSteps give the step
    ''' each order or stop belongs to.
    ''' </summary>
    ReadOnly Property StepRecs(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderSteps(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopSteps(ByVal nIndex As Integer) As Integer

    Sub AddStepRecord(ByVal nRec As Integer)
    ''' <summary>
    ''' AddStop takes its level as Single while StopLevel reads back a Double; AddOrder takes Double
    ''' directly.
    ''' </summary>
    Sub AddStop(ByVal nStopIndex As Integer, ByVal nStopStep As Integer, ByVal sStopAbbrev As String, ByVal fStopLevel As Single, ByVal bPriceBased As Boolean, ByVal bStopLossType As Boolean)
    Sub AddOrder(ByVal nOrderIndex As Integer, ByVal nOrderStep As Integer, ByVal sOrderAbbrev As String, ByVal dOrderLevel As Double, ByVal bOrderError As Boolean, ByVal bOrderLossType As Boolean)
    Sub Terminate()
End Interface
