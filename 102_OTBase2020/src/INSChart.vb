' Chart contract. Record count, right date and auto-scale are set through Set methods that also
' take a source string, while backtest dates, template, expansion and selected tab are plain
' properties. Data providers come from DP, or by periodicity and compression through the default
' DPEx.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("785472BF-8566-4ED3-ACC5-754805349A3B")>
Public Interface INSChart

#Region "Properties"

    Function GetNumRec() As Integer

    ''' <summary>
    ''' The sSource string goes with every change made through SetNumRec, SetRightDate and
    ''' SetAutoScale, and SetDirty takes a reason string in the same way.
    ''' </summary>
    Sub SetNumRec(ByVal nNumRec As Integer, ByVal sSource As String)

    Function GetRightDate() As Date

    Sub SetRightDate(ByVal dRightDate As Date, ByVal sSource As String)

    Property BTStartDate() As Date
    Property BTEndDate() As Date

    ReadOnly Property DP() As IOTDP

    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

    Sub SetDirty(ByVal sReason As String)

    ''' <summary>
    ''' Although it sits in the Properties region, this is a Sub that sets periodicity and
    ''' compression together.
    ''' </summary>
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

#End Region

#Region "Methods"

    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)

    Sub SetAutoScale(ByVal bAutoScale As Boolean, ByVal sSource As String)
    Function GetAutoScale() As Boolean

#End Region

    Property AutoScaleLockVisible() As Boolean

    Property Template() As Object

    ReadOnly Property ChartHandle() As Integer

    Property ExpandedTop() As Boolean

    Property ExpandedSide() As Boolean

    Property SelectedTab() As Integer

End Interface
