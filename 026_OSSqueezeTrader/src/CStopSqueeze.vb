' Provides an exit rule from a smoothed momentum series that it recomputes from closes with its
' own Momentum Periods and Momentum SMA. CalculateExit walks the bars after entry and ends the
' trade once that average has moved against the position for Bars consecutive bars. Optionally, it
' counts such bars only while the average is still on the position's side of 100. No display
' series are registered and Plot draws nothing.
Imports System.Drawing
Imports EldeLin

Public Class CStopSqueeze
    Inherits CStopBase

    Public Sub New()
        Dim sSource As String = "Signals an exit from the KB Squeeze indicator"
        Dim serChartNames() As String = {}
        Dim serColors() As Color = {}
        Dim serLineStyles() As enuLineStyle = {}
        Dim serLineWidths() As Short = {}

        Dim sParamNames() As String = {"Momentum Periods", "Momentum SMA", "Check momentum Sign", "Bars"}
        Dim nParamTypes() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeInteger}
        ' Check momentum Sign is held as a number and read as True when nonzero, so the default 0
        ' leaves the sign test off.
        Dim serParmDefaults() As Single = {20.0, 1.0, 0.0, 2.0}
        Dim serMinParms() As Single = {2.0, 1.0, -1, 1.0}
        Dim serMaxParms() As Single = {100.0, 100.0, 0.0, 10.0}
        Dim serParmSteps() As Single = {2.0, 1.0, -1, 1.0}
        Dim serOptimizeStarts() As Single = {100.0, 100.0, 0, 10.0}
        Dim serOptimizeEnds() As Single = {10.0, 10.0, 1, 2.0}
        Dim anOptimizeParmSteps() As Boolean = {False, False, False, False}
        Dim anExitCheatOnClose() As Boolean = {False, False, False, False}

        Call MyBase.InitializeStop(False, True, enuPriceUnit.enuPriceUnitPoints, False, False, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        Call MyBase.InitializeDescription("KB Squeeze Stop", "KB Squeeze Stop", sSource, "KB Squeeze")
        Call MyBase.InitializeDisplaySettings(serChartNames.Length, serChartNames, serColors, serLineStyles, serLineWidths)
        Call MyBase.InitializeParameters(sParamNames.Length, sParamNames, nParamTypes, serParmDefaults)
        Call MyBase.InitializeParameterDisplaySettings(serMinParms, serMaxParms, anExitCheatOnClose)
        Call MyBase.InitializeOptimization(serParmSteps, serOptimizeStarts, serOptimizeEnds, anOptimizeParmSteps)
    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryPrice As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
        Dim afClose() As Single
        Dim lMomPer, lMomSMA, lBar As Integer
        Dim afMom(), afMomS() As Single
        Dim bCheckSign As Boolean
        Dim nZCount, nNumZero As Integer

        lMomPer = ParameterValue(0)
        If oIndicators.indMomentum(0, oDP.NumRec, oDP.ArrClose, lMomPer, afMom) = False Then Exit Sub
        lMomSMA = ParameterValue(1)
        ' This average is not recentred, so 100 serves as the zero line here, unlike CKBSqueeze,
        ' which shifts it to 0.
        If oIndicators.indSimpleMovAvg(lMomPer, oDP.NumRec - lMomPer, afMom, lMomSMA, afMomS) = False Then Exit Sub

        bCheckSign = (ParameterValue(2) <> 0)
        afClose = oDP.ArrClose

        nNumZero = ParameterValue(3)

        ' An entry at or before bar 0 leaves tExitInfo untouched, bActive included.
        If lEntryRec <= 0 Then Exit Sub

        afClose = oDP.ArrClose
        With tExitInfo
            .bActive = True
            ' The scan stops at the exit bar already held in tExitInfo, so this rule can only move
            ' the exit earlier; nZCount resets on any bar that fails. Example, long with Bars 2:
            ' averages of 101.5, 101.2 and 100.9 from the entry bar fall twice, so the exit lands
            ' on entry + 2.
            For lBar = lEntryRec + 1 To .nExitBar
                ' IIf evaluates both of its branches, which does no harm here because each is a
                ' plain comparison. A long qualifies on an average lower than the previous bar's,
                ' plus an average above 100 when the sign check is on; a short mirrors both tests.
                If IIf(bLong, (afMomS(lBar) < afMomS(lBar - 1)), (afMomS(lBar) > afMomS(lBar - 1))) AndAlso _
                    IIf(bCheckSign, IIf(bLong, afMomS(lBar) > 100, afMomS(lBar) < 100), True) Then
                    nZCount = nZCount + 1
                    If nZCount >= nNumZero Then
                        .nExitBar = lBar
                        .nSigExit = enuStops.enuStopUserDefined
                        Exit Sub
                    End If
                Else
                    nZCount = 0
                End If
            Next
        End With

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "KB Squeeze Stop"
        End Get
    End Property

End Class
