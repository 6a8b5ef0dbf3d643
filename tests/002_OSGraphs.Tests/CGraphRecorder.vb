''' <summary>
''' The chart's graph manager as far as CSystemPlot uses it: it keeps the graphs a plot adds, with
''' their zones. The picture and mouse side are not there.
''' </summary>
Friend Class CGraphRecorder
    Implements IOTGraphManager

    ''' <summary>
    ''' Graphs and Zones are parallel lists: Zones(i) is the zone that was passed with Graphs(i), so
    ''' a test can check which zone each added graph went to.
    ''' </summary>
    Public ReadOnly Graphs As New List(Of IOTGraph)
    Public ReadOnly Zones As New List(Of enuPCDChartZone)

    ''' <summary>
    ''' Both lists grow in the same call, which keeps their indices paired; adding the same graph
    ''' twice leaves two entries.
    ''' </summary>
    Public Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone) Implements IOTGraphManager.AddGraph
        Graphs.Add(oGraph)
        Zones.Add(nChartZone)
    End Sub
    Public Sub DeleteGraph(ByRef oGraph As Object) Implements IOTGraphManager.DeleteGraph
        ' IndexOf finds only the first matching entry, so if a graph was added twice one call
        ' removes just one copy. An argument that is not an IOTGraph makes CType throw
        ' InvalidCastException.
        Dim i As Integer = Graphs.IndexOf(CType(oGraph, IOTGraph))
        ' In a single-line If, both statements after the colon belong to Then, so the pair is
        ' removed together or not at all; an unknown graph leaves both lists unchanged.
        If i >= 0 Then Graphs.RemoveAt(i) : Zones.RemoveAt(i)
    End Sub
    Public Function CreateSystemPlot(ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgId As String, ByVal oChild As Object) As IOTSystemPlotEx Implements IOTGraphManager.CreateSystemPlot
        ' Any plot that asks this manager to create or delete a nested system plot gets
        ' NotSupportedException.
        Throw New NotSupportedException()
    End Function
    Public Sub DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx) Implements IOTGraphManager.DeleteSystemPlot
        Throw New NotSupportedException()
    End Sub
    ''' <summary>
    ''' Asking this manager for a selection or a picture gives Nothing.
    ''' </summary>
    Public ReadOnly Property SelectedGraph As IOTGraph Implements IOTGraphManager.SelectedGraph
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property OTPicture As IOTPicture Implements IOTGraphManager.OTPicture
        Get
            Return Nothing
        End Get
    End Property
    Public Property GraphMode As enuPCDGraphMode Implements IOTGraphManager.GraphMode
    ''' <summary>
    ''' Every key, double-click and mouse handler returns False, whatever the input.
    ''' </summary>
    Public Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraphManager.KeyDown
        Return False
    End Function
    Public Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.DoubleClick
        Return False
    End Function
    Public Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseDown
        Return False
    End Function
    Public Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseMove
        Return False
    End Function
    Public Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseUp
        Return False
    End Function
End Class
