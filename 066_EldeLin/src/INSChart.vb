' Declares a COM-visible chart contract. It covers record count and right date, a backtest date
' range, data providers by periodicity and compression, a menu-event sink, auto-scale, a template,
' a window handle and panel UI state.
Imports System.Runtime.InteropServices
<Guid("78201A9D-6E47-4B2E-80D6-69FE373148D7")> _
Public Interface INSChart

    ' --- Getting data ---
    Function GetNumRec() As Integer
    ''' <summary>
    ''' Setters here take an extra sSource string alongside the new value.
    ''' </summary>
    Sub SetNumRec(ByVal nNumRec As Integer, ByVal sSource As String)
    Function GetRightDate() As Date
    Sub SetRightDate(ByVal dRightDate As Date, ByVal sSource As String)

    ' Backtesting properties
    Property BTStartDate As Date
    Property BTEndDate As Date

    ReadOnly Property DP() As IOTDP
    ''' <summary>
    ''' Marked Default, so indexing a chart reference directly, as oChart(nPeriodicity,
    ''' nCompression), calls DPEx.
    ''' </summary>
    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    ''' <summary>
    ''' Takes only a reason string, with no data to mark.
    ''' </summary>
    Sub SetDirty(ByVal sReason As String)
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ' Set menu class
    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)

    ' Auto-scale methods
    Sub SetAutoScale(ByVal bAutoScale As Boolean, ByVal sSource As String)
    Function GetAutoScale() As Boolean
    Property AutoScaleLockVisible As Boolean

    ' Template methods
    Property Template As Object

    ' General Chart methods
    ReadOnly Property ChartHandle As Integer

    ' UI Handling
    Property ExpandedTop As Boolean
    Property ExpandedSide As Boolean
    Property SelectedTab As Integer
End Interface
