Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
''' <summary>
''' DeleteGraph takes Object ByRef, unlike AddGraph's IOTGraph. The call may clear or replace the
''' caller's variable.
''' </summary>
<Guid("BEB9A4D8-3681-426F-B4D9-3E99E3D29393")> _
Public Interface IOTGraphManager
    ''' <summary>
    ''' creates graph
    ''' </summary>
    ''' <param name="oGraph"></param>
    ''' <param name="nChartZone"></param>
    ''' <remarks></remarks>
    Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone)

    ''' <summary>
    ''' deletes graph
    ''' </summary>
    ''' <param name="oGraph"></param>
    ''' <remarks></remarks>
    Sub DeleteGraph(ByRef oGraph As Object)

    ''' <summary>
    ''' creates system or custom plot handed over from strategy
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="sCaption"></param>
    ''' <remarks></remarks>
    Function CreateSystemPlot(ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgId As String, ByVal oChild As Object) As IOTSystemPlotEx

    ''' <summary>
    ''' removes system or custom plot handed over from strategy
    ''' </summary>
    ''' <param name="oSystemPlot"></param>
    ''' <remarks></remarks>
    Sub DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx)

    'get the selected graph
    ReadOnly Property SelectedGraph() As IOTGraph
    ReadOnly Property OTPicture() As IOTPicture
    Property GraphMode() As enuPCDGraphMode

    ''' <summary>
    ''' These mirror IOTGraph's input functions. IOTGraph documents that a true result from DblClick
    ''' stops the event going on to the chart.
    ''' </summary>
    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean
    Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean
    ''' <summary>
    ''' Only fX and fY are passed here. IOTGraph's matching functions also take Ori_X, Ori_Y, Width
    ''' and Height.
    ''' </summary>
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
End Interface
