' Builds a CCI oscillator system that goes short when CCI, having been above a positive threshold,
' drops by more than a hook amount. It goes long in the mirror case below the negative threshold.
' The constructor registers three parameters and three display series with the base class.
' CreatePlot and CreateSignals both pass the current parameter values to the shared RunSignals.
' RunSignals computes CCI once, scans the records, adds signals to oSignals and, only when
' plotting, draws markers, scale lines and the indicator into oPlot.
Imports System.Drawing
Imports EldeLin
Imports OSIndicators

'********************************************************************************
' Structure Pattern
'********************************************************************************
Public Class CSystemWCIHFE
    Inherits CSystemBase

    Public Sub New()

        '************************************************************
        'Provide a description for the System
        '************************************************************
        Dim strSystemDescription As String = "The HFE system generates signals when the CCI pulls back from an extreme value"
        ' RunSignals draws longs with index 1 and shorts with index 2 of the colour, style and
        ' width arrays, matching the Bullish and Bearish names here.
        Dim astrDisplayNames() As String = New String() {"CCI", "Bullish HFE", "Bearish HFE"}
        Dim aclrDisplayColors() As Color = New Color() {Color.Black, Color.Green, Color.Red}
        Dim aenuDisplayStyles() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anDisplayWidths() As Short = New Short() {1, 1, 1}
        Dim astrParameterTitle() As String = New String() {"CCI Periods", "Extreme Threshold", "Hook Magnitude"}
        Dim aenuParamTypes() As enuParamType = New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}

        ' The threshold is used as both +fExtreme and -fExtreme, so the default 200 means shorts
        ' are sought above 200 and longs below -200.
        Dim afDefaults() As Single = New Single() {14, 200, 10}
        Dim afStart() As Single = New Single() {2, 50, 2}
        Dim afStop() As Single = New Single() {100, 300, 100}
        Dim afIncrement() As Single = New Single() {2, 2, 2}
        Dim afNumSteps() As Single = New Single() {100, 300, 100}
        Dim afRelativeIncrement() As Single = New Single() {1, 1, 1}
        Dim abReversed() As Boolean = New Boolean() {False, False, False}

        Call InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        Call InitializeDescription("Selretia HFE", "WCI-HFE", strSystemDescription)
        Call InitializeDisplaySettings(3, astrDisplayNames, aclrDisplayColors, aenuDisplayStyles, anDisplayWidths)
        Call InitializeParameters(3, astrParameterTitle, aenuParamTypes, afDefaults)
        Call InitializeParameterDisplaySettings(afStart, afStop)
        Call InitializeOptimization(afIncrement, afNumSteps, afRelativeIncrement, abReversed)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' The plot always covers the whole series, 0 to NumRec - 1. Threshold and hook
        ' magnitude pass as singles, so fractions are kept.
        RunSignals(0, oDP.NumRec - 1, ParameterValue(0), ParameterValue(1), ParameterValue(2), oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        ' Passing Nothing for oPlot works only because bPlot is False, which skips every oPlot and
        ' AddSignalToPlot call.
        RunSignals(nStartRec, nEndRec, ParameterValue(0), ParameterValue(1), ParameterValue(2), oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
    End Sub

    ''' <summary>
    ''' Returns the CCI-period bound, the first entry, converted implicitly to Integer.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        'Return the warmup period for this system
        Return afMaxParam(0)
    End Function
    '************************************************
    ' WCI Structure Pattern
    '************************************************
    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nCCIPeriods As Integer, ByVal fExtreme As Single, ByVal fHookMagnitude As Single, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)
        Dim afCCI() As Single
        Dim bCCIDirUp As Boolean
        Dim bCCIDirDown As Boolean
        ' Sized to nEndRec + 1 so index i is the record number; both are filled with the ±300 band
        ' and handed to every plot call.
        Dim UpSignalLine(nEndRec) As Single
        Dim DownSignalLine(nEndRec) As Single
        ' With fExtreme 200 these give guide lines at 200 and -200, labelled "200" and "-200".
        Dim afExtremes() As Single = {fExtreme, -fExtreme}
        Dim astrExtremes() As String = {CStr(fExtreme), CStr(-fExtreme)}
        Dim nCount As Integer
        Dim nStudyLength As Integer
        Dim nStudyStartRec As Integer
        Dim i As Integer

        '***********************************************
        ' Ensure that data are available for this date
        '**********************************************
        nStudyLength = nEndRec - nStartRec + 1

        '********************************************************************
        ' Check to ensure that the start rec allows for sufficient warmup
        ' periods and declare the necessary arrays and working variables
        '********************************************************************
        nStudyStartRec = nStartRec + (2 * nCCIPeriods)
        ' With nStartRec 0 and 14 periods the scan starts at record 28; a range too short for
        ' twice the period plus one record produces nothing.
        If nStudyStartRec >= nEndRec Then Exit Sub

        '*************************************************
        ' Calculate and save CCI
        '*************************************************
        If oIndicators.indCCI(nStartRec, nStudyLength, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nCCIPeriods, afCCI) = False Then Exit Sub
        ' The loops below index afCCI by absolute record up to nEndRec, so indCCI must return an
        ' array that long; zeroing the warm-up keeps those early values out of the tests.
        For i = 0 To nStudyStartRec - 1
            afCCI(i) = 0
        Next i

        For i = 0 To nEndRec
            UpSignalLine(i) = 300
            DownSignalLine(i) = -300
        Next i


        '*********************************************************************
        ' PROCESS EACH RECORD
        '*********************************************************************
        For i = nStudyStartRec + 1 To nEndRec
            '*****************************************
            ' Short HFE Signal
            '*****************************************
            If afCCI(i - 1) > fExtreme And afCCI(i - 1) - afCCI(i) > fHookMagnitude And bCCIDirUp = True Then
                ' The short fires when the previous bar was above fExtreme and CCI then fell by
                ' more than the hook. For example, 230 then 215 with 200 and 10 gives a drop of
                ' 15.
                Call oSignals.AddSignal(enuSignals.enuSignalsShort, i)
                If bPlot = True Then
                    Call oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, i, afCCI(i) + 20, enuPCDChartZone.enuChartZonePlot1)
                    ' Draws a short segment from 20 above the previous CCI value down to it,
                    ' marking the hook bar.
                    Call oPlot.PlotFullLine(i - 1, afCCI(i - 1) + 20, i, afCCI(i - 1), anColor(2), anStyle(2), anWidth(2), DownSignalLine, UpSignalLine)
                End If
                ' Clearing the flag means another short needs a fresh bar-to-bar rise. A slide of
                ' 240, 225, 210 therefore yields one short at 225, not a second one at 210.
                bCCIDirUp = False
                '*****************************************
                ' Long HFE Signal
                '*****************************************
            ElseIf afCCI(i - 1) < -fExtreme And afCCI(i) - afCCI(i - 1) > fHookMagnitude And bCCIDirDown = True Then
                ' This is the mirror of the short case: the previous bar was below -fExtreme and
                ' CCI rose by more than the hook. For example, -230 then -215.
                Call oSignals.AddSignal(enuSignals.enuSignalsLong, i)
                If bPlot = True Then
                    Call oPlot.PlotFullLine(i - 1, afCCI(i - 1) - 20, i, afCCI(i - 1), anColor(1), anStyle(1), anWidth(1), DownSignalLine, UpSignalLine)
                    Call oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, afCCI(i) - 20, enuPCDChartZone.enuChartZonePlot1)
                End If
                ' Clearing the flag blocks repeated longs until CCI falls again between two bars.
                bCCIDirDown = False
            End If
            '*****************************************
            ' Set or repeal CCIHFE signal Enable
            '*****************************************
            If afCCI(i) > afCCI(i - 1) Then bCCIDirUp = True
            ' The flags are updated after the signal tests, so a move at bar i can only arm a
            ' signal from bar i + 1. Both start False, so no signal fires before the first move
            ' inside the scan.
            If afCCI(i) < afCCI(i - 1) Then bCCIDirDown = True
        Next i
        '******************************************************************
        ' DISPLAY PLOTS
        '******************************************************************
        If bPlot = True Then
            For i = 0 To nEndRec
                ' Clamping changes afCCI only after every signal is decided, so it affects the
                ' drawing, not the trades.
                If afCCI(i) > 300 Then afCCI(i) = 300
                If afCCI(i) < -300 Then afCCI(i) = -300
            Next i

            Call oPlot.PlotFullScaleAuto(DownSignalLine, UpSignalLine)
            ' Adds the two custom lines at ±fExtreme using the labels built at the start.
            Call oPlot.PlotFullScaleCustom(2, afExtremes, astrExtremes, DownSignalLine, UpSignalLine, False, 3)
            Call oPlot.PlotFullSignals(oSignals, DownSignalLine, UpSignalLine)
            ' Drawing starts at nStudyStartRec so the zeroed warm-up records are left out of the
            ' plot.
            Call oPlot.PlotFullIndicator(nStudyStartRec, oDP.NumRec - 1, afCCI, anColor(0), anStyle(0), anWidth(0), DownSignalLine, UpSignalLine)
        End If
    End Sub

End Class
