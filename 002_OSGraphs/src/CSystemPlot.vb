Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' COM-visible class; the two GUIDs identify the class and its interface to COM clients, so
''' changing them breaks existing registrations. Every graph it creates is registered with the graph
''' manager and also kept in mcolGraphs, which Terminate uses to delete them. Caller record numbers
''' refer to moDP. When the child has another symbol, a custom DP is set or the periodicity differs,
''' they are mapped onto moDP's TBO axis before plotting.
''' </summary>
<ComClass("9DF04118-5670-4636-98B9-73486B9A3524", "5E6402A4-6A6F-472E-8078-619FE5C44815")> Public Class CSystemPlot
    Inherits CSystemPlotExBase

    Private moGraphManager As IOTGraphManager
    Private moDP As COTDPBase
    ''' <summary>
    ''' VB Collection, so its indexes are 1-based, which GetGraph relies on.
    ''' </summary>
    Private mcolGraphs As Collection
    Private moChild As Object
    Private mnPlotArea As enuPCDChartZone
    Private mbDisabled As Boolean
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    Private msCaption As String
    Private mnPlotType As enuPlotType
    Private msPlottee As String
    ''' <summary>
    ''' Scale arrays from the previous CompareScales call; Nothing until the first comparison.
    ''' </summary>
    Private mafPlotMinScale() As Single
    Private mafPlotMaxScale() As Single
    Private mbTesting As Boolean
    Private mbCompareScales As Boolean
    Private mnTabIndex As Integer
    Private msScale As String
    Private moCustomDP As COTDPBase

    Public Sub New()
        mcolGraphs = New Collection
    End Sub

    ''' <summary>
    ''' Periodicity and compression are fixed here and later decide in AdjustDP whether a converted
    ''' series is needed. The caption suffix is added only if a child is already set; otherwise
    ''' SetChild adds it.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oManager As IOTGraphManager, ByVal oDP As COTDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal nPlotType As enuPlotType, ByVal nPlotArea As enuPCDChartZone)
        Const sPROC As String = "Initialize"
        Dim sNativeInfo As String = String.Empty

        Try

            moGraphManager = oManager
            moDP = oDP

            mnPeriodicity = nPeriodicity
            mnCompression = nCompression
            msCaption = sCaption
            mnPlotType = nPlotType
            msPlottee = ""
            mnPlotArea = nPlotArea

            AdjustCaption()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Offers a left-button press to each graph in insertion order. The first graph that handles it
    ''' ends the search, so earlier graphs win where they overlap. Returns False when none handles
    ''' it.
    ''' </summary>
    Public Overrides Function MouseHandled(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Const sPROC As String = "MouseHandled"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim nGraph As IOTGraph

            For Each nGraph In mcolGraphs

                If nGraph.MouseDown(enuMouseButtons.enuLeftButton, 0, fX, fY, fOri_X, fOri_Y, fWidth, fHeight) Then
                    Return True
                End If

            Next nGraph

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Nothing is ignored. The graph is registered with the manager first, so if that call throws
    ''' it never enters mcolGraphs and Terminate will not try to delete it.
    ''' </summary>
    Public Overrides Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nZone As enuPCDChartZone)
        Const sPROC As String = "AddGraph"
        Dim sNativeInfo As String = String.Empty

        Try

            'Validate passed parameter
            If (oGraph Is Nothing) Then Exit Sub

            moGraphManager.AddGraph(oGraph, nZone)
            mcolGraphs.Add(oGraph)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Function NumGraphs() As Integer
        Const sPROC As String = "NumGraphs"
        Dim sNativeInfo As String = String.Empty

        Try

            NumGraphs = mcolGraphs.Count

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function ContainsGraph(ByVal oFindGraph As IOTGraph) As Boolean
        Const sPROC As String = "ContainsGraph"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim oGraph As IOTGraph

            For Each oGraph In mcolGraphs
                If (oGraph Is oFindGraph) Then
                    Return True
                End If
            Next oGraph

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' lIndex is 1-based as in the VB Collection; anything outside 1..Count returns Nothing rather
    ''' than throwing.
    ''' </summary>
    Public Overrides Function GetGraph(ByVal lIndex As Integer) As IOTGraph
        Const sPROC As String = "GetGraph"
        Dim sNativeInfo As String = String.Empty

        Try

            If (lIndex >= 1) And (lIndex <= mcolGraphs.Count) Then
                GetGraph = mcolGraphs.Item(lIndex)
            Else
                GetGraph = Nothing
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The name is the plottee tag passed to every plot object this class creates, so it must be
    ''' set before plotting.
    ''' </summary>
    Public Overrides Property Name() As String
        Get
            Const sPROC As String = "Name-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                Name = msPlottee
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msPlottee = Value
        End Set
    End Property

    Public Overrides ReadOnly Property Caption() As String
        Get
            Const sPROC As String = "Caption-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                Caption = msCaption
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Const sPROC As String = "PlotType-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                PlotType = mnPlotType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property TabIndex() As Integer
        Get
            Const sPROC As String = "TabIndex-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                TabIndex = mnTabIndex
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnTabIndex = Value
        End Set
    End Property

    Public Overrides Property Scale() As String
        Get
            Const sPROC As String = "Scale-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                Scale = msScale
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msScale = Value
        End Set
    End Property

    Public Property CustomDP() As COTDPBase
        Get
            Const sPROC As String = "CustomDP-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                CustomDP = moCustomDP
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As COTDPBase)
            moCustomDP = Value
        End Set
    End Property

    Public Overrides Function GetChild() As Object
        Const sPROC As String = "GetChild"
        Dim sNativeInfo As String = String.Empty

        Try
            GetChild = moChild

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The child's symbol later decides whether plots map records onto another series; setting it
    ''' also updates the caption.
    ''' </summary>
    Public Overrides Sub SetChild(ByVal oValue As Object)
        Const sPROC As String = "SetChild"
        Dim sNativeInfo As String = String.Empty

        Try
            moChild = oValue
            'Set the .Caption property with the symbol of the child (if available)
            AdjustCaption()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Property PlotArea() As enuPCDChartZone
        Get
            Const sPROC As String = "PlotArea-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                PlotArea = mnPlotArea
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuPCDChartZone)
            mnPlotArea = Value
        End Set
    End Property

    Public Overrides ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Const sPROC As String = "Periodicity-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                Periodicity = mnPeriodicity
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Compression() As Short
        Get
            Const sPROC As String = "Compression-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                Compression = mnCompression
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property GraphManager() As IOTGraphManager
        Get
            Const sPROC As String = "GraphManager-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                GraphManager = moGraphManager
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property DisablePlotting() As Boolean
        Get
            Const sPROC As String = "DisablePlotting-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                DisablePlotting = mbDisabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbDisabled = Value
        End Set
    End Property

    ''' <summary>
    ''' True when any owned graph is selected; setting it applies the value to every graph.
    ''' </summary>
    Public Overrides Property Selected() As Boolean
        Get
            Const sPROC As String = "Selected-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                Dim oGraph As IOTGraph

                For Each oGraph In mcolGraphs
                    If oGraph.Selected Then
                        Selected = True
                        Exit For
                    End If
                Next oGraph
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim oGraph As IOTGraph

            For Each oGraph In mcolGraphs
                oGraph.Selected = Value
            Next oGraph
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 when no manager is set, so callers still get a color value.
    ''' </summary>
    Public Overrides ReadOnly Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer
        Get
            Const sPROC As String = "Palette-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                If moGraphManager Is Nothing Then
                    Palette = 0
                    Exit Property
                End If

                Palette = moGraphManager.OTPicture.Palette(nPaletteIndex)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Deletes every owned graph from the manager and starts an empty collection. With bGraphsOnly
    ''' the plot area, child and DP are kept so the plot can be refilled.
    ''' </summary>
    Public Overrides Sub Terminate(ByVal bGraphsOnly As Boolean)
        Const sPROC As String = "Terminate"
        Dim sNativeInfo As String = String.Empty

        Try

            If (moGraphManager Is Nothing) Then Exit Sub

            Dim oGraph As IOTGraph

            For Each oGraph In mcolGraphs
                moGraphManager.DeleteGraph(oGraph)
            Next oGraph

            mcolGraphs = New Collection

            ' If not only graphs, clear other properties as well
            If (bGraphsOnly) Then Exit Sub

            ' The price panel and the sub-chart area are never released here; any other area
            ' resolved by SetFullChartZone is handed back.
            If (mnPlotArea <> enuPCDChartZone.enuChartZonePricePlot) _
                And (mnPlotArea <> enuPCDChartZone.enuChartZoneSystemPlot) _
                And (moGraphManager Is Nothing = False) Then _
                    moGraphManager.OTPicture.ReleasePlotArea(mnPlotArea)

            ' Resetting to the sub-chart area makes the next SetFullChartZone resolve a panel
            ' again.
            mnPlotArea = enuPCDChartZone.enuChartZoneSystemPlot

            If (moChild Is Nothing = False) Then
                If (TypeOf moChild Is CPlottableBase) Then
                    DirectCast(moChild, CPlottableBase).Dispose()
                End If
            End If

            ' With moDP cleared, every plot method exits at its DP check until Initialize runs
            ' again.
            moDP = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Both ends sit at bar center.
    ''' </summary>
    Public Overrides Sub PlotPriceLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotPriceLine"
        Dim sNativeInfo As String = String.Empty

        Try

            PlotPriceLineEx(nX1, fY1, enuBarPos.enuBarPosMiddle, nX2, fY2, enuBarPos.enuBarPosMiddle, lLineColor, nLineStyle, nLineWidth)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Price-panel trendline between two moDP records. Exits when plotting is disabled or there is
    ''' no DP or it has no records.
    ''' </summary>
    Public Overrides Sub PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotPriceLineEx"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afScaleMinValue() As Single          'the array of minimum values when using manual scale
            Dim afScaleMaxValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            'Retrieve the min and max values to be plot
            Call GetPriceScaleInformation(afScaleMinValue, afScaleMaxValue, nPlotScale)

            Call AddTrendline(lStartRecord, nStartBarPos, fStartValue, lEndRecord, nEndBarPos, fEndValue, afScaleMinValue, afScaleMaxValue, False, lLineColor, nLineStyle, nLineWidth, nPlotScale, enuPCDChartZone.enuChartZonePricePlot)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub PlotPriceLineExEx(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotPriceLineExEx"
        Dim sNativeInfo As String = String.Empty

        Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Vertical marker at one record, spanning fLow to fHigh on the price panel.
    ''' </summary>
    Public Overrides Sub PlotPriceVerticalMarker(ByVal nRecord As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotPriceVerticalMarker"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim osNew As CSystemPlotObj
            Dim ogGraph As IOTGraph
            Dim afScaleMinValue() As Single          'the array of minimum values when using manual scale
            Dim afScaleMaxValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)
            Dim bTBOAdjusted As Boolean       'specifies if DP has been adjusted by symbol confirmation
            Dim afTrueTBO() As Single          'the array of true TBOs from DP
            Dim afTBO() As Single              'the true TBOs array for current DP
            Dim nNumTBORecs As Integer          'the size of TBO arrays

            osNew = New CSystemPlotObj()

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If

            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            'Retrieve the min and max values to be plot
            Call GetPriceScaleInformation(afScaleMinValue, afScaleMaxValue, nPlotScale)

            'Adjust the DP by symbol
            If Not AdjustDPBySymbol(moDP, bTBOAdjusted) Then _
                Exit Sub

            'Convert record number if DP was adjusted
            If bTBOAdjusted Then
                ' Both arguments are moDP, so this returns nRecord unchanged when it lies in
                ' 0..NumRec-1 and -1 otherwise.
                nRecord = ConvertRecord(moDP, moDP, nRecord, True, Nothing)
                If nRecord < 0 Then Exit Sub
            End If

            'Retrieve the TBO information
            Call GetTBOInfo(afTrueTBO, -1, -1, nNumTBORecs, afTBO, False, afScaleMinValue, afScaleMaxValue, False)

            'Verify if there is any TBO to be plot
            If nNumTBORecs = 0 Then Exit Sub

            osNew = New CSystemPlotObj
            ogGraph = osNew
            ' afTrueTBO is indexed directly with no TBO extrapolated past the last record, so
            ' nRecord must be below nNumTBORecs.
            osNew.InitializeVerticalMarker(msPlottee, afTrueTBO(nRecord), fHigh, fLow, enuPCDChartZone.enuChartZonePricePlot, enuPlotScale.enuPlotScalePrice, nLineStyle, nLineWidth, lLineColor, afScaleMinValue, afScaleMaxValue)

            moGraphManager.AddGraph(osNew, enuPCDChartZone.enuChartZonePricePlot)
            mcolGraphs.Add(osNew)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Ellipse centered on record nX1 at fY1 on the price panel.
    ''' </summary>
    Public Overrides Sub PlotPriceEllipse(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal fRadius As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotPriceEllipse"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim osNew As CSystemPlotObj
            Dim ogGraph As IOTGraph
            Dim afScaleMinValue() As Single          'the array of minimum values when using manual scale
            Dim afScaleMaxValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)
            Dim bTBOAdjusted As Boolean       'specifies if DP has been adjusted by symbol confirmation
            Dim afTrueTBO() As Single          'the array of true TBOs from DP
            Dim afTBO() As Single              'the true TBOs array for current DP
            Dim fRecTBO As Single              'retrieved TBO from afTrueTBO for record nX1
            Dim nNumTBORecs As Integer          'the size of TBO arrays

            osNew = New CSystemPlotObj()

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If

            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            'Validate record number parameter
            If nX1 < 0 Then
                Exit Sub
            End If

            'Retrieve the min and max values to be plot
            Call GetPriceScaleInformation(afScaleMinValue, afScaleMaxValue, nPlotScale)

            'Adjust the DP by symbol
            If Not AdjustDPBySymbol(moDP, bTBOAdjusted) Then _
                Exit Sub

            'Convert record number if DP was adjusted
            If bTBOAdjusted Then
                ' Both arguments are moDP, so a record at or past NumRec returns -1. When the DP
                ' was adjusted the extrapolation below is never reached.
                nX1 = ConvertRecord(moDP, moDP, nX1, True, Nothing)
                If nX1 < 0 Then Exit Sub
            End If

            'Retrieve the TBO information
            Call GetTBOInfo(afTrueTBO, -1, -1, nNumTBORecs, afTBO, False, afScaleMinValue, afScaleMaxValue, False)

            'Verify if there is any TBO to be plot
            If nNumTBORecs = 0 Then Exit Sub

            'Retrieve TBO for current record
            If (nX1 < nNumTBORecs) Then
                ' Records inside the DP use their own TBO. In the extrapolated case below, with
                ' 100 records, last TBO 250 and nX1 = 102, fRecTBO is 250 + 3 = 253.
                fRecTBO = afTrueTBO(nX1)
            Else
                'for values that extend the last record of the dp use the artificial TBOs
                fRecTBO = afTrueTBO(nNumTBORecs - 1) + (nX1 - nNumTBORecs + 1)
            End If

            osNew = New CSystemPlotObj
            ogGraph = osNew
            osNew.InitializeEllipse(msPlottee, fRecTBO, fY1, fRadius, enuPCDChartZone.enuChartZonePricePlot, enuPlotScale.enuPlotScalePrice, nLineStyle, nLineWidth, nLineColor, afScaleMinValue, afScaleMaxValue)

            moGraphManager.AddGraph(osNew, enuPCDChartZone.enuChartZonePricePlot)
            mcolGraphs.Add(osNew)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Arrow at record nX1, with the same record checks and TBO extrapolation as PlotPriceEllipse.
    ''' </summary>
    Public Overrides Sub PlotPriceArrow(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal bArrowUp As Boolean, ByVal nFillColor As Integer)
        Const sPROC As String = "PlotPriceArrow"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim osNew As CSystemPlotObj
            Dim ogGraph As IOTGraph
            Dim afScaleMinValue() As Single          'the array of minimum values when using manual scale
            Dim afScaleMaxValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)
            Dim bTBOAdjusted As Boolean       'specifies if DP has been adjusted by symbol confirmation
            Dim afTrueTBO() As Single          'the array of true TBOs from DP
            Dim afTBO() As Single              'the true TBOs array for current DP
            Dim fRecTBO As Single              'retrieved TBO from afTrueTBO for record nX1
            Dim nNumTBORecs As Integer          'the size of TBO arrays

            osNew = New CSystemPlotObj()

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            'Validate record number parameter
            If nX1 < 0 Then
                Exit Sub
            End If

            'Retrieve the min and max values to be plot
            Call GetPriceScaleInformation(afScaleMinValue, afScaleMaxValue, nPlotScale)

            'Adjust the DP by symbol
            If Not AdjustDPBySymbol(moDP, bTBOAdjusted) Then _
                Exit Sub

            'Convert record number if DP was adjusted
            If bTBOAdjusted Then
                ' Both arguments are moDP: an out-of-range record returns -1 and nothing is drawn.
                nX1 = ConvertRecord(moDP, moDP, nX1, True, Nothing)
                If nX1 < 0 Then Exit Sub
            End If

            'Retrieve the TBO information
            Call GetTBOInfo(afTrueTBO, -1, -1, nNumTBORecs, afTBO, False, afScaleMinValue, afScaleMaxValue, False)

            'Verify if there is any TBO to be plot
            If nNumTBORecs = 0 Then Exit Sub

            'Retrieve TBO for current record
            If (nX1 < nNumTBORecs) Then
                fRecTBO = afTrueTBO(nX1)
            Else
                'for values that extend the last record of the dp use the artificial TBOs
                fRecTBO = afTrueTBO(nNumTBORecs - 1) + (nX1 - nNumTBORecs + 1)
            End If

            osNew = New CSystemPlotObj
            ogGraph = osNew
            osNew.InitializeArrow(msPlottee, fRecTBO, fY1, bArrowUp, enuPCDChartZone.enuChartZonePricePlot, enuPlotScale.enuPlotScalePrice, nFillColor, afScaleMinValue, afScaleMaxValue)

            moGraphManager.AddGraph(osNew, enuPCDChartZone.enuChartZonePricePlot)
            mcolGraphs.Add(osNew)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rectangle over lStartRec..lEndRec between the two values, on the price panel.
    ''' </summary>
    Public Overrides Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotPriceEngulfRect"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afScaleMinValue() As Single          'the array of minimum values when using manual scale
            Dim afScaleMaxValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            'Retrieve the min and max values to be plot
            Call GetPriceScaleInformation(afScaleMinValue, afScaleMaxValue, nPlotScale)

            Call AddEngulfRect(lStartRec, lEndRec, fHighValue, fLowValue, afScaleMinValue, afScaleMaxValue, False, lLineColor, nLineStyle, nLineWidth, nPlotScale, enuPCDChartZone.enuChartZonePricePlot)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Volume-panel trendline with both ends at bar center. The scale is the child's volume when
    ''' its symbol differs, and automatic otherwise.
    ''' </summary>
    Public Overrides Sub PlotVolumeLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotVolumeLine"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afScaleMinValue() As Single          'the array of minimum values when using manual scale
            Dim afScaleMaxValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            'Retrieve the min and max values to be plot
            Call GetVolumeScaleInformation(afScaleMinValue, afScaleMaxValue, nPlotScale)

            Call AddTrendline(nX1, enuBarPos.enuBarPosMiddle, fY1, nX2, enuBarPos.enuBarPosMiddle, fY2, afScaleMinValue, afScaleMaxValue, False, lLineColor, nLineStyle, nLineWidth, nPlotScale, enuPCDChartZone.enuChartZoneVolumePlot)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Line on the resolved full-chart panel, scaled by the caller's per-record arrays.
    ''' </summary>
    Public Overrides Sub PlotFullLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        Const sPROC As String = "PlotFullLine"
        Dim sNativeInfo As String = String.Empty

        Try

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            ' Must run before the Add call, which plots into mnPlotArea.
            Call SetFullChartZone()

            If nX1 = nX2 AndAlso fY1 = fY2 Then
                ' A single point would have no length, so it is drawn from the left to the right
                ' edge of its bar, TBO - 0.5 to TBO + 0.5.
                Call AddTrendline(nX1, enuBarPos.enuBarPosLeft, fY1, nX2, enuBarPos.enuBarPosRight, fY2, afScaleMinValue, afScaleMaxValue, True, lLineColor, nLineStyle, nLineWidth, enuPlotScale.enuPlotScaleCustom, mnPlotArea)
            Else
                Call AddTrendline(nX1, enuBarPos.enuBarPosMiddle, fY1, nX2, enuBarPos.enuBarPosMiddle, fY2, afScaleMinValue, afScaleMaxValue, True, lLineColor, nLineStyle, nLineWidth, enuPlotScale.enuPlotScaleCustom, mnPlotArea)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Line over nStartRecord..nEndRecord; a start after the end draws nothing.
    ''' </summary>
    Public Overrides Sub PlotPriceIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotPriceIndicator"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim nPlotArea As enuPCDChartZone               'plot area where plotting will occur
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)
            Dim afMin() As Single               'the min array used when plotting using automatic scale
            Dim afMax() As Single               'the max array used when plotting using automatic scale

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            If (nStartRecord > nEndRecord) Then
                Exit Sub
            End If

            ' The sub-chart area has no panel of its own here, so the line goes onto the price
            ' panel.
            nPlotArea = IIf(mnPlotArea = enuPCDChartZone.enuChartZoneSystemPlot, _
                        enuPCDChartZone.enuChartZonePricePlot, mnPlotArea)

            ' Only the price panel keeps the chart's own scale; any other panel is scaled to
            ' moDP's lows and highs per record.
            nPlotScale = IIf(nPlotArea = enuPCDChartZone.enuChartZonePricePlot, _
                        enuPlotScale.enuPlotScalePrice, enuPlotScale.enuPlotScaleCustom)

            If nPlotScale = enuPlotScale.enuPlotScalePrice Then
                ' May switch to the child's lows and highs with the specified scale when its
                ' symbol differs.
                Call GetPriceScaleInformation(afMin, afMax, nPlotScale)
                Call AddCalculatedLine(nStartRecord, nEndRecord, afValues, afMin, afMax, False, lLineColor, nLineStyle, nLineWidth, nPlotScale, nPlotArea)
            Else
                Call AddCalculatedLine(nStartRecord, nEndRecord, afValues, moDP.ArrLow, moDP.ArrHigh, False, lLineColor, nLineStyle, nLineWidth, nPlotScale, nPlotArea)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' afX holds record numbers and is rewritten to TBOs in place (see AddMultiPolyLine).
    ''' </summary>
    Public Overrides Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short)
        Const sPROC As String = "PlotPriceMultiPolyLine"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afScaleMinValue() As Single          'the array of minimum values when using manual scale
            Dim afScaleMaxValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            'Retrieve the min and max values to be plot
            Call GetPriceScaleInformation(afScaleMinValue, afScaleMaxValue, nPlotScale)

            Call AddMultiPolyLine(afX, afY, anBox, anNumPoints, anStyleIndex, nNumLines, alLineColor, anLineStyle, anLineWidth, afScaleMinValue, afScaleMaxValue, False, nPlotScale, enuPCDChartZone.enuChartZonePricePlot)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub PlotVolumeIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotVolumeIndicator"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)
            Dim afMin() As Single               'the min array used when plotting using automatic scale
            Dim afMax() As Single               'the max array used when plotting using automatic scale

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            If (nStartRecord > nEndRecord) Then
                Exit Sub
            End If

            Call GetVolumeScaleInformation(afMin, afMax, nPlotScale)
            Call AddCalculatedLine(nStartRecord, nEndRecord, afValues, afMin, afMax, False, lLineColor, nLineStyle, nLineWidth, nPlotScale, enuPCDChartZone.enuChartZoneVolumePlot)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The caller supplies per-record min and max scale arrays, which are remapped together with
    ''' the values when the series needs adjusting.
    ''' </summary>
    Public Overrides Sub PlotFullIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        Const sPROC As String = "PlotFullIndicator"
        Dim sNativeInfo As String = String.Empty

        Try

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            If (nStartRecord > nEndRecord) Then
                Exit Sub
            End If

            'Test if the scales that are passed are the same as the ones used before
            If mbTesting And mbCompareScales Then _
                mbCompareScales = CompareScales(afScaleMinValue, afScaleMaxValue, nEndRecord)

            Call SetFullChartZone()
            Call AddCalculatedLine(nStartRecord, nEndRecord, afValues, afScaleMinValue, afScaleMaxValue, True, lLineColor, nLineStyle, nLineWidth, enuPlotScale.enuPlotScaleCustom, mnPlotArea)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same as PlotFullIndicator, with one color per record.
    ''' </summary>
    Public Overrides Sub PlotFullIndicatorWithColors(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByVal afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
        Const sPROC As String = "PlotFullIndicatorWithColors"
        Dim sNativeInfo As String = String.Empty

        Try

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            If (nStartRecord > nEndRecord) Then
                Exit Sub
            End If

            'Test if the scales that are passed are the same as the ones used before
            If mbTesting And mbCompareScales Then _
                mbCompareScales = CompareScales(afScaleMinValue, afScaleMaxValue, nEndRecord)

            Call SetFullChartZone()
            Call AddCalculatedLine(nStartRecord, nEndRecord, afValues, afScaleMinValue, afScaleMaxValue, True, alLineColor, nLineStyle, nLineWidth, enuPlotScale.enuPlotScaleCustom, mnPlotArea)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Const sPROC As String = "PlotFullMultiPolyLine"
        Dim sNativeInfo As String = String.Empty

        Try

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            Call SetFullChartZone()
            Call AddMultiPolyLine(afX, afY, anBox, anNumPoints, anStyleIndex, nNumLines, alLineColor, anLineStyle, anLineWidth, afMinScaleValue, afMaxScaleValue, True, enuPlotScale.enuPlotScaleCustom, mnPlotArea)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Records beyond the series in use are dropped rather than extrapolated.
    ''' </summary>
    Public Overrides Sub PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotPricePolyLine"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afMinScaleValue() As Single          'the array of minimum values when using manual scale
            Dim afMaxScaleValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            Call GetPriceScaleInformation(afMinScaleValue, afMaxScaleValue, nPlotScale)
            Call AddPolyLine(anRecords, afValues, nNumRec, lLineColor, nLineStyle, nLineWidth, nPlotScale, enuPCDChartZone.enuChartZonePricePlot, afMinScaleValue, afMaxScaleValue, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub PlotPricePolyLineWithColors(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotPricePolyLineWithColors"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afMinScaleValue() As Single          'the array of minimum values when using manual scale
            Dim afMaxScaleValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            Call GetPriceScaleInformation(afMinScaleValue, afMaxScaleValue, nPlotScale)
            Call AddPolyLine(anRecords, afValues, nNumRec, alLineColor, nLineStyle, nLineWidth, nPlotScale, enuPCDChartZone.enuChartZonePricePlot, afMinScaleValue, afMaxScaleValue, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotVolumePolyLine"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afMinScaleValue() As Single          'the array of minimum values when using manual scale
            Dim afMaxScaleValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            Call GetVolumeScaleInformation(afMinScaleValue, afMaxScaleValue, nPlotScale)
            Call AddPolyLine(anRecords, afValues, nNumRec, lLineColor, nLineStyle, nLineWidth, enuPlotScale.enuPlotScaleVolume, enuPCDChartZone.enuChartZoneVolumePlot, afMinScaleValue, afMaxScaleValue, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        Const sPROC As String = "PlotFullPolyLine"
        Dim sNativeInfo As String = String.Empty

        Try

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            Call SetFullChartZone()
            Call AddCustomLine(anRecords, afValues, nNumRec, afScaleMinValue, afScaleMaxValue, True, lLineColor, nLineStyle, nLineWidth, enuPlotScale.enuPlotScaleCustom, mnPlotArea)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The False flag keeps this a line rather than a heatmap.
    ''' </summary>
    Public Overrides Sub PlotFullPolyLineWithColors(ByVal anRecords() As Integer, ByVal afValues() As Single, ByVal nNumRec As Integer, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
        Const sPROC As String = "PlotFullPolyLineWithColors"
        Dim sNativeInfo As String = String.Empty

        Try

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            Call SetFullChartZone()
            Call AddCustomLine(anRecords, afValues, nNumRec, afScaleMinValue, afScaleMaxValue, True, alLineColor, nLineStyle, nLineWidth, enuPlotScale.enuPlotScaleCustom, mnPlotArea, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Draws one heatmap band at fValue across lStartRecord..lEndRecord with the same bounds on
    ''' every record. nNumLines must be at least 2, since it sets the band step and also goes in the
    ''' line-width slot.
    ''' </summary>
    Public Overrides Sub PlotFullHeatmap(ByVal fValue As Single, ByVal fMinValue As Single, ByVal fMaxValue As Single, ByVal nNumLines As Integer, ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef alLineColor() As Integer)
        Const sPROC As String = "PlotFullHeatmap"
        Dim sNativeInfo As String = String.Empty

        Try
            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            Call SetFullChartZone()

            Dim nNumRec As Integer
            Dim i As Integer
            Dim anRecords() As Integer
            Dim afValues() As Single
            Dim afMinScaleValues() As Single
            Dim afMaxScaleValues() As Single

            ' The count is inclusive: records 5..9 give 5 entries.
            nNumRec = lEndRecord - lStartRecord + 1
            ReDim anRecords(nNumRec - 1)
            ReDim afValues(nNumRec - 1)
            ReDim afMinScaleValues(nNumRec - 1)
            ReDim afMaxScaleValues(nNumRec - 1)

            For i = 0 To nNumRec - 1
                anRecords(i) = lStartRecord + i
                afValues(i) = fValue
                ' Pads the scale by half a step of (max - min) / (nNumLines - 1) at each end. With
                ' min 0, max 10 and nNumLines 6 the step is 2, the pad 1, and the scale runs from
                ' -1 to 11.
                afMinScaleValues(i) = fMinValue - (fMaxValue - fMinValue) / ((nNumLines - 1) * 2)
                afMaxScaleValues(i) = fMaxValue + (fMaxValue - fMinValue) / ((nNumLines - 1) * 2)
            Next

            ' The True flag makes AddCustomLine switch the object type to heatmap after
            ' initialization.
            Call AddCustomLine(anRecords, afValues, nNumRec, afMinScaleValues, afMaxScaleValues, True, alLineColor, enuLineStyle.enuLineStyleSolid, nNumLines, enuPlotScale.enuPlotScaleCustom, mnPlotArea, True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The label color is read from the grid-label palette entry, so a graph manager is required.
    ''' </summary>
    Public Overrides Sub PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lColor As Integer)
        Const sPROC As String = "PlotFullScaleCustom"
        Dim sNativeInfo As String = String.Empty

        Try

            'Only plot if already have a Graph Manager
            If moGraphManager Is Nothing Then
                Exit Sub
            End If

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            Call SetFullChartZone()

            Dim nColorScaleText As Integer
            nColorScaleText = moGraphManager.OTPicture.Palette(enuPCDPalette.enuPalScaleText)

            'Add the scale to the listbox
            Call AddScale(GetPlotScaleArea(mnPlotArea), lColor, nColorScaleText, nNumTicks, afValues, asText, afMinScaleValue, afMaxScaleValue, bDefaultLabels)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' No ticks, values or texts are passed and default labels are requested, so only the min and
    ''' max arrays describe the scale.
    ''' </summary>
    Public Overrides Sub PlotFullScaleAuto(ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Const sPROC As String = "PlotFullScaleAuto"
        Dim sNativeInfo As String = String.Empty

        Try
            'Only plot if already have a Graph Manager
            If moGraphManager Is Nothing Then
                Exit Sub
            End If

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            'Plot wit automatic min and max
            Dim nNumRecs As Integer
            Dim sPlotFunctions() As String   'the type of f-ation IND
            Dim afPlotValues() As Single      'the calculated value for that f-ation

            nNumRecs = moDP.NumRec
            Dim nColorBlack As Integer
            Dim nColorGray As Integer

            nColorBlack = moGraphManager.OTPicture.Palette(enuPCDPalette.enuPalScale)
            nColorGray = moGraphManager.OTPicture.Palette(enuPCDPalette.enuPalScaleText)

            Call SetFullChartZone()

            'Add the scale to the listbox
            Call AddScale(GetPlotScaleArea(mnPlotArea), nColorBlack, nColorGray, 0, afPlotValues, sPlotFunctions, afMinScaleValue, afMaxScaleValue, True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Buys sit at the bar low and sells at the bar high (see AddSignals).
    ''' </summary>
    Public Overrides Sub PlotPriceSignals(ByVal oSignals As CSignalsExBase)
        Const sPROC As String = "PlotPriceSignals"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afScaleMinValue() As Single          'the array of minimum values when using manual scale
            Dim afScaleMaxValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            'Retrieve the min and max values to be plot
            Call GetPriceScaleInformation(afScaleMinValue, afScaleMaxValue, nPlotScale)

            Call AddSignals(oSignals, afScaleMinValue, afScaleMaxValue, False, nPlotScale, enuPCDChartZone.enuChartZonePricePlot)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' On the volume panel each signal sits at its own plot-at value.
    ''' </summary>
    Public Overrides Sub PlotVolumeSignals(ByVal oSignals As CSignalsExBase)
        Const sPROC As String = "PlotVolumeSignals"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afScaleMinValue() As Single          'the array of minimum values when using manual scale
            Dim afScaleMaxValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            'Retrieve the min and max values to be plot
            Call GetVolumeScaleInformation(afScaleMinValue, afScaleMaxValue, nPlotScale)

            Call AddSignals(oSignals, afScaleMinValue, afScaleMaxValue, False, nPlotScale, enuPCDChartZone.enuChartZoneVolumePlot)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only signals for the resolved panel, or for the super chart area, are drawn.
    ''' </summary>
    Public Overrides Sub PlotFullSignals(ByVal oSignals As CSignalsExBase, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
        Const sPROC As String = "PlotFullSignals"
        Dim sNativeInfo As String = String.Empty

        Try

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            Call SetFullChartZone()

            Call AddSignals(oSignals, afMinScaleValue, afMaxScaleValue, True, enuPlotScale.enuPlotScaleCustom, mnPlotArea)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' lColor and oFont are Object, so Nothing reaches the plot object as "not given".
    ''' </summary>
    Public Overrides Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal lColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat)
        Const sPROC As String = "PlotPriceText"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afScaleMinValue() As Single          'the array of minimum values when using manual scale
            Dim afScaleMaxValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If

            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            'Retrieve the min and max values to be plot
            Call GetPriceScaleInformation(afScaleMinValue, afScaleMaxValue, nPlotScale)

            Call AddText(lRecord, fValue, sText, afScaleMinValue, afScaleMaxValue, False, nPlotScale, enuPCDChartZone.enuChartZonePricePlot, fWidth, fHeight, lColor, oFont, nFormat)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'Backward compatibility overload
    Public Overrides Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)
        Const sPROC As String = "PlotPriceText"
        Dim sNativeInfo As String = String.Empty

        Try

            ' Zero size, no color or font and the normal format stand for the defaults.
            PlotPriceText(lRecord, fValue, sText, 0, 0, Nothing, Nothing, enuTextFormat.enuTextFormatLeftTop)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal lColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat)
        Const sPROC As String = "PlotVolumeText"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afScaleMinValue() As Single          'the array of minimum values when using manual scale
            Dim afScaleMaxValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            'Retrieve the min and max values to be plot
            Call GetVolumeScaleInformation(afScaleMinValue, afScaleMaxValue, nPlotScale)

            Call AddText(lRecord, fValue, sText, afScaleMinValue, afScaleMaxValue, False, nPlotScale, enuPCDChartZone.enuChartZoneVolumePlot, fWidth, fHeight, lColor, oFont, nFormat)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'Backward compatibility overload
    Public Overrides Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)
        Const sPROC As String = "PlotVolumeText"
        Dim sNativeInfo As String = String.Empty

        Try

            PlotVolumeText(lRecord, fValue, sText, 0, 0, Nothing, Nothing, enuTextFormat.enuTextFormatLeftTop)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The record must lie within the series (see AddText).
    ''' </summary>
    Public Overrides Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal lColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat)
        Const sPROC As String = "PlotFullText"
        Dim sNativeInfo As String = String.Empty

        Try

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If


            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            Call SetFullChartZone()
            Call AddText(lRecord, fValue, sText, afScaleMinValue, afScaleMaxValue, True, enuPlotScale.enuPlotScaleCustom, mnPlotArea, fWidth, fHeight, lColor, oFont, nFormat)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    'Backward compatibility overload
    Public Overrides Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        Const sPROC As String = "PlotFullText"
        Dim sNativeInfo As String = String.Empty

        Try

            PlotFullText(lRecord, fValue, sText, afScaleMinValue, afScaleMaxValue, 0, 0, Nothing, Nothing, enuTextFormat.enuTextFormatLeftTop)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Bars run from fLevel to each value over the range.
    ''' </summary>
    Public Overrides Sub PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        Const sPROC As String = "PlotFullHistogram"
        Dim sNativeInfo As String = String.Empty

        Try

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            If (lStartRecord > lEndRecord) Then
                Exit Sub
            End If

            Call SetFullChartZone()
            Call AddCalculatedHistogram(lStartRecord, lEndRecord, fLevel, afValues, afScaleMinValue, afScaleMaxValue, True, lLineColor, nLineStyle, nLineWidth, enuPlotScale.enuPlotScaleCustom, mnPlotArea)


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Dots are drawn at fLevel, one color per record.
    ''' </summary>
    Public Overrides Sub PlotFullDotsWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByVal alLineColor() As Integer, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
        Const sPROC As String = "PlotFullDotsWithColors"
        Dim sNativeInfo As String = String.Empty

        Try
            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            If (lStartRecord > lEndRecord) Then
                Exit Sub
            End If

            Call SetFullChartZone()
            Call AddCalculatedDots(lStartRecord, lEndRecord, fLevel, afScaleMinValue, afScaleMaxValue, True, alLineColor, nLineWidth, enuPlotScale.enuPlotScaleCustom, mnPlotArea)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub PlotFullHistogramWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByVal afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
        Const sPROC As String = "PlotFullHistogramWithColors"
        Dim sNativeInfo As String = String.Empty

        Try
            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            If (lStartRecord > lEndRecord) Then
                Exit Sub
            End If

            Call SetFullChartZone()
            Call AddCalculatedHistogram(lStartRecord, lEndRecord, fLevel, afValues, afScaleMinValue, afScaleMaxValue, True, alLineColor, nLineStyle, nLineWidth, enuPlotScale.enuPlotScaleCustom, mnPlotArea)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the TBO of each moDP record, plus the values and per-record scales remapped onto
    ''' moDP records when the source series differs. The ByRef arrays are replaced, so callers get
    ''' moDP-indexed arrays back.
    ''' </summary>
    Private Sub GetTBOInfo(ByRef afTBO() As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef nNumRec As Integer, ByRef afValues() As Single, ByVal bValues As Boolean, ByRef afMinScaleValues() As Single, ByRef afMaxScaleValues() As Single, ByVal bScaleValues As Boolean)
        Const sPROC As String = "GetTBOInfo"

        Dim oDP As COTDPBase
        Dim i As Integer
        Dim nTBO As Integer
        Dim nTBOPrev As Integer
        Dim bNeedAdjustment As Boolean
        Dim afTmpValues() As Single = Nothing
        Dim afTmpMinScaleValues() As Single = Nothing
        Dim afTmpMaxScaleValues() As Single = Nothing
        Dim nValueCount As Integer
        Dim nTmp As Integer

        'Initialize the returned number of records (in case of failure)
        nNumRec = 0

        If Not AdjustDP(oDP, bNeedAdjustment) Then Exit Sub
        nNumRec = oDP.NumRec
        If nNumRec = 0 Then Exit Sub

        If bNeedAdjustment Then

            ' Missing bounds default from moDP, not oDP, because afTBO is indexed by moDP records
            ' while the loop walks oDP records.
            If nEndRec < 0 Then nEndRec = moDP.NumRec - 1
            If nStartRec < 0 Then nStartRec = 0

            ReDim afTBO(nEndRec)
            If bValues Then
                ReDim afTmpValues(nEndRec)
                ' Only as many source records are walked as the value array holds, so a short
                ' value array limits the mapping.
                nValueCount = afValues.Length
                If nNumRec > nValueCount Then nNumRec = nValueCount
            End If
            If bScaleValues Then
                ReDim afTmpMinScaleValues(nEndRec)
                ReDim afTmpMaxScaleValues(nEndRec)
                nValueCount = afMinScaleValues.Length
                If nNumRec > nValueCount Then nNumRec = nValueCount
                nValueCount = afMaxScaleValues.Length
                If nNumRec > nValueCount Then nNumRec = nValueCount
            End If

            For i = 0 To nNumRec - 1
                ' Maps source record i to moDP record nTBO. nTmp receives a source value record
                ' when ConvertRecord picks one (a finer target series); otherwise record i
                ' supplies the value.
                nTBO = ConvertRecord(oDP, moDP, i, True, nTmp)
                If nTBO >= nStartRec And nTBO <= nEndRec Then
                    ' Only the first source record that reaches a later target record is kept;
                    ' later source records landing on the same target are skipped. nTBOPrev starts
                    ' at 0, so target record 0 is never filled by this loop.
                    If (nTBO > nTBOPrev) Then
                        afTBO(nTBO) = moDP.TBO(nTBO)
                        If bValues Then _
                            afTmpValues(nTBO) = afValues(IIf(nTmp >= 0, nTmp, i))
                        If bScaleValues Then
                            afTmpMinScaleValues(nTBO) = afMinScaleValues(IIf(nTmp >= 0, nTmp, i))
                            afTmpMaxScaleValues(nTBO) = afMaxScaleValues(IIf(nTmp >= 0, nTmp, i))
                        End If
                        nTBOPrev = nTBO
                    End If
                End If
            Next i

            ' The caller's arrays are replaced by the remapped copies, now indexed by moDP record.
            If bValues Then afValues = CType(afTmpValues.Clone(), Single())
            If bScaleValues Then
                afMinScaleValues = CType(afTmpMinScaleValues.Clone(), Single())
                afMaxScaleValues = CType(afTmpMaxScaleValues.Clone(), Single())
            End If

            For i = 0 To nEndRec
                ' A TBO of 0 marks a target record no source record reached. It inherits the
                ' previous record's TBO and values, so a line stays flat across the gap. For
                ' example, [0, 5, 0, 7] becomes [-1, 5, 5, 7].
                If afTBO(i) = 0 Then
                    If i > 0 Then
                        afTBO(i) = afTBO(i - 1)
                        If bValues Then afValues(i) = afValues(i - 1)
                        If bScaleValues Then
                            afMinScaleValues(i) = afMinScaleValues(i - 1)
                            afMaxScaleValues(i) = afMaxScaleValues(i - 1)
                        End If
                    Else
                        ' A leading gap has nothing to copy from. A TBO of -1 and Single.MinValue
                        ' values mark it as empty.
                        afTBO(i) = -1
                        If bValues Then afValues(i) = Single.MinValue
                        If bScaleValues Then
                            afMinScaleValues(i) = Single.MinValue
                            afMaxScaleValues(i) = Single.MinValue
                        End If
                    End If
                End If
            Next i

            'Only return the number of records up to the end record
            nNumRec = nEndRec + 1

        Else

            'The Dp is Ok (has to be if TBOAdjusted was False)
            ReDim afTBO(nNumRec - 1)
            ' Without adjustment oDP is moDP, so its TBOs map one to one onto the records.
            Array.Copy(oDP.ArrTBO, afTBO, afTBO.Length)

            'Add artificial TBOs until nEndRec+1
            If nEndRec + 1 > nNumRec Then
                ' Past the last record each extra slot is one more than the one before. With TBOs
                ' [10, 11, 12] and nEndRec 4 the array becomes [10, 11, 12, 13, 14] and nNumRec 5.
                ' With nEndRec -1 nothing is added.
                ReDim Preserve afTBO(nEndRec)
                For i = nNumRec To nEndRec
                    afTBO(i) = afTBO(i - 1) + 1
                Next i
                nNumRec = nEndRec + 1
            End If

        End If

    End Sub

    ''' <summary>
    ''' For nNumRecNo record numbers, returns in afTBO the TBO of each record that exists, with kept
    ''' entries packed to the front. nNumRecNo is reduced to the kept count. The value and scale
    ''' arrays are trimmed to that count, or set to Nothing when nothing is kept. Unlike GetTBOInfo,
    ''' no TBO is invented past the last record, so those points are dropped.
    ''' </summary>
    Private Sub GetCustomTBOInfo(ByRef anRecNo() As Integer, ByRef nNumRecNo As Integer, ByRef afTBO() As Single, ByRef nNumTBO As Integer, ByRef afValues() As Single, ByVal bValues As Boolean, ByRef afMinScaleValues() As Single, ByRef afMaxScaleValues() As Single, ByVal bScaleValues As Boolean)
        Const sPROC As String = "GetCustomTBOInfo"

        Dim oDP As COTDPBase
        Dim i As Integer
        Dim nNumRecDps As Integer
        Dim nTBO As Integer
        Dim bNeedAdjustment As Boolean

        If Not AdjustDP(oDP, bNeedAdjustment) Then Exit Sub

        nNumRecDps = oDP.NumRec()
        ' Sized for the worst case; only the first nNumTBO entries hold data.
        ReDim afTBO(nNumRecNo - 1)
        nNumTBO = 0

        If bNeedAdjustment Then

            For i = 0 To nNumRecNo - 1
                'Get the record number in the current DP, using positional TBO conversion
                If (anRecNo(i) < nNumRecDps) Then
                    ' Packing in place works because nNumTBO never exceeds i. A record with no
                    ' exact date match in moDP is dropped.
                    nTBO = ConvertRecord(oDP, moDP, anRecNo(i), True, Nothing)
                    If nTBO >= 0 Then
                        ' The caller's record numbers are replaced with moDP record numbers, and
                        ' AddPolyLine reads them back.
                        anRecNo(nNumTBO) = nTBO
                        afTBO(nNumTBO) = moDP.TBO(nTBO)
                        If bValues Then _
                            afValues(nNumTBO) = afValues(i)
                        If bScaleValues Then
                            afMinScaleValues(nNumTBO) = afMinScaleValues(i)
                            afMaxScaleValues(nNumTBO) = afMaxScaleValues(i)
                        End If
                        nNumTBO = nNumTBO + 1
                    End If
                End If
            Next i
        Else

            'The Dp is Ok (has to be if TBOAdjusted was False)
            For i = 0 To nNumRecNo - 1
                ' Without adjustment the records index oDP directly; only those below its record
                ' count are kept.
                If (anRecNo(i) < nNumRecDps) Then
                    afTBO(nNumTBO) = oDP.TBO(anRecNo(i))
                    nNumTBO = nNumTBO + 1
                End If
            Next i

        End If

        If (nNumRecNo <> nNumTBO) Then
            nNumRecNo = nNumTBO
            If bValues Then
                If nNumRecNo > 0 Then
                    ReDim Preserve afValues(nNumRecNo - 1)
                Else
                    afValues = Nothing
                End If
            End If
            If bScaleValues Then
                If nNumRecNo > 0 Then
                    ReDim Preserve afMinScaleValues(nNumRecNo - 1)
                    ReDim Preserve afMaxScaleValues(nNumRecNo - 1)
                Else
                    afMinScaleValues = Nothing
                    afMaxScaleValues = Nothing
                End If
            End If
        End If

    End Sub

    Private Function GetSignalTBO(ByVal lRecordNumber As Integer, ByVal bConfirm As Boolean, ByVal nPeriodicity As Short, ByVal nCompression As Short, ByRef afTBO() As Single) As Single
        Const sPROC As String = "GetSignalTBO"

        If bConfirm Then

            Dim oFromDP As COTDPBase
            Dim oToDP As COTDPBase
            Dim nRecord As Integer

            oFromDP = moDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, mnPeriodicity, mnCompression)

            oToDP = moDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, nPeriodicity, nCompression)

            'Find the record in specified periodicity that matches the date in current DP record
            nRecord = oToDP.FindRecordByDate(oFromDP.Date(lRecordNumber))
            If (nRecord >= 0) Then
                GetSignalTBO = afTBO(nRecord)
            Else
                GetSignalTBO = -1
            End If
        Else
            GetSignalTBO = afTBO(lRecordNumber)
        End If

    End Function

    ''' <summary>
    ''' Adds a rectangle spanning lStartRec..lEndRec between fHighValue and fLowValue. Records past
    ''' the last one get extrapolated TBOs.
    ''' </summary>
    Private Sub AddEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean, ByVal lColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone)
        Const sPROC As String = "AddEngulfRect"

        Dim osNew As CSystemPlotObj
        Dim afTBO() As Single
        Dim nNumRec As Integer

        Try

            If (moGraphManager Is Nothing) Then Exit Sub

            'Check the interval passed and adjust it if necessary
            If Not AdjustInterval(lStartRec, lEndRec) Then Exit Sub

            'Adjust the arrays containing values to be plot and retrive arrTrueTBO
            Call GetTBOInfo(afTBO, lStartRec, lEndRec, nNumRec, Nothing, False, afMinScaleValue, afMaxScaleValue, bScale)
            If nNumRec = 0 Then Exit Sub

            osNew = New CSystemPlotObj

            Dim fStartRecTBO As Single
            If (lStartRec < nNumRec) Then
                fStartRecTBO = afTBO(lStartRec)
            Else
                'for values that extend the last record of the dp use the artificial TBOs
                fStartRecTBO = afTBO(nNumRec - 1) + (lStartRec - nNumRec + 1)
            End If

            Dim fEndRecTBO As Single
            If (lEndRec < nNumRec) Then
                fEndRecTBO = afTBO(lEndRec)
            Else
                'for values that extend the last record of the dp use the artificial TBOs
                fEndRecTBO = afTBO(nNumRec - 1) + (lEndRec - nNumRec + 1)
            End If

            ' The rectangle is widened by one TBO on each side, so records with TBOs 40 and 45
            ' give edges at 39 and 46.
            Call osNew.InitializeEngulfRect(msPlottee, nNumRec, fStartRecTBO - 1, fEndRecTBO + 1, fHighValue, fLowValue, nZone, nScale, lColor, nLineStyle, nLineWidth, afMinScaleValue, afMaxScaleValue)

            moGraphManager.AddGraph(osNew, nZone)
            mcolGraphs.Add(osNew)

        Catch ex As Exception
            ' Failures are logged with the record range and not rethrown; nothing is added then.
            modOTError.Log("AddEngulfRect: " & lStartRec & "; " & lEndRec & "; " & nNumRec)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a line between two records, each anchored at the left edge, center or right edge of its
    ''' bar. Records past the last one get extrapolated TBOs.
    ''' </summary>
    Private Sub AddTrendline(ByVal nX1 As Integer, ByVal nX1BarPos As enuBarPos, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal nX2BarPos As enuBarPos, ByVal fY2 As Single, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean, ByVal lColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone)
        If (moGraphManager Is Nothing) Then Exit Sub

        Dim osNew As CSystemPlotObj
        Dim afTBO() As Single
        Dim nNumRec As Integer
        Dim oDP As COTDPBase
        Dim bNeedAdjustment As Boolean

        'Adjust the record numbers if the symbols do not match
        If Not AdjustDPBySymbol(oDP, bNeedAdjustment) Then Exit Sub
        If bNeedAdjustment Then
            ' A converted end that falls outside moDP is pinned to record 0.
            nX1 = ConvertRecord(oDP, moDP, nX1, True, Nothing)
            If nX1 < 0 Then nX1 = 0
            nX2 = ConvertRecord(oDP, moDP, nX2, True, Nothing)
            If nX2 < 0 Then nX2 = 0
            ' If both ends land on the same moDP record, for example both pinned to 0, no line is
            ' added. This also drops the one-bar line from PlotFullLine when conversion applies.
            If nX1 = nX2 Then Exit Sub
        End If

        Dim fX1BarOffset As Single
        Dim fX2BarOffset As Single

        ' The offsets shift an end by half a TBO to the bar's left or right edge.
        Select Case nX1BarPos
            Case enuBarPos.enuBarPosLeft
                fX1BarOffset = -0.5
            Case enuBarPos.enuBarPosMiddle
                fX1BarOffset = 0
            Case enuBarPos.enuBarPosRight
                fX1BarOffset = 0.5
        End Select

        Select Case nX2BarPos
            Case enuBarPos.enuBarPosLeft
                fX2BarOffset = -0.5
            Case enuBarPos.enuBarPosMiddle
                fX2BarOffset = 0
            Case enuBarPos.enuBarPosRight
                fX2BarOffset = 0.5
        End Select

        'Adjust the arrays containing values to be plot and retrive arrTrueTBO
        Call GetTBOInfo(afTBO, -1, -1, nNumRec, Nothing, False, afMinScaleValue, afMaxScaleValue, bScale)
        If nNumRec = 0 Then Exit Sub

        osNew = New CSystemPlotObj

        Dim f1X1 As Single
        Dim f1X2 As Single
        ' With 100 records, last TBO 250, nX2 = 101 and a right end, f1X2 is 250 + 2 + 0.5 =
        ' 252.5.
        If (nX1 < nNumRec) Then
            f1X1 = afTBO(nX1) + fX1BarOffset
        Else
            'for values that extend the last record of the dp use the artificial TBOs
            f1X1 = afTBO(nNumRec - 1) + (nX1 - nNumRec + 1) + fX1BarOffset
        End If

        If (nX2 < nNumRec) Then
            f1X2 = afTBO(nX2) + fX2BarOffset
        Else
            'for values that extend the last record of the dp use the artificial TBOs
            f1X2 = afTBO(nNumRec - 1) + (nX2 - nNumRec + 1) + fX2BarOffset
        End If

        Call osNew.InitializeTrendline(msPlottee, nNumRec, f1X1, f1X2, fY1, fY2, nZone, nScale, lColor, nLineStyle, nLineWidth, afMinScaleValue, afMaxScaleValue)

        moGraphManager.AddGraph(osNew, nZone)
        mcolGraphs.Add(osNew)

    End Sub

    ''' <summary>
    ''' Wraps lColor in a one-element array for the multi-color overload.
    ''' </summary>
    Private Sub AddCalculatedLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef afValues() As Single, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean, ByVal lColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone)

        ' keep this for now; lColor should be changed to alColor and all calls to this method should be updated
        Dim alColors(0) As Integer
        alColors(0) = lColor
        AddCalculatedLine(nStartRec, nEndRec, afValues, afMinScaleValue, afMaxScaleValue, bScale, alColors, nLineStyle, nLineWidth, nScale, nZone)

    End Sub

    ''' <summary>
    ''' Exits with nothing added when the manager is missing, the interval cannot be mapped or no
    ''' TBOs come back. afValues and the scale arrays come back remapped to moDP records.
    ''' </summary>
    Private Sub AddCalculatedLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef afValues() As Single, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean, ByVal alColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone)
        If (moGraphManager Is Nothing) Then Exit Sub

        'Check the interval passed and adjust it if necessary
        If Not AdjustInterval(nStartRec, nEndRec) Then Exit Sub

        'Adjust the arrays containing values to be plot and retrive arrTrueTBO
        Dim afTBO() As Single
        Dim nNumRec As Integer

        Call GetTBOInfo(afTBO, nStartRec, nEndRec, nNumRec, afValues, True, afMinScaleValue, afMaxScaleValue, bScale)
        If nNumRec = 0 Then Exit Sub

        'Add the Calculated graph
        Dim o As New CSystemPlotObj
        Dim ograph As IOTGraph
        ograph = o

        ' nStartRec and nEndRec are moDP records here, because AdjustInterval already converted
        ' them.
        o.InitializeCalculatedWithColors(msPlottee, nStartRec, nEndRec, afTBO, afValues, nZone, nScale, alColor, nLineStyle, nLineWidth, afMinScaleValue, afMaxScaleValue)

        moGraphManager.AddGraph(o, nZone)
        mcolGraphs.Add(o)

    End Sub

    Private Sub AddCustomLine(ByRef anRecNo() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean, ByVal lColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone)

        ' keep this for now; lColor should be changed to alColors and all calls to this method should be updated
        Dim alColors(0) As Integer
        alColors(0) = lColor

        AddCustomLine(anRecNo, afValues, nNumRec, afMinScaleValue, afMaxScaleValue, bScale, alColors, nLineStyle, nLineWidth, nScale, nZone, False)

    End Sub
    Private Sub AddCustomLine(ByRef anRecNo() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean, ByVal alColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone, ByVal bHeatMap As Boolean)
        If (moGraphManager Is Nothing) Then Exit Sub

        If (nNumRec <= 0) Then Exit Sub

        Dim afTBO() As Single
        Dim nNumTBO As Integer

        'Adjust the arrays containing values to be plot and retrive arrTrueTBO
        Call GetCustomTBOInfo(anRecNo, nNumRec, afTBO, nNumTBO, afValues, True, afMinScaleValue, afMaxScaleValue, bScale)

        ' no plotting if there are no points
        If nNumTBO = 0 Then Exit Sub

        'Add the Calculated graph
        Dim o As New CSystemPlotObj

        ' The range 0..nNumRec-1 indexes the packed arrays, not chart records. nNumRec holds the
        ' kept count after GetCustomTBOInfo.
        o.InitializeCalculatedWithColors(msPlottee, 0, nNumRec - 1, afTBO, afValues, nZone, nScale, alColor, nLineStyle, nLineWidth, afMinScaleValue, afMaxScaleValue)
        ' for heatmaps change enumPlotType to enuHeatMap
        If bHeatMap Then
            ' The type is switched after initialization, so the heatmap reuses the line's data
            ' layout.
            o.PlotObjType = CSystemPlotObj.enuPlotObjType.enuHeatMap
        End If
        moGraphManager.AddGraph(o, nZone)
        mcolGraphs.Add(o)

    End Sub

    ''' <summary>
    ''' Wraps lColor in a one-element array for the multi-color overload.
    ''' </summary>
    Private Sub AddPolyLine(ByRef anRecNo() As Integer, ByRef afValues() As Single, ByVal nNumPoints As Integer, ByVal lColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean)

        ' keep this for now; lColor should be changed to alColor and all calls to this method should be updated
        Dim alColors(0) As Integer
        alColors(0) = lColor

        AddPolyLine(anRecNo, afValues, nNumPoints, alColors, nLineStyle, nLineWidth, nScale, nZone, afMinScaleValue, afMaxScaleValue, bScale)

    End Sub

    Private Sub AddPolyLine(ByRef anRecNo() As Integer, ByRef afValues() As Single, ByVal nNumPoints As Integer, ByVal alColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean)
        If (moGraphManager Is Nothing) Then Exit Sub

        If (nNumPoints <= 0) Then Exit Sub

        Dim afTBO() As Single
        Dim nNumTBO As Integer

        'Adjust the arrays containing values to be plot and retrive arrTrueTBO
        Call GetCustomTBOInfo(anRecNo, nNumPoints, afTBO, nNumTBO, afValues, True, afMinScaleValue, afMaxScaleValue, bScale)

        ' no plotting if there are no points
        If nNumTBO = 0 Then Exit Sub

        'Add the Polyline graph
        Dim o As New CSystemPlotObj

        ' The first and last packed record numbers are passed as the span, which matches the drawn
        ' range only when anRecNo is ascending.
        o.InitializePolylineWithColors(msPlottee, anRecNo(0), anRecNo(nNumPoints - 1), afTBO, afValues, nNumPoints, nZone, nScale, alColor, nLineStyle, nLineWidth, afMinScaleValue, afMaxScaleValue)

        moGraphManager.AddGraph(o, nZone)
        mcolGraphs.Add(o)

    End Sub

    ''' <summary>
    ''' lRec must be below the returned record count, because afTBO is indexed directly with no
    ''' extrapolation past the last record.
    ''' </summary>
    Private Sub AddText(ByVal lRec As Integer, ByVal fY As Single, ByVal sText As String, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone, Optional ByVal fWidth As Single = 0, Optional ByVal fHeight As Single = 0, Optional ByVal lColor As Object = Nothing, Optional ByRef oFont As Object = Nothing, Optional ByVal nFormat As enuTextFormat = enuTextFormat.enuTextFormatLeftTop)
        If (moGraphManager Is Nothing) Then Exit Sub

        Dim osNew As CSystemPlotObj
        Dim afTBO() As Single
        Dim nNumRec As Integer
        Dim oDP As COTDPBase
        Dim bNeedAdjustment As Boolean

        'Adjust the record numbers if the symbols do not match
        If Not AdjustDPBySymbol(oDP, bNeedAdjustment) Then Exit Sub
        If bNeedAdjustment Then
            ' Conversion is exact, so text for a record with no matching date in moDP is dropped.
            lRec = ConvertRecord(oDP, moDP, lRec, True, Nothing)
            If lRec < 0 Then Exit Sub
        End If

        'Adjust the arrays containing values to be plot and retrive arrTrueTBO
        Call GetTBOInfo(afTBO, -1, -1, nNumRec, Nothing, False, afMinScaleValue, afMaxScaleValue, bScale)
        If nNumRec = 0 Then Exit Sub

        osNew = New CSystemPlotObj
        osNew.InitializeText(msPlottee, afTBO(lRec), fY, sText, nZone, nScale, afMinScaleValue, afMaxScaleValue, fWidth, fHeight, lColor, oFont, nFormat)

        moGraphManager.AddGraph(osNew, nZone)
        mcolGraphs.Add(osNew)

    End Sub

    ''' <summary>
    ''' No record mapping is done; the scale goes into the zone it is given.
    ''' </summary>
    Private Sub AddScale(ByVal nZone As enuPCDChartZone, ByVal lColor As Integer, ByVal lColorScaleText As Integer, ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bDefaultLabels As Boolean)
        If (moGraphManager Is Nothing) Then Exit Sub

        'Create the SystemplotObject with type enuPlotObjType.enuScale
        Dim osNew As New CSystemPlotObj
        osNew.InitializeScale(msPlottee, nZone, lColor, lColorScaleText, nNumTicks, afValues, asText, afMinScaleValue, afMaxScaleValue, bDefaultLabels)

        moGraphManager.AddGraph(osNew, nZone)
        mcolGraphs.Add(osNew)

    End Sub

    ''' <summary>
    ''' The signal arrays are read in parallel by signal index. Only signals whose zone matches
    ''' nZone are collected, each at its bar's TBO, and they go into one plot object.
    ''' </summary>
    Private Sub AddSignals(ByVal oSignals As CSignalsExBase, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone)
        Dim osNew As CSystemPlotObj
        Dim oDP As COTDPBase
        Dim bNeedAdjustment As Boolean

        Dim i As Integer
        Dim nSignals As Integer
        Dim afX() As Single
        Dim afY() As Single
        Dim anFilteredSignals() As enuSignals
        Dim lFilteredRec As Integer

        Dim nNumSignals As Integer = oSignals.NumberOfSignals()

        'Validate the passed values
        If (nNumSignals < 1) Then Exit Sub

        ReDim afX(nNumSignals - 1)
        ReDim afY(nNumSignals - 1)
        ReDim anFilteredSignals(nNumSignals - 1)
        Dim nRecord As Integer

        Dim anRecordNumbers() As Integer = oSignals.ArrRecordNumbers.Clone()
        Dim anSignals() As enuSignals = oSignals.ArrSignals.Clone()
        Dim afPlotAtValues() As Single = oSignals.ArrPlotAtValues.Clone()
        Dim anZone() As enuPCDChartZone = oSignals.ArrZone.Clone()

        'Only plot signals if all arrays used for signal information reach nNumSignals
        If Not ((anRecordNumbers IsNot Nothing) AndAlso (anRecordNumbers.Length >= nNumSignals)) Then Exit Sub
        If Not ((anSignals IsNot Nothing) AndAlso (anSignals.Length >= nNumSignals)) Then Exit Sub
        If Not ((afPlotAtValues IsNot Nothing) AndAlso (afPlotAtValues.Length >= nNumSignals)) Then Exit Sub
        If Not ((anZone IsNot Nothing) AndAlso (anZone.Length >= nNumSignals)) Then Exit Sub

        Dim afTBO() As Single
        Dim afValues() As Single
        Dim afTmpValues() As Single
        Dim nSignalZone As enuPCDChartZone

        ' afTBO covers moDP's records. nSignals here is only that record count, not the number of
        ' signals.
        Call GetTBOInfo(afTBO, -1, -1, nSignals, Nothing, False, afMinScaleValue, afMaxScaleValue, bScale)
        If nSignals = 0 Then Exit Sub

        If Not AdjustDP(oDP, bNeedAdjustment) Then Exit Sub

        ' On the volume panel both lookups read volume, though AddFilteredSignal uses the plot-at
        ' value off the price panel anyway. On the price panel buys take the bar low (afTmpValues)
        ' and sells the bar high.
        If nZone = enuPCDChartZone.enuChartZoneVolumePlot Then
            afValues = moDP.ArrVolume
            afTmpValues = moDP.ArrVolume
        Else
            afValues = moDP.ArrHigh
            afTmpValues = moDP.ArrLow
        End If

        For i = 0 To nNumSignals - 1
            'Use the specified zone; if set to zzPCDSuperChartArea use the plot area
            nSignalZone = IIf(anZone(i) = enuPCDChartZone.enuChartZoneSystemPlot, mnPlotArea, anZone(i))
            ' zzPCDSuperChartArea stands for this plot's own area; signals for other zones are
            ' skipped.
            If (nSignalZone = nZone) Then
                'Filter the signals by the zone to be plot and plot the filtered array
                If bNeedAdjustment Then ' the DP Period is different from the original
                    'Set the record corresponding to the current DP
                    nRecord = ConvertRecord(oDP, moDP, anRecordNumbers(i), False, Nothing)
                Else
                    nRecord = anRecordNumbers(i)
                End If

                ' Conversion is non-exact, so a record may fall into the moDP record that contains
                ' it. A record that still cannot be placed is skipped.
                If nRecord < 0 Then Continue For

                ' Buy is tested first, so a signal with both buy and sell bits is drawn as a buy
                ' only.
                If ((anSignals(i) And enuSignals.enuSignalsLong)) = enuSignals.enuSignalsLong Then
                    Call AddFilteredSignal(afTBO(nRecord), afTmpValues(nRecord), afPlotAtValues(i), nZone, enuSignals.enuSignalsLong, lFilteredRec, anFilteredSignals, afX, afY)
                ElseIf ((anSignals(i) And enuSignals.enuSignalsShort) = enuSignals.enuSignalsShort) Then
                    Call AddFilteredSignal(afTBO(nRecord), afValues(nRecord), afPlotAtValues(i), nZone, enuSignals.enuSignalsShort, lFilteredRec, anFilteredSignals, afX, afY)
                End If
            End If

        Next i

        'Validate the number of signals that needs to be plot
        If (lFilteredRec > 0) Then
            'Add the signals graph
            osNew = New CSystemPlotObj
            osNew.InitializeSignals(msPlottee, lFilteredRec, anFilteredSignals, afX, afY, nZone, nScale, afMinScaleValue, afMaxScaleValue)

            moGraphManager.AddGraph(osNew, nZone)
            mcolGraphs.Add(osNew)
        End If

    End Sub

    ''' <summary>
    ''' Appends one signal at index nNumFilteredSignals and advances that index. The arrays must
    ''' have room, which AddSignals ensures by sizing them to the signal count. The price panel uses
    ''' the bar value; other panels use the signal's plot-at value.
    ''' </summary>
    Private Sub AddFilteredSignal(ByVal fTBO As Single, ByVal fYValue As Single, ByVal fPlotAt As Single, ByVal nZone As enuPCDChartZone, ByVal nSignal As enuSignals, ByRef nNumFilteredSignals As Integer, ByRef anFilteredSignals() As enuSignals, ByRef afX() As Single, ByRef afY() As Single)

        afX(nNumFilteredSignals) = fTBO
        If (nZone = enuPCDChartZone.enuChartZonePricePlot) Then
            afY(nNumFilteredSignals) = fYValue
        Else
            afY(nNumFilteredSignals) = fPlotAt
        End If
        anFilteredSignals(nNumFilteredSignals) = nSignal
        nNumFilteredSignals = nNumFilteredSignals + 1

    End Sub

    ''' <summary>
    ''' Wraps lColor in a one-element array for the multi-color overload.
    ''' </summary>
    Private Sub AddCalculatedHistogram(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean, ByVal lColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone)
        ' keep this for now; lColor should be changed to alColors and all calls to this method should be updated
        Dim alColors(0) As Integer
        alColors(0) = lColor
        AddCalculatedHistogram(nStartRec, nEndRec, fLevel, afValues, afMinScaleValue, afMaxScaleValue, bScale, alColors, nLineStyle, nLineWidth, nScale, nZone)

    End Sub

    Private Sub AddCalculatedDots(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fLevel As Single, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean, ByVal alColor() As Integer, ByVal nLineWidth As Short, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone)
        If (moGraphManager Is Nothing) Then Exit Sub

        'Check the interval passed and adjust it if necessary
        If Not AdjustInterval(nStartRec, nEndRec) Then Exit Sub

        'Adjust the arrays containing values to be plot and retrive arrTrueTBO
        Dim afTBO() As Single
        Dim nNumRec As Integer
        Dim afValues() As Single

        Call GetTBOInfo(afTBO, nStartRec, nEndRec, nNumRec, afValues, False, afMinScaleValue, afMaxScaleValue, bScale)
        If nNumRec = 0 Then Exit Sub

        'Add the CalculatedDots graph
        Dim o As New CSystemPlotObj

        o.InitializeDotsWithColors(msPlottee, nStartRec, nEndRec, fLevel, afTBO, afValues, nZone, nScale, alColor, nLineWidth, afMinScaleValue, afMaxScaleValue)

        moGraphManager.AddGraph(o, nZone)
        mcolGraphs.Add(o)

    End Sub

    Private Sub AddCalculatedHistogram(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean, ByVal alColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone)
        If (moGraphManager Is Nothing) Then Exit Sub

        'Check the interval passed and adjust it if necessary
        If Not AdjustInterval(nStartRec, nEndRec) Then Exit Sub

        'Adjust the arrays containing values to be plot and retrive arrTrueTBO
        Dim afTBO() As Single
        Dim nNumRec As Integer

        Call GetTBOInfo(afTBO, nStartRec, nEndRec, nNumRec, afValues, True, afMinScaleValue, afMaxScaleValue, bScale)
        If nNumRec = 0 Then Exit Sub

        'Add the Calculated Histogram graph
        Dim o As New CSystemPlotObj

        o.InitializeHistogramWithColors(msPlottee, nStartRec, nEndRec, fLevel, afTBO, afValues, nZone, nScale, alColor, nLineStyle, nLineWidth, afMinScaleValue, afMaxScaleValue)

        moGraphManager.AddGraph(o, nZone)
        mcolGraphs.Add(o)

    End Sub

    ''' <summary>
    ''' afX holds record numbers per line and point on entry and TBOs on return, because it is ByRef
    ''' and rewritten in place. anFirstRec and anLastRec carry each line's first and last record for
    ''' the plot object.
    ''' </summary>
    Private Sub AddMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bScale As Boolean, ByVal nScale As enuPlotScale, ByVal nZone As enuPCDChartZone)
        If (moGraphManager Is Nothing) Then Exit Sub

        Dim o As CSystemPlotObj
        Dim oDP As COTDPBase
        Dim afTmpValues() As Single
        Dim bNeedAdjustment As Boolean

        Dim afTBO() As Single
        Dim nNumRecs As Integer

        'Adjust the arrays containing values to be plot and retrive arrTrueTBO
        Call GetTBOInfo(afTBO, -1, -1, nNumRecs, afTmpValues, False, afMinScaleValue, afMaxScaleValue, bScale)
        If nNumRecs = 0 Then Exit Sub

        'Get the dp to verify it records - dp should not be nothing here
        If Not AdjustDP(oDP, bNeedAdjustment) Then Exit Sub

        'Create a new object for plotting multipolyline object
        Dim i As Integer
        Dim j As Integer

        Dim anFirstRec() As Integer
        Dim anLastRec() As Integer
        Dim nRecord As Integer

        ReDim anFirstRec(nNumLines - 1)
        ReDim anLastRec(nNumLines - 1)

        If bNeedAdjustment Then

            Dim nNewNumLines As Integer    'the number of multiline lines after adjustment
            Dim h As Integer

            For i = 0 To nNumLines - 1

                'Set initially the first and last rec as the ones from afX
                anFirstRec(i) = ConvertRecord(oDP, moDP, afX(i, 0), True, Nothing)
                anLastRec(i) = ConvertRecord(oDP, moDP, afX(i, anNumPoints(i) - 1), True, Nothing)

                ' A line whose first or last point has no exact match in moDP is dropped entirely.
                If (anFirstRec(i) >= 0) And (anLastRec(i) >= 0) Then

                    h = 0

                    For j = 0 To anNumPoints(i) - 1

                        'Search the value of afX in the moDp based for each record
                        nRecord = ConvertRecord(oDP, moDP, afX(i, j), True, Nothing)

                        'Memorize the TBO if the record was found  and widen the line (increment the last TBO found)
                        If (nRecord > 0) Then
                            ' Points that map to record 0 or fail to map are left out. Kept points
                            ' are packed to the front of row nNewNumLines, which never runs ahead
                            ' of row i.
                            afX(nNewNumLines, h) = afTBO(nRecord)
                            afY(nNewNumLines, h) = afY(i, j)
                            h = h + 1
                        End If
                    Next j

                    'Only increment the number of lines if the number of poitns is at least 2
                    If h >= 2 Then
                        ' A line needs at least two points to draw. A packed row keeps the first
                        ' and last record of the line it came from.
                        anFirstRec(nNewNumLines) = anFirstRec(i)
                        anLastRec(nNewNumLines) = anLastRec(i)
                        anNumPoints(nNewNumLines) = h
                        anBox(nNewNumLines) = anBox(i)
                        anStyleIndex(nNewNumLines) = anStyleIndex(i)
                        nNewNumLines = nNewNumLines + 1
                    End If
                End If
            Next i

            'Exit if no lines were added
            If (nNewNumLines = 0) Then Exit Sub

            If (nNewNumLines <> nNumLines) Then
                nNumLines = nNewNumLines
                ' The record arrays are trimmed to the number of lines that survived.
                ReDim Preserve anFirstRec(nNumLines - 1)
                ReDim Preserve anLastRec(nNumLines - 1)
            End If
        Else

            For i = 0 To nNumLines - 1
                ' Without adjustment the records index afTBO directly. Every point must be below
                ' the record count GetTBOInfo returned, because no TBO is added past the last
                ' record.
                anFirstRec(i) = afX(i, 0)
                anLastRec(i) = afX(i, anNumPoints(i) - 1)
                For j = 0 To anNumPoints(i) - 1
                    afX(i, j) = afTBO(afX(i, j))
                Next
            Next i
        End If

        o = New CSystemPlotObj
        o.InitializeMultiPolyLine(msPlottee, nZone, nScale, anFirstRec, anLastRec, afX, afY, anBox, anNumPoints, anStyleIndex, nNumLines, alLineColor, anLineStyle, anLineWidth, afMinScaleValue, afMaxScaleValue)

        moGraphManager.AddGraph(o, nZone)
        mcolGraphs.Add(o)

    End Sub

#Region "Zones Selection"
    ''' <summary>
    ''' And binds tighter than Or here. The area is resolved when a link-for-all-panels plot sits
    ''' outside panels W..N, or when any plot is still on the sub-chart area. The range test relies
    ''' on W through N being consecutive enum values. The result is stored in mnPlotArea, so later
    ''' calls reuse it until Terminate resets it, and the lookup is keyed by msCaption and the plot
    ''' type.
    ''' </summary>
    Private Sub SetFullChartZone()
        'If nobody has specified the chart zone then make use of the specified plotArea and plotType
        If (mnPlotType = enuPlotType.enuPlotTypeIndicator) And ((mnPlotArea < enuPCDChartZone.enuChartZonePlot1) Or (mnPlotArea > enuPCDChartZone.enuChartZonePlot16)) Or (mnPlotArea = enuPCDChartZone.enuChartZoneSystemPlot) Then
            mnPlotArea = moGraphManager.OTPicture.GetPlotArea(msCaption, mnPlotType)
        End If

    End Sub

    ''' <summary>
    ''' Maps a panel to its scale zone; any other area falls back to the W panel's scale.
    ''' </summary>
    Private Function GetPlotScaleArea(ByVal nPlotArea As enuPCDChartZone) As enuPCDChartZone
        Select Case nPlotArea
            Case enuPCDChartZone.enuChartZonePricePlot
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePriceScale
            Case enuPCDChartZone.enuChartZoneVolumePlot
                GetPlotScaleArea = enuPCDChartZone.enuChartZoneVolumeScale
            Case enuPCDChartZone.enuChartZonePlot1
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale1
            Case enuPCDChartZone.enuChartZonePlot2
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale2
            Case enuPCDChartZone.enuChartZonePlot3
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale3
            Case enuPCDChartZone.enuChartZonePlot4
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale4
            Case enuPCDChartZone.enuChartZonePlot5
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale5
            Case enuPCDChartZone.enuChartZonePlot6
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale6
            Case enuPCDChartZone.enuChartZonePlot7
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale7
            Case enuPCDChartZone.enuChartZonePlot8
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale8
            Case enuPCDChartZone.enuChartZonePlot9
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale9
            Case enuPCDChartZone.enuChartZonePlot10
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale10
            Case enuPCDChartZone.enuChartZonePlot11
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale11
            Case enuPCDChartZone.enuChartZonePlot12
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale12
            Case enuPCDChartZone.enuChartZonePlot13
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale13
            Case enuPCDChartZone.enuChartZonePlot14
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale14
            Case enuPCDChartZone.enuChartZonePlot15
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale15
            Case enuPCDChartZone.enuChartZonePlot16
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale16
            Case Else
                GetPlotScaleArea = enuPCDChartZone.enuChartZonePlotScale1
        End Select
    End Function

    ''This function returns the record number from the FromDP which matches the TBO of the record number from ToDP
    ''This is a poor man's function: if the corresponding period'forward' in the TO DP then nValueRec will have
    ''the record number in the FromDP that aligns with the record number in the Target DP (on which the value will be plot)
    ''What comes handy is the case where the FromDP is an intraday DP and ToDP is a daily DP: in that case nValueRec
    ''will have the record number in the intraday DP that aligns to the current Daily DP record; this row/value pair
    ''will be then displayed (in DM) on the daily chart.
    Public Shared Function ConvertRecord(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, ByVal nRecFrom As Integer, ByVal bExactMatch As Boolean, ByRef nValueRec As Integer) As Integer
        ' Returns the record in oDPTo that matches record nRecFrom of oDPFrom, or -1. nValueRec
        ' stays -1 unless the target series is the finer one, in which case it receives the source
        ' record the value should come from. A caught exception leaves the return value at its
        ' default of 0.
        Const sPROC As String = "ConvertRecord"
        Dim sNativeInfo As String = String.Empty

        Try
            ' get the record number in the new DP that matches the date in the
            ' current DP
            nValueRec = -1

            ' An out-of-range source record gives -1 before oDPTo is read.
            If nRecFrom < 0 Or nRecFrom >= oDPFrom.NumRec Then
                'If the nRecFrom is out of the boundaries of the FromDP then invalidate the search
                ConvertRecord = -1
                Exit Function
            End If

            Dim nRecTo As Integer
            Dim dToDT As DateTime
            Dim dFromDT As DateTime = oDPFrom.Date(nRecFrom)

            ' This is the fast path: the same index carrying the same date, which is the usual
            ' case when both series share a periodicity.
            If (nRecFrom < oDPTo.NumRec AndAlso DateTime.Compare(oDPTo.Date(nRecFrom), dFromDT) = 0) Then
                'If there is a record in ToDP that has the same date as the FromDP record then return that record (that would be
                'common scenario if the periods are the same in FromDP and ToDP).
                ConvertRecord = nRecFrom
            Else
                'In all other cases we need to figure out the record in ToDP the TBO falls-into (which can be
                'either "forward" or EndOfPeriod (between the From and To DPs)
                nRecTo = oDPTo.FindRecordByDate(dFromDT)

                ' No target record contains the source date, so the record cannot be placed.
                If nRecTo < 0 Then
                    ConvertRecord = -1
                    Exit Function
                End If

                dToDT = oDPTo.Date(nRecTo)
                '*****************
                ' now check if a more granular period has been specified than the one retrieved from the dps;
                '*****************
                If oDPFrom.Periodicity > oDPTo.Periodicity OrElse (oDPFrom.Periodicity = oDPTo.Periodicity _
                            AndAlso oDPFrom.Compression > oDPTo.Compression) Then
                    'If FromDP periodicity is more granular than ToDP then it is OK to use the record number in the other DP for our value...
                    ' if there is a precise match on the record in the new DP then correct
                    If (DateTime.Compare(dToDT, dFromDT) = 0) Then
                        ConvertRecord = nRecTo
                        Exit Function
                    End If

                    ' we are converting from a bigger period to a smaller one, so end-period
                    'will fall between tickdates in the day DP
                    'Really, we need tickdate+1 .... so we match the others
                    dFromDT = oDPFrom.TradePeriodPC.MakeTradeDate(dToDT)
                    ' MakeTradeDate rounds the target record's date into the source series'
                    ' periods. If that lands on the source record's own date, the target record is
                    ' accepted.
                    If DateTime.Compare(dFromDT, oDPFrom.Date(nRecFrom)) = 0 Then
                        ConvertRecord = nRecTo
                        Exit Function
                    End If
                ElseIf oDPTo.Periodicity > oDPFrom.Periodicity OrElse (oDPTo.Periodicity = oDPFrom.Periodicity _
                        AndAlso oDPTo.Compression > oDPFrom.Compression) Then
                    'In this case the periodicity upon which the ToDP is based is more granular than the FromDP.
                    ' this falls into so that I can go back by a tickdate to get the
                    ' end of period in the daily for the last tick date in the hourly
                    'Get the last record in ToDP that belonds to the FromDP interval
                    Dim dTmp As DateTime
                    ' The source period ends just before the next trade date in the target series.
                    ' One second earlier is mapped back to a source date to find the last target
                    ' record inside that period.
                    dTmp = oDPTo.TradePeriodPC.NextTradeDate(dFromDT)
                    dToDT = oDPFrom.TradePeriodPC.MakeTradeDate(dTmp.AddSeconds(-1))

                    'If the last record in ToDP has the same date as the FromDP record then return that record since
                    'the TBO (for that dToDT(from nRecFrom)) is that FromDP record
                    If DateTime.Compare(dToDT, oDPTo.Date(nRecTo)) = 0 Then
                        ConvertRecord = nRecTo
                        Exit Function
                    End If

                    'The ValueRecord is that found in the ToDP for the dFrom; but
                    'since the dToDT falls into a different record in FromDP,
                    'the record number will be that corresponding record...
                    nValueRec = oDPFrom.FindRecordByDate(dToDT)
                    ' Forcing a non-exact match makes the final step search by date instead of
                    ' returning -1.
                    bExactMatch = False
                End If

                If DateTime.Compare(dToDT, dFromDT) = 0 Then
                    ConvertRecord = nRecTo
                Else
                    If bExactMatch Then
                        ConvertRecord = -1
                        nValueRec = -1
                    Else
                        ' A non-exact match falls back to the target record that contains the
                        ' source date.
                        ConvertRecord = oDPTo.FindRecordByDate(dFromDT)
                    End If
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
#End Region
#Region "DP Validations"
    ''' <summary>
    ''' Picks the series the caller's record numbers belong to. A custom DP wins and always counts
    ''' as adjusted. Otherwise the child's symbol may swap the series, and a periodicity or
    ''' compression different from this plot's fetches the confirmed series at this plot's settings.
    ''' Returns False for Nothing or an empty series, and bAdjusted may still be True then.
    ''' </summary>
    Private Function AdjustDP(ByRef oDP As COTDPBase, ByRef bAdjusted As Boolean) As Boolean
        Const sPROC As String = "AdjustDP"

        oDP = moDP
        bAdjusted = False

        'use the custom dp if specified
        If moCustomDP IsNot Nothing Then
            bAdjusted = True
            oDP = moCustomDP
        ElseIf Not AdjustDPBySymbol(oDP, bAdjusted) Then
            Exit Function
        Else
            ' The test reads moDP's settings. A series swapped by symbol was already fetched at
            ' this plot's periodicity and compression.
            If (moDP.Periodicity <> mnPeriodicity) Or (moDP.Compression <> mnCompression) Then
                oDP = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, mnPeriodicity, mnCompression)
                bAdjusted = True
            End If
        End If

        'Exit if problems adjusting the Dps
        If oDP Is Nothing Then
            Exit Function
        End If

        'If error in DP Loading then exit
        If oDP.NumRec = 0 Then
            Exit Function
        End If

        AdjustDP = True

    End Function

    ''' <summary>
    ''' Swaps in the child's symbol series, at this plot's periodicity and compression, when the
    ''' child is an INSPlottable with a non-blank symbol that differs from moDP's, ignoring case.
    ''' Returns False when the resulting series is Nothing or has no records.
    ''' </summary>
    Private Function AdjustDPBySymbol(ByRef oDP As COTDPBase, ByRef bAdjusted As Boolean) As Boolean
        'This function is reading the DP of the systemplot.
        Const sPROC As String = "AdjustDPBySymbol"

        oDP = moDP
        bAdjusted = False

        If moChild Is Nothing = False Then
            If TypeOf moChild Is INSPlottable Then
                Dim oMe As INSPlottable = moChild

                If Trim$(oMe.Symbol) <> "" Then
                    'Only adjust oDP if child symbol is different from mePanelStudy
                    If StrComp(moDP.Symbol, oMe.Symbol, CompareMethod.Text) <> 0 Then
                        oDP = oDP.GetDPEx(oMe.Symbol, oMe.Country, oMe.Exchange, oMe.SymbolType, mnPeriodicity, mnCompression)
                        bAdjusted = True
                        If Not msCaption.EndsWith(" [" & oMe.Symbol & "]") Then _
                            msCaption = msCaption & " [" & oMe.Symbol & "]"
                    End If
                End If
            End If
        End If

        'Exit if problems adjusting the oDP
        If oDP Is Nothing Then
            Exit Function
        End If

        'If error in DP Loading then exit
        If oDP.NumRec = 0 Then
            Exit Function
        End If

        AdjustDPBySymbol = True

    End Function

    Private Function AdjustInterval(ByRef lStartRec As Integer, ByRef lEndRec As Integer) As Boolean
        'Check and convert the record numbers in the DP that is currently selected (in form DMStudy) if the DP
        'is different from moDP; in case the second dp changes, we need to get a corresponding stardRec,
        'find what TBO lies on that then keep moving the rest of the range; if nothing matches, then we
        'need a way to invalidate this interval, so lStart will break out in value between 0 (head), size of dp and negative; if
        'lstart becomes higher than lEnd then allign lEnd to end of DP (size of the secondary dp)
        Const sPROC As String = "AdjustInterval"


        Dim oDP As COTDPBase
        Dim bTBOAdjusted As Boolean

        'Adjust lStartRec and lEndRec if oDp has a different periodicity
        If Not AdjustDP(oDP, bTBOAdjusted) Then
            ' A failed DP lookup rejects the interval, so callers plot nothing.
            Exit Function
        End If

        'Adjust the record numbers if the DP are different
        If bTBOAdjusted Then
            'issue: lStartRec may be different in a diff period, but the DAte-time may still belong to that MMB...
            ' need to allign lStartRec to the last record in the DP on which it falls into (using the TBO cmaparison)
            lStartRec = ConvertRecord(oDP, moDP, lStartRec, False, Nothing)
            If lStartRec < 0 Then
                ' if lStartRec is set below the first record in moDP then set it at 0 as it is possible for the first record in
                '   a DP to be outside the study range and still have plotting considered (e.g. moving average in a scale that
                '   shows the bubbles for an earlier record)
                lStartRec = 0
            End If

            ' The end is converted non-exactly like the start. Unlike the start, a failed end is
            ' not pinned to 0 and makes the whole interval invalid.
            lEndRec = ConvertRecord(oDP, moDP, lEndRec, False, Nothing)

            'If lStartRec or lEndRec do not align
            If lStartRec < 0 Or lEndRec < 0 Or lStartRec > lEndRec Then
                AdjustInterval = False
                Exit Function
            End If
        End If

        AdjustInterval = True

    End Function
#End Region
#Region "Caption Functions"
    ''' <summary>
    ''' Appends " [symbol]" when the child's symbol differs from moDP's, ignoring case. It needs
    ''' both the child and the DP, so whichever of Initialize and SetChild runs last adds it.
    ''' </summary>
    Private Sub AdjustCaption()

        If (moChild Is Nothing) Or (moDP Is Nothing) Then Exit Sub

        If TypeOf moChild Is INSPlottable Then
            Dim oMe As INSPlottable = moChild

            If Trim$(oMe.Symbol) <> "" Then
                'Only adjust oDP if child symbol is different from mePanelStudy
                If StrComp(moDP.Symbol, oMe.Symbol, CompareMethod.Text) <> 0 Then
                    msCaption = msCaption & " [" & oMe.Symbol & "]"
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' With no symbol swap the chart keeps its default scale and no arrays are returned. Otherwise
    ''' the other series' lows and highs become a specified per-record scale.
    ''' </summary>
    Private Sub GetPriceScaleInformation(ByRef afMin() As Single, ByRef afMax() As Single, ByRef nPlotScale As enuPlotScale)
        'The child may have a different DP than mePanelStudy
        Const sPROC As String = "GetPriceScaleInformation"

        Dim oDP As COTDPBase
        Dim bTBOAdjusted As Boolean           'the flag that indicates if TBOs where adjusted
        nPlotScale = enuPlotScale.enuPlotScalePrice
        afMin = Nothing
        afMax = Nothing

        'Get the dp from the child (or default)
        If Not AdjustDPBySymbol(oDP, bTBOAdjusted) Then Exit Sub

        If Not bTBOAdjusted Then Exit Sub

        afMin = oDP.ArrLow
        afMax = oDP.ArrHigh
        nPlotScale = enuPlotScale.enuPlotScaleCustom

    End Sub

    ''' <summary>
    ''' With no symbol swap the scale is automatic. Otherwise the other series' volume serves as
    ''' both min and max.
    ''' </summary>
    Private Sub GetVolumeScaleInformation(ByRef afMin() As Single, ByRef afMax() As Single, ByRef nPlotScale As enuPlotScale)
        'The child may have a different DP than mePanelStudy
        Const sPROC As String = "GetVolumeScaleInformation"

        Dim oDP As COTDPBase
        Dim bTBOAdjusted As Boolean           'the flag that indicates if TBOs where adjusted
        nPlotScale = enuPlotScale.enuPlotScaleVolume
        afMin = Nothing
        afMax = Nothing

        'Get the dp from the child (or default)
        If Not AdjustDPBySymbol(oDP, bTBOAdjusted) Then Exit Sub

        If Not bTBOAdjusted Then Exit Sub

        afMin = oDP.ArrVolume
        afMax = oDP.ArrVolume
        nPlotScale = enuPlotScale.enuPlotScaleCustom

    End Sub

#End Region

#Region "CalledFunction Scale Adjustment"

    ''' <summary>
    ''' Turns on the CompareScales check in the Full indicator methods.
    ''' </summary>
    Public Property Testing() As Boolean
        Get
            Const sPROC As String = "Testing-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                Testing = mbTesting
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbTesting = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be True for a comparison to run. The first mismatch sets it False, which stops further
    ''' comparisons until it is set again.
    ''' </summary>
    Public Property SetCompareScalesBoolean() As Boolean
        Get
            Const sPROC As String = "SetCompareScalesBoolean-Get"
            Dim sNativeInfo As String = String.Empty

            Try
                SetCompareScalesBoolean = mbCompareScales
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbCompareScales = Value
        End Set
    End Property

    ''' <summary>
    ''' Compares entries 0..nNumRecords inclusive of both arrays against the previous call's, so
    ''' each array needs nNumRecords + 1 entries. The first call has nothing to compare and returns
    ''' True. The passed arrays are cloned and kept for the next call, and a Nothing argument clears
    ''' the stored copy.
    ''' </summary>
    Public Function CompareScales(ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single, ByVal nNumRecords As Integer) As Boolean
        Const sPROC As String = "CompareScales"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim i As Integer

            CompareScales = True

            'Test first if current arrays match the previous arrays
            If (mafPlotMinScale Is Nothing = False) Then
                For i = 0 To nNumRecords
                    If (afScaleMinValue(i) <> mafPlotMinScale(i)) Then
                        CompareScales = False
                    End If
                Next i
                For i = 0 To nNumRecords
                    If (afScaleMaxValue(i) <> mafPlotMaxScale(i)) Then
                        CompareScales = False
                    End If
                Next i
            End If

            'Re-dimension the arrays that holds previous passed scales
            ReDim mafPlotMinScale(nNumRecords)
            ReDim mafPlotMaxScale(nNumRecords)

            'Update the arrays that contained previous passed scales
            If afScaleMinValue Is Nothing Then
                mafPlotMinScale = Nothing
            Else
                mafPlotMinScale = CType(afScaleMinValue.Clone(), Single())
            End If

            If afScaleMaxValue Is Nothing Then
                mafPlotMaxScale = Nothing
            Else
                mafPlotMaxScale = CType(afScaleMaxValue.Clone(), Single())
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Same as PlotPriceIndicator, with one color per record.
    ''' </summary>
    Public Overrides Sub PlotPriceIndicatorWithColors(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotPriceIndicatorWithColors"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim nPlotArea As enuPCDChartZone               'plot area where plotting will occur
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)
            Dim afMin() As Single               'the min array used when plotting using automatic scale
            Dim afMax() As Single               'the max array used when plotting using automatic scale

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            If (nStartRecord > nEndRecord) Then
                Exit Sub
            End If

            nPlotArea = IIf(mnPlotArea = enuPCDChartZone.enuChartZoneSystemPlot, _
                        enuPCDChartZone.enuChartZonePricePlot, mnPlotArea)

            nPlotScale = IIf(nPlotArea = enuPCDChartZone.enuChartZonePricePlot, _
                        enuPlotScale.enuPlotScalePrice, enuPlotScale.enuPlotScaleCustom)

            If nPlotScale = enuPlotScale.enuPlotScalePrice Then
                Call GetPriceScaleInformation(afMin, afMax, nPlotScale)
                Call AddCalculatedLine(nStartRecord, nEndRecord, afValues, afMin, afMax, False, alLineColor, nLineStyle, nLineWidth, nPlotScale, nPlotArea)
            Else
                Call AddCalculatedLine(nStartRecord, nEndRecord, afValues, moDP.ArrLow, moDP.ArrHigh, False, alLineColor, nLineStyle, nLineWidth, nPlotScale, nPlotArea)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub PlotVolumeIndicatorWithColors(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotVolumeIndicatorWithColors"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)
            Dim afMin() As Single               'the min array used when plotting using automatic scale
            Dim afMax() As Single               'the max array used when plotting using automatic scale

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If moDP.NumRec = 0 Then
                Exit Sub
            End If

            If (nStartRecord > nEndRecord) Then
                Exit Sub
            End If

            Call GetVolumeScaleInformation(afMin, afMax, nPlotScale)
            Call AddCalculatedLine(nStartRecord, nEndRecord, afValues, afMin, afMax, False, alLineColor, nLineStyle, nLineWidth, nPlotScale, enuPCDChartZone.enuChartZoneVolumePlot)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub PlotVolumePolyLineWithColors(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Const sPROC As String = "PlotVolumePolyLineWithColors"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afMinScaleValue() As Single          'the array of minimum values when using manual scale
            Dim afMaxScaleValue() As Single          'the array of maximum values when using manual scale
            Dim nPlotScale As enuPlotScale             'The scale to be used for plot (DEF, manual or auto)

            'Apply dissabling plotting
            If (mbDisabled = True) Then
                Exit Sub
            End If

            'Only plot if already have a DP assigned
            If moDP Is Nothing Then
                Exit Sub
            End If
            If (moDP.NumRec = 0) Then
                Exit Sub
            End If

            Call GetVolumeScaleInformation(afMinScaleValue, afMaxScaleValue, nPlotScale)

            Call AddPolyLine(anRecords, afValues, nNumRec, alLineColor, nLineStyle, nLineWidth, enuPlotScale.enuPlotScaleVolume, enuPCDChartZone.enuChartZoneVolumePlot, afMinScaleValue, afMaxScaleValue, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
