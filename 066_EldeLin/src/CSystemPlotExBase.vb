''' <summary>
''' The plot as the chart holds it: its graphs, place, scale and life cycle, on top of the Plot*
''' members of CSystemPlotBase.
''' </summary>
Public MustInherit Class CSystemPlotExBase
    Inherits CSystemPlotBase
    Implements IOTSystemPlotEx

    Private msProgID As String = String.Empty

    Public MustOverride Sub Initialize(ByVal oManager As IOTGraphManager, ByVal oDP As COTDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal nPlotType As enuPlotType, ByVal nPlotArea As enuPCDChartZone) Implements IOTSystemPlotEx.Initialize
    Public MustOverride Function MouseHandled(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
    Public MustOverride Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nZone As enuPCDChartZone)
    Public MustOverride Function ContainsGraph(ByVal oFindGraph As IOTGraph) As Boolean
    Public MustOverride Property Name() As String Implements IOTSystemPlotEx.Name
    Public MustOverride ReadOnly Property Caption() As String
    Public MustOverride Property TabIndex() As Integer
    Public MustOverride Function GetChild() As Object
    Public MustOverride Sub SetChild(ByVal oValue As Object)
    Public MustOverride ReadOnly Property Periodicity() As enuPeriodicity
    Public MustOverride ReadOnly Property Compression() As Short
    Public MustOverride ReadOnly Property GraphManager() As IOTGraphManager
    Public MustOverride Property DisablePlotting() As Boolean
    Public MustOverride Property Selected() As Boolean
    Public MustOverride Sub Terminate(ByVal bGraphsOnly As Boolean) Implements IOTSystemPlotEx.Terminate

    ''' <summary>
    ''' The ProgID of the plottable this plot belongs to; callers set it before Initialize.
    ''' </summary>
    Public Overridable Property ProgID() As String Implements IOTSystemPlotEx.ProgID
        Get
            Return msProgID
        End Get
        Set(ByVal Value As String)
            msProgID = Value
        End Set
    End Property

End Class
