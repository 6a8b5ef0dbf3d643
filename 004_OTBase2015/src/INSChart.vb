' Declares chart state and access to IOTDP instances by timeframe. The state covers record count,
' RightDate, BTStartDate, BTEndDate, scaling flags, template, handle and layout. A menu callback
' contract is registered through SetMenuEvent.
#Region " Interfaces "

<System.Runtime.InteropServices.Guid("C48394B4-2DC6-478E-9318-9D0AA5EAC88F")> _
Public Interface INSChart
    Property NumRec() As Integer
    Property RightDate() As Date
    Property BTStartDate() As Date
    Property BTEndDate() As Date


    ReadOnly Property DP() As IOTDP
    ''' <summary>
    ''' As the default property, chart(nPeriodicity, nCompression) returns the IOTDP for that
    ''' timeframe, while DP takes no arguments.
    ''' </summary>
    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

    Sub SetDirty(ByVal sReason As String)
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)

    '.NET Scaling
    Property AutoScale() As Boolean
    Property AutoScaleLockVisible() As Boolean

    Property Template() As Object

    ReadOnly Property ChartHandle() As Integer

    Property ExpandedTop() As Boolean
    Property ExpandedSide() As Boolean
    Property SelectedTab() As Integer


End Interface
    <System.Runtime.InteropServices.Guid("17598C78-472A-4045-AAD4-4F6B8E9D1694")> _
    Public Interface INSChartMenuEvents

        ''' <summary>
        ''' Members take implicit values 0 to 8 in declaration order, so inserting one renumbers
        ''' every later member.
        ''' </summary>
        <System.Runtime.InteropServices.Guid("DEAFA25F-34B7-4909-8A1E-898A707E93E9")> _
        Enum enuChartRightClick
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

        Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)
    End Interface
#End Region
