''' <summary>
''' Drives the chart drawing tools on CTestDP bars, most with closes of 100 plus the bar number, so
''' an x of n is bar n and, through the test calendar, the date START plus n days. Place and
''' PlaceTrendline press, drag and release with the left button. The tests then read properties
''' back, or copy GetSettings into a fresh tool through SetSettings; DrawingToolBinaryTests requires
''' the copy to write identical bytes. Worked check: the fulcrum line from (100, 50) to (120, 60)
''' rises 0.5 a bar, so its end moved to bar 110 sits at 55, and the mid point (108, 54) stays on
''' it.
''' </summary>
Public Class DrawingToolTests

    Private Shared ReadOnly START As Date = #1/1/2020#

    Friend Shared Function NewDP(ByVal nBars As Integer) As CTestDP
        Return New CTestDP(Enumerable.Range(0, nBars).Select(Function(i) 100.0F + i).ToArray())
    End Function

    ' Places a trend line the way the chart does: press at (2, 101), drag and release at (6, 105).
    Friend Shared Function PlaceTrendline(ByVal oPicture As CTestPicture, ByVal oDP As CTestDP) As CDrawTrendline
        Dim oLine As New CDrawTrendline()
        oLine.Initialize(oPicture, Nothing, oDP)
        oLine.MouseDown(enuMouseButtons.enuLeftButton, 0, 2, 101, 0, 0, 100, 200)
        oLine.MouseMove(enuMouseButtons.enuLeftButton, 0, 6, 105, 0, 0, 100, 200)
        oLine.MouseUp(enuMouseButtons.enuLeftButton, 0, 6, 105, 0, 0, 100, 200)
        Return oLine
    End Function

    <Fact>
    Public Sub Trendline_PlacedByMouse_SavesAndLoadsItsPointsAndLook()
        Dim oPicture As New CTestPicture()
        Dim oDP As CTestDP = NewDP(20)
        Dim oLine As CDrawTrendline = PlaceTrendline(oPicture, oDP)
        oLine.SetProperties(enuGraphPropId.lLineWidth, 3)
        oLine.SetProperties(enuGraphPropId.lColor, &H123456)

        Assert.False(oLine.IsEmpty)
        Assert.Equal(START.AddDays(2), oLine.GetProperties(enuGraphPropId.dX1))
        Assert.Equal(START.AddDays(6), oLine.GetProperties(enuGraphPropId.dX2))
        Assert.Equal(105.0F, oLine.GetProperties(enuGraphPropId.fY2))

        Dim oCopy As New CDrawTrendline()
        oCopy.Initialize(oPicture, Nothing, oDP)
        oCopy.SetSettings(oLine.GetSettings())

        For Each nId As enuGraphPropId In {enuGraphPropId.dX1, enuGraphPropId.dX2, enuGraphPropId.fY1, enuGraphPropId.fY2, enuGraphPropId.lLineWidth, enuGraphPropId.lColor, enuGraphPropId.nGraphType}
            Assert.Equal(oLine.GetProperties(nId), oCopy.GetProperties(nId))
        Next
    End Sub

    <Fact>
    Public Sub HorizontalTrendline_RunsFromThePressToThePlotEdge()
        Dim oLine As New CDrawTrendline()
        oLine.Initialize(New CTestPicture(), Nothing, NewDP(20))
        oLine.SetProperties(enuGraphPropId.nGraphType, enuGraphType.enuGraphTypeSupport)

        oLine.MouseDown(enuMouseButtons.enuLeftButton, 0, 2, 101, 0, 0, 15, 200)

        Assert.Equal(START.AddDays(15), oLine.GetProperties(enuGraphPropId.dX2))
        Assert.Equal(101.0F, oLine.GetProperties(enuGraphPropId.fY2))
    End Sub

    <Fact>
    Public Sub Fulcrum_MovingTheEnd_KeepsEndAndMidPointOnTheLine()
        Dim oFulcrum As New CDrawFulcrum()
        oFulcrum.DataObject = NewDP(130)
        oFulcrum.SetProperties(GRAPH_PROP.enuDateStart, START.AddDays(100))
        oFulcrum.SetProperties(GRAPH_PROP.enuPriceStart, 50.0F)
        oFulcrum.SetProperties(GRAPH_PROP.enuDateEnd, START.AddDays(120))
        oFulcrum.SetProperties(GRAPH_PROP.enuPriceEnd, 60.0F)
        oFulcrum.SetProperties(GRAPH_PROP.enuDateMid, START.AddDays(115))
        oFulcrum.SetProperties(GRAPH_PROP.enuPriceMid, 57.5F)

        oFulcrum.SetProperties(GRAPH_PROP.enuDateExpiredTBO, 110.0F)

        Assert.Equal(55.0F, CSng(oFulcrum.GetProperties(GRAPH_PROP.enuPriceEnd)))
        Assert.Equal(START.AddDays(108), oFulcrum.GetProperties(GRAPH_PROP.enuDateMid))
        Assert.Equal(54.0F, CSng(oFulcrum.GetProperties(GRAPH_PROP.enuPriceMid)))
    End Sub

    <Fact>
    Public Sub Fulcrum_ChartZonePeriodAndCompression_AreEachTheirOwnProperty()
        Dim oFulcrum As New CDrawFulcrum()
        oFulcrum.SetProperties(GRAPH_PROP.enuChartZone, CByte(enuPCDChartZone.enuChartZonePlot2))
        oFulcrum.SetProperties(GRAPH_PROP.enuPeriod, enuPeriodicity.enuPeriodWeekly)
        oFulcrum.SetProperties(GRAPH_PROP.enuCompression, 3S)

        Dim oCopy As New CDrawFulcrum()
        oCopy.SetSettings(oFulcrum.GetSettings())

        Assert.Equal(CInt(enuPCDChartZone.enuChartZonePlot2), CInt(oCopy.GetProperties(GRAPH_PROP.enuChartZone)))
        Assert.Equal(CInt(enuPeriodicity.enuPeriodWeekly), CInt(oCopy.GetProperties(GRAPH_PROP.enuPeriod)))
        Assert.Equal(3, CInt(oCopy.GetProperties(GRAPH_PROP.enuCompression)))
    End Sub

    ' Places a tool by a left press at (2, 101), a drag to (nX, fY) and the release there.
    Friend Shared Sub Place(ByVal oTool As CGraphBase, ByVal oDP As CTestDP, ByVal nX As Integer, ByVal fY As Single, Optional ByVal nFromX As Integer = 2)
        oTool.Initialize(New CTestPicture(), Nothing, oDP)
        oTool.MouseDown(enuMouseButtons.enuLeftButton, 0, nFromX, 101, 0, 0, 100, 200)
        oTool.MouseMove(enuMouseButtons.enuLeftButton, 0, nX, fY, 0, 0, 100, 200)
        oTool.MouseUp(enuMouseButtons.enuLeftButton, 0, nX, fY, 0, 0, 100, 200)
    End Sub

    ' Closes 100 + fSlope * bar; dragged from bar 6 to bar 2 the ends take the fit at their bars.
    <Theory>
    <InlineData(1.0F, 106.0F, 102.0F)>
    <InlineData(0.0F, 100.0F, 100.0F)>
    Public Sub RegressionChannel_DraggedRightToLeft_EndsTakeTheFitOfTheCloses(ByVal fSlope As Single, ByVal fY1 As Single, ByVal fY2 As Single)
        Dim oTool As New CDrawRegressionChannel()
        Place(oTool, New CTestDP(Enumerable.Range(0, 20).Select(Function(i) 100.0F + fSlope * i).ToArray()), 2, 85, 6)

        Assert.Equal(fY1, CSng(oTool.GetProperties(enuGraphProps.enuGraphPropY1)), 3)
        Assert.Equal(fY2, CSng(oTool.GetProperties(enuGraphProps.enuGraphPropY2)), 3)
    End Sub

    <Fact>
    Public Sub Target_FollowsTheDragThatPlacesIt()
        Dim oTarget As New CDrawTarget()
        Place(oTarget, NewDP(20), 6, 105)

        Assert.Equal(START.AddDays(6), oTarget.GetProperties(enuGraphProperties.enuX1))
        Assert.Equal(105.0F, CSng(oTarget.GetProperties(enuGraphProperties.enuY1)))
    End Sub

    <Fact>
    Public Sub FibonacciExt_LoadedOnAChart_KeepsItsThirdPointWhenDrawn()
        Dim oDP As CTestDP = NewDP(20)
        Dim oTool As New CDrawFibonacciExt()
        Place(oTool, oDP, 6, 85)
        oTool.SetProperties(enuPCDPropertyID.enuPCDGraphY3, 90.0F)

        Dim oCopy As New CDrawFibonacciExt()
        oCopy.Initialize(New CTestPicture(), Nothing, oDP)
        oCopy.SetSettings(oTool.GetSettings())
        oCopy.Draw(0, 0, 100, 200, 0, 19)

        Assert.Equal(90.0F, CSng(oCopy.GetProperties(enuPCDPropertyID.enuPCDGraphY3)))
    End Sub

    ' Panned so that no point is in the pane but the level lines from point 2 (bar 6) to point 3
    ' (bar 16) cross it: the clipped ends go to points 2 and 3, point 1 stays where it was.
    <Fact>
    Public Sub FibonacciExt_ReplacedIntoThePane_KeepsItsFirstPoint()
        Dim oDP As CTestDP = NewDP(20)
        Dim oTool As New CDrawFibonacciExt()
        Place(oTool, oDP, 6, 85)
        oTool.SetProperties(enuPCDPropertyID.enuPCDGraphX3, START.AddDays(16))
        oTool.SetProperties(enuPCDPropertyID.enuPCDGraphY3, 85.0F)
        Dim oSaved As New CDrawFibonacciExt()
        oSaved.SetSettings(oTool.GetSettings())

        Assert.False(oSaved.IsOutdated(oDP, START, START.AddDays(19), 8, 80, 12, 120))
        oSaved.Initialize(New CTestPicture(), Nothing, oDP)
        Assert.Equal(START.AddDays(2), oSaved.GetProperties(enuPCDPropertyID.enuPCDGraphX1))
        Assert.Equal(101.0F, CSng(oSaved.GetProperties(enuPCDPropertyID.enuPCDGraphY1)))
    End Sub

    ' The alert line goes to the level nearest the higher point: point 2 (level nDivideBy) here.
    <Fact>
    Public Sub Eights_DrawnUpward_PutsTheAlertOnTheTopLevel()
        Dim oTool As New CDrawEights()
        Place(oTool, NewDP(20), 6, 117)

        Assert.Equal(8, CInt(oTool.GetProperties(CDrawEights.enuEightsProp.enuEightsPropAlertLine)))
    End Sub

    <Fact>
    Public Sub CycleLines_PlacedWithoutADrag_CanBePickedAgainByItsHandle()
        Dim oTool As New CDrawCycleLines()
        Place(oTool, NewDP(20), 2, 101)

        Assert.True(oTool.MouseDown(enuMouseButtons.enuLeftButton, 0, 2, 101, 0, 0, 100, 200))
    End Sub

    ' Panned so that both ends are left of the pane but their prices are on its scale: the saved
    ' ends move into the pane and keep their prices.
    <Fact>
    Public Sub RewardRisk_ReplacedIntoThePane_KeepsItsPrices()
        Dim oDP As CTestDP = NewDP(20)
        Dim oTool As New CDrawRewardRisk()
        Place(oTool, oDP, 6, 85)
        Dim oSaved As New CDrawRewardRisk()
        oSaved.SetSettings(oTool.GetSettings())

        Assert.False(oSaved.IsOutdated(oDP, START, START.AddDays(19), 10, 80, 19, 120))
        oSaved.Initialize(New CTestPicture(), Nothing, oDP)
        Assert.Equal(101.0F, CSng(oSaved.GetProperties(enuGraphProps.enuGraphPropY1)))
        Assert.Equal(85.0F, CSng(oSaved.GetProperties(enuGraphProps.enuGraphPropY2)))
    End Sub

End Class

Public Class DrawingToolBinaryTests

    ' Each tool placed by mouse (a press and a drag down and right) writes its settings, and a new
    ' tool that reads them writes the same bytes again: the record layouts of ToBinary and
    ' FromBinary match. CDrawFulcrum (placing it reads the host's mode) and CDrawSignal (placed on
    ' its first settings) have their own tests.
    <Theory>
    <InlineData(GetType(CDrawAlert))>
    <InlineData(GetType(CDrawArrow))>
    <InlineData(GetType(CDrawCycleLines))>
    <InlineData(GetType(CDrawEights))>
    <InlineData(GetType(CDrawEllipse))>
    <InlineData(GetType(CDrawFibonacciArc))>
    <InlineData(GetType(CDrawFibonacciExt))>
    <InlineData(GetType(CDrawGannFan))>
    <InlineData(GetType(CDrawOutsideRange))>
    <InlineData(GetType(CDrawParallelLines))>
    <InlineData(GetType(CDrawPitchfork))>
    <InlineData(GetType(CDrawRectangle))>
    <InlineData(GetType(CDrawRegressionChannel))>
    <InlineData(GetType(CDrawRewardRisk))>
    <InlineData(GetType(CDrawTarget))>
    <InlineData(GetType(CDrawTironeLevels))>
    <InlineData(GetType(CDrawTrendline))>
    <InlineData(GetType(CDrawVLine))>
    Public Sub PlacedTool_SettingsReadBackUnchanged(ByVal tTool As Type)
        Dim oPicture As New CTestPicture()
        Dim oDP As CTestDP = DrawingToolTests.NewDP(20)
        Dim oTool As CGraphBase = CType(Activator.CreateInstance(tTool), CGraphBase)
        oTool.Initialize(oPicture, Nothing, oDP)
        oTool.MouseDown(enuMouseButtons.enuLeftButton, 0, 2, 101, 0, 0, 100, 200)
        oTool.MouseMove(enuMouseButtons.enuLeftButton, 0, 6, 85, 0, 0, 100, 200)
        oTool.MouseUp(enuMouseButtons.enuLeftButton, 0, 6, 85, 0, 0, 100, 200)
        Dim abySaved() As Byte = oTool.GetSettings()
        Assert.NotNull(abySaved)

        Dim oCopy As CGraphBase = CType(Activator.CreateInstance(tTool), CGraphBase)
        oCopy.Initialize(oPicture, Nothing, oDP)
        oCopy.SetSettings(abySaved)

        Assert.Equal(abySaved, oCopy.GetSettings())
    End Sub

End Class
