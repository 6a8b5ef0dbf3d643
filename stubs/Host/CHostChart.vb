''' <summary>
''' The chart a plot belongs to, as the plot's graph manager: one object that is both the chart's
''' graph manager (IOTGraphManager) and its picture (IOTPicture), as plug-ins take it
''' (CType(oPlot.GraphManager, IOTPicture)). A console host draws no chart; this one answers only
''' the chart-geometry calls plug-ins make to size and place their labels: the text measure in the
''' chart's font, a zone's scale, and device x to bars on a plot area CHART_WIDTH pixels wide that
''' shows all the bars. It is a proxy that holds those members alone; any other call throws
''' NotSupportedException.
''' </summary>
Public Class CHostChart
    Inherits RealProxy
    Implements IRemotingTypeInfo

    ''' <summary>
    ''' Width in pixels of the chart's plot area; the bars share it evenly, bar n centered in its slot.
    ''' </summary>
    Public Const CHART_WIDTH As Single = 800

    Private ReadOnly mnNumRec As Integer
    ''' <summary>
    ''' The chart's font: the default font of a window, as the chart's picture has unless set.
    ''' </summary>
    Private ReadOnly moFont As Font = SystemFonts.DefaultFont

    Private Sub New(ByVal oDP As CBarsDP)
        MyBase.New(GetType(IOTGraphManager))
        mnNumRec = oDP.NumRec
    End Sub

    ''' <summary>
    ''' The graph manager of a chart of these bars.
    ''' </summary>
    Public Shared Function Create(ByVal oDP As CBarsDP) As IOTGraphManager
        Return CType(New CHostChart(oDP).GetTransparentProxy(), IOTGraphManager)
    End Function

    Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
        Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
        Dim oResult As Object

        Select Case oCall.MethodName
            Case "TextWidth"
                oResult = Measure(CStr(oCall.Args(0))).Width
            Case "TextHeight"
                oResult = Measure(CStr(oCall.Args(0))).Height
            Case "GetScale"
                ' One scale a zone, its handle the zone's number; all zones share the bars' axis.
                oResult = CInt(oCall.Args(0))
            Case "XDevToUser"
                oResult = CSng(oCall.Args(0)) * mnNumRec / CHART_WIDTH - 0.5F
            Case Else
                Return New ReturnMessage(New NotSupportedException("a console host has no chart (" & oCall.MethodBase.DeclaringType.Name & "." & oCall.MethodName & ")"), oCall)
        End Select
        Return New ReturnMessage(oResult, Nothing, 0, oCall.LogicalCallContext, oCall)
    End Function

    ''' <summary>
    ''' The size in pixels of a text in the chart's font, measured as the chart's picture measures it.
    ''' </summary>
    Private Function Measure(ByVal sText As String) As SizeF
        Using oBitmap As New Bitmap(1, 1), oGraphics As Graphics = Graphics.FromImage(oBitmap), oFormat As StringFormat = StringFormat.GenericDefault
            Return oGraphics.MeasureString(sText, moFont, New PointF(0, 0), oFormat)
        End Using
    End Function

    Public Function CanCastTo(ByVal oToType As Type, ByVal oObject As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        Return oToType Is GetType(IOTGraphManager) OrElse oToType Is GetType(IOTPicture)
    End Function

    Public Property TypeName() As String Implements IRemotingTypeInfo.TypeName

End Class
