' Declares the COM contract for managing graphs on a chart. It adds graphs to a chart zone,
' deletes graphs, creates and deletes system plots, reports the selected graph and the graph mode,
' and takes keyboard and mouse input. Its OTPicture property exposes the IOTPicture drawing
' surface. That surface's GetPlotArea returns the same enuPCDChartZone type that AddGraph takes.
Imports System
Imports System.Runtime.InteropServices

<Guid("C1237D47-98D9-4E26-96F2-2646A8A9AD0C")> Public Interface IOTGraphManager

#Region "Methods"
    Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone)
    ''' <summary>
    ''' Takes the graph ByRef as Object, so an implementation can replace or clear the caller's
    ''' variable. AddGraph, by contrast, takes a typed IOTGraph ByVal.
    ''' </summary>
    Sub DeleteGraph(ByRef oGraph As Object)
    Function CreateSystemPlot(ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgId As String, ByVal oChild As Object) As IOTSystemPlotEx
    Sub DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx)

#End Region
#Region "Properties"
    ReadOnly Property SelectedGraph() As IOTGraph
    ReadOnly Property OTPicture() As IOTPicture
    Property GraphMode() As enuPCDGraphMode
#End Region

    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean
    Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean

End Interface
