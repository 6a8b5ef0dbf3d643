Imports System.Runtime.InteropServices

<GuidAttribute("A852AFED-36CF-4154-B70F-653DA9503682")> _
Public Interface INSChart

#Region "Properties"

    Property NumRec() As Integer 'Number of records (visible plus invisible) on right side
    'This is the most recent visible point, date and time! DP.Date(DP.LastRec) may or may not equal RightDate!!
    '   If  DP.LastRec = RightDate then chart is not scrolled to the right, last record is visible
    '   If  DP.LastRec <> RightDate then chart is scrolled or RightDate is somewhere in the future.
    Property RightDate() As Date
    ''' <summary>
    ''' BTStartDate and BTEndDate are separate settable dates. Nothing here orders one before the
    ''' other.
    ''' </summary>
    Property BTStartDate() As Date
    Property BTEndDate() As Date

    ReadOnly Property DP() As IOTDP
    ''' <summary>
    ''' This is the default member, so chart(nPeriodicity, nCompression) reaches data for another
    ''' timeframe without naming it.
    ''' </summary>
    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

#End Region

#Region "Methods"

    ''' <summary>
    ''' sReason travels with each dirty request.
    ''' </summary>
    Sub SetDirty(ByVal sReason As String)
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    '	nMenu corresponds to MenuEventOption list.
    '	fX, fY are on screen coordinates where menu is to be displayed, original on the screen. 
    ' -- Use NSUtility.ShowPopupMenu() to show popup menu at specified location
    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)

#End Region

#Region "Properties"

    'Automatically selects min/max of all data on the chart and scales accordingly
    Property AutoScale() As Boolean
    'Sets current scale and makes is semi-permanent, does not allow scaling out of
    '   range of selected levels or marker bar (chart AutoScaleLockVisible property)
    '   and automatic draw of Buy/Sell lines
    Property AutoScaleLockVisible() As Boolean
    ''' <summary>
    ''' Typed as Object, so members are bound late and errors show only at run time.
    ''' </summary>
    Property Template() As Object
    ''' <summary>
    ''' The handle is exposed as a 32-bit Integer.
    ''' </summary>
    ReadOnly Property ChartHandle() As Integer
    Property ExpandedTop() As Boolean
    Property ExpandedSide() As Boolean
    Property SelectedTab() As Integer

#End Region

End Interface
