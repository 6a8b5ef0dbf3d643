Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' Record count, right date and auto scale are split into a Get function and a Set method because
''' each setter also takes an sSource string, which a plain property setter cannot carry.
''' </summary>
<Guid("57FB1E8B-D29F-4167-B1DE-4824D3E7DBCE")> Public Interface INSChart
    ''' True number (not the cheater number) of periods available.
    Function GetNumRec() As Integer
    Sub SetNumRec(ByVal nNumRec As Integer, ByVal sSource As String)

    ''' Right or last record (also known as left date) on a regular chart. If a periodicity
    '''   is monthly and a year ago the chart was put to its very last position then it would
    '''   scroll to the right most bar. 19xx January 01 would be the bar's leftdate.
    ''' Rightdate - or Last record (also known as left date) on a regular chart.
    '''   The chart must be on the very left space of the screen.
    '''   Keep the left date if it exists.
    '''   The new left date or rightdate can be modified after setting the rightdate.
    ''' In cases linked instances between CIOTChart and CSIGraph Using Last Rec always for swing trading method
    '''   When CNSDPBase centers on one bar, RightDate can not be measured with shortdate property
    ''' Rightdate - or Last record (also known as left date) on a regular chart.
    '''   The chart must be on the very left space of the screen.
    '''   Keep the left date if it exists.
    '''   The new left date or rightdate can be modified after setting the rightdate.
    ''' In cases linked instances between CIOTChart and CSIGraph Using Last Rec always for swing trading method
    '''   When CNSDPBase centers on one bar, RightDate can not be measured with shortdate property
    Function GetRightDate() As Date
    Sub SetRightDate(ByVal dRightDate As Date, ByVal sSource As String)

    ''' Backtesting left and right date
    Property BTStartDate() As Date
    Property BTEndDate() As Date

    ''' Object of the currently displayed DP object.
    ReadOnly Property DP() As IOTDP

    ''' Retrieves a modified DP object with a different periodicity compression.
    '''   Can not be called when one of the three DPs is not empty; this generates
    '''   a system error message, the routine then quit. A container that allows
    '''   the user to change periodicity without having to represent three graphs
    '''   on the screen at the same time. When the periodicity changes, a new DP
    '''   in a different (periodicity + compression\) format is reinitiated with 
    '''   only one bar that is actually the original bar but will grow with the 
    '''   passage of time.
    ''' </summary>
    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

    ''' Forces the DPEx object to recalculate the DP object. This is typically called when the Data to be displayed gets updated but does not require fast display.
    ''' This method is used to force DPEx object to recalculate its DP object based on daily data. It saves processing time 
    '''   if the call is done only when required.  When new data comes in (in the
    '''   case that no bar has been added into the DP at the original periodicity
    '''   but only the last bar updated), no need to recalculate the periodicity 
    '''   since RT system should recalculate the value of the DP object if used
    '''   but we still need to know that new data has been entered. Set this flag
    '''   manually in the case where formulas change say after dataset initialization
    '''   or data preparation.
    Sub SetDirty(ByVal sReason As String)

    ''' Change the periodicity of the current graph by re-daying changes. The new DP must exist and is retrieved using function DPEx()
    '''
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ''' Set the menu event for right click
    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)

    ''' Used to force an external object to set the autoscale based on compression ratio when set to true.
    '''   Passing true turns on autoscaling.
    '''   The sSource variable is not used. It is only throwback from a previous version using full zone manager.
    Sub SetAutoScale(ByVal bAutoScale As Boolean, ByVal sSource As String)
    Function GetAutoScale() As Boolean

    ''' Property accessors used to show the pad lock on the top screen. Set it false to hide the menu.
    Property AutoScaleLockVisible() As Boolean

    ''' CIOTGraphs Template to save reference without linking CIOTGraph any to CIOTGraphs OCX.
    Property Template() As Object

    ReadOnly Property ChartHandle() As Integer

#Region "Shortcut Topbar/Sidebar accessors"
    Property ExpandedTop() As Boolean
    Property ExpandedSide() As Boolean
    Property SelectedTab() As Integer
#End Region
End Interface
