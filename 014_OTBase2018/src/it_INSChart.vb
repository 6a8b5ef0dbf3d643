' Defines the chart contract and its right-click callback. INSChart exposes record count, right
' date, autoscale, BT date range and panel layout. The setters for count, right date and autoscale
' take an sSource string. DP and the DPEx indexer hand out price series. INSChartMenuEvents is
' registered through SetMenuEvent and receives RightClick with the menu kind and position.
Imports System.Runtime.InteropServices

<Guid("66E4DA72-B013-45BA-B313-C5D79D1F38A8")> _
Public Interface INSChart

    ''' <summary>
    ''' Get/Set method pairs let each setter carry the extra sSource argument.
    ''' </summary>
    Function GetNumRec() As Integer
    Sub SetNumRec(ByVal nNumRec As Integer, ByVal sSource As String)
    Function GetRightDate() As Date
    Sub SetRightDate(ByVal dRightDate As Date, ByVal sSource As String)
    Property BTStartDate() As Date
    Property BTEndDate() As Date
    ReadOnly Property DP() As IOTDP
    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Sub SetDirty(ByVal sReason As String)
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)
    Sub SetAutoScale(ByVal bAutoScale As Boolean, ByVal sSource As String)
    Function GetAutoScale() As Boolean
    Property AutoScaleLockVisible() As Boolean
    Property Template() As Object
    ReadOnly Property ChartHandle() As Integer

    Property ExpandedTop() As Boolean
    Property ExpandedSide() As Boolean
    Property SelectedTab() As Integer

End Interface

<Guid("85C6F121-19FD-403D-AFC5-F8CABF214174")> _
Public Interface INSChartMenuEvents

    '### Any changes made to this enum need to be made also in the enumeration in VB6 of NSChart
    '### class enumeration
    <Guid("34463062-ED86-4BAA-9937-482BED0C7AF2")> _
    Enum enuChartRightClick As Integer
        ''' <summary>
        ''' Members number from 0 in declaration order, from enuChartRightClickMain = 0 to
        ''' enuStopsRightClick = 8, so inserting one shifts every later value.
        ''' </summary>
        enuChartRightClickMain
        enuChartRightClickTemplates
        enuChartRightClickTimeFrame
        enuChartRightClickLockLeftDate
        enuChartRightClickSymbol
        enuChartRightClickSynchronization
        enuChartRightClickAutoScale
        enuChevronRightClick
        enuStopsRightClick
    End Enum

    ''' <summary>
    ''' fX and fY give the click position as Single values.
    ''' </summary>
    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)

End Interface
