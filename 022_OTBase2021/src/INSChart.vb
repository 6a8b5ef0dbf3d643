Imports System.Runtime.InteropServices

' OneTick charts are expected to support this interface
<GuidAttribute("B494EFD2-BB59-45CA-A232-81F012B02613")> _
Public Interface INSChart

    ' Chart area functions
    ' eg. Allows the launch of the Financial.Chart
    '
    Function GetNumRec() As Integer
    ''' <summary>
    ''' Setters here take an sSource string and getters do not, so each change is tagged with
    ''' where it came from.
    ''' </summary>
    Sub SetNumRec(ByVal nNumRec As Integer, ByVal sSource As String)
    Function GetRightDate() As Date
    Sub SetRightDate(ByVal dRightDate As Date, ByVal sSource As String)
    '
    Property BTStartDate() As Date
    Property BTEndDate() As Date

    ''' <summary>
    ''' DPEx is the Default property, so chart(nPeriodicity, nCompression) in Visual Basic calls
    ''' DPEx, not DP.
    ''' </summary>
    ReadOnly Property DP() As IOTDP


    ' Chart setting functions
    '
    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    ''' <summary>
    ''' sReason is a free-form string, as the other sSource arguments are.
    ''' </summary>
    Sub SetDirty(ByVal sReason As String) 'Needed for broadcasting dirty signal
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)


    ' Pointer to the chart Form class
    '
    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)

    ' Autoscale
    Sub SetAutoScale(ByVal bAutoScale As Boolean, ByVal sSource As String)
    Function GetAutoScale() As Boolean

    ' Property to store the visibility of the Autoscale Lock icon on the toolbar of the Top most chart
    Property AutoScaleLockVisible() As Boolean

    ''' <summary>
    ''' Template is typed Object, so there is no compile-time type check and callers must cast.
    ''' </summary>
    Property Template() As Object

    ReadOnly Property ChartHandle() As Integer

    Property ExpandedTop() As Boolean
    Property ExpandedSide() As Boolean

    Property SelectedTab() As Integer

End Interface
