Imports System.Drawing
Imports EldeLin
Imports OSIndicators

'********************************************************************************
' Structure Pattern
'********************************************************************************
Public Class CSystemWCIHTLB
    Inherits CSystemBase

    ''' <summary>
    ''' Parameter arrays are parallel: entry k is ParameterValue(k). Index 4, Pivots on Line,
    ''' becomes nBumpCount in RunSignals.
    ''' </summary>
    Public Sub New()

        '************************************************************
        'Provide a description for the System
        '************************************************************
        Dim strSystemDescription As String = "The HTLB system generates signals( long) when the CCI crosses a Horizontal Trendline. "
        Dim astrDisplayNames() As String = New String() {"CCI", "Bullish HTLB", "Bearish HTLB"}
        Dim aclrDisplayColors() As Color = New Color() {Color.Black, Color.Green, Color.Red}
        Dim aenuDisplayStyles() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anDisplayWidths() As Short = New Short() {1, 1, 1}
        Dim astrParameterTitle() As String = New String() {"CCI Periods", "Pivot Sensitivity", "Cushion", "Inner Threshold", "Pivots on Line"}
        Dim aenuParamTypes() As enuParamType = New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}

        Dim afDefaults() As Single = New Single() {14, 30, 10, 50, 2}
        Dim afStart() As Single = New Single() {2, 10, 2, 0, 2}
        Dim afStop() As Single = New Single() {100, 300, 100, 100, 10}
        Dim afIncrement() As Single = New Single() {2, 2, 2, 2, 2}
        Dim afNumSteps() As Single = New Single() {100, 300, 100, 100, 10}
        Dim afRelativeIncrement() As Single = New Single() {1, 1, 1, 1, 1}
        Dim abReversed() As Boolean = New Boolean() {False, False, False, False, False}

        Call InitializeSystem(enuSystemClass.enuSystemClassPattern)
        Call InitializeDescription("Selretia Horizontal Trendline Break", "WCI-HTLB", strSystemDescription)
        Call InitializeDisplaySettings(3, astrDisplayNames, aclrDisplayColors, aenuDisplayStyles, anDisplayWidths)
        ' The count of 5 must match the length of each parameter array.
        Call InitializeParameters(5, astrParameterTitle, aenuParamTypes, afDefaults)
        Call InitializeParameterDisplaySettings(afStart, afStop)
        Call InitializeOptimization(afIncrement, afNumSteps, afRelativeIncrement, abReversed)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Arguments follow the RunSignals order, where oDP sits between the inner threshold
        ' and the bump count. Cushion and inner threshold are rounded by CInt before use.
        RunSignals(0, oDP.NumRec - 1, ParameterValue(0), ParameterValue(1), CInt(ParameterValue(2)), CInt(ParameterValue(3)), oDP, ParameterValue(4), oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(nStartRec, nEndRec, ParameterValue(0), ParameterValue(1), CInt(ParameterValue(2)), CInt(ParameterValue(3)), oDP, ParameterValue(4), oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
    End Sub

    ''' <summary>
    ''' Only the CCI Periods entry sets the warmup. RunSignals waits twice that many records.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        'Return the warmup period for this system
        Return afMaxParam(0)
    End Function
    '************************************************
    ' HTLB Structure Pattern
    '************************************************
    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nCCIPeriods As Integer, ByVal nPivotSense As Integer, ByVal fCushion As Single, ByVal fInnerThreshold As Single, ByVal oDP As CNSDPBase, ByVal nBumpCount As Integer, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)
        Dim afCCI() As Single
        Dim nPivotDir As Integer
        ' Each bump stack holds 2 * nBumpCount + 2 entries, index 0 to 2n + 1, with index 1
        ' the newest pivot. Index 0 is never written and is only copied into 1 before 1 is
        ' overwritten. abBumpHLtoL and anBumpHLtoL hold the value and record of each peak;
        ' abBumpLHtoH and anBumpLHtoH do the same for each trough. For example, nBumpCount 2
        ' keeps indexes 0 to 5.
        Dim abBumpHLtoL(nBumpCount * 2 + 1) As Single
        Dim anBumpHLtoL(nBumpCount * 2 + 1) As Integer
        Dim abBumpLHtoH(nBumpCount * 2 + 1) As Single
        Dim anBumpLHtoH(nBumpCount * 2 + 1) As Integer
        Dim nPivotPriceLtoL As Single
        Dim nPivotPriceHtoH As Single
        Dim nPivotPrice As Single
        Dim nPivotDateHtoH As Integer
        Dim nPivotDateLtoL As Integer
        Dim nPivotDate As Integer
        Dim fInnerSpread As Single
        Dim bCCIDirUp As Boolean
        Dim bCCIDirDown As Boolean
        Dim UpSignalLine(nEndRec) As Single
        Dim DownSignalLine(nEndRec) As Single
        Dim nStudyLength As Integer
        Dim nStudyStartRec As Integer
        Dim nCount As Integer
        Dim nLastHTLB As Integer
        Dim bLtoLSignal As Boolean
        Dim bHtoHSignal As Boolean
        Dim i As Integer

        '********************************************************************
        ' Ensure that data are available for this record
        '********************************************************************
        nStudyLength = nEndRec - nStartRec + 1

        '********************************************************************
        ' Check to ensure that the start rec allows for this many prior records
        ' Declare the cci array and the necessary working variables
        '********************************************************************
        nStudyStartRec = nStartRec + (2 * nCCIPeriods)
        ' The loop reads i - 1 starting at nStudyStartRec, and this guard leaves at least two
        ' loop records.
        If nStudyStartRec >= nEndRec Then Exit Sub

        '*************************************************
        ' Calculate and save CCI
        '*************************************************
        If oIndicators.indCCI(nStartRec, nStudyLength, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nCCIPeriods, afCCI) = False Then Exit Sub
        ' This also sets afCCI(nStudyStartRec - 1) to 0, so the seed below compares the first
        ' study value with 0.
        For i = 0 To nStudyStartRec - 1
            afCCI(i) = 0
        Next i

        For i = 0 To nEndRec
            UpSignalLine(i) = 300
            DownSignalLine(i) = -300
        Next i

        '********************************************************************************
        ' Find initial pivot for zigzag indicator and
        '  Initial extreme before bump trendline may form - watch support and resistance 
        '********************************************************************************
        If afCCI(nStudyStartRec) > afCCI(nStudyStartRec - 1) Then
            nPivotDir = 1
            anBumpLHtoH(1) = nStudyStartRec - 1
            abBumpLHtoH(1) = afCCI(nStudyStartRec - 1) - 30
            nPivotPrice = afCCI(nStudyStartRec)
            nPivotDate = nStudyStartRec
        Else
            nPivotDir = -1
            anBumpHLtoL(1) = nStudyStartRec - 1
            abBumpHLtoL(1) = afCCI(nStudyStartRec - 1) + 30
            nPivotPrice = afCCI(nStudyStartRec)
            nPivotDate = nStudyStartRec
        End If

        For i = nStudyStartRec To nEndRec
            ' Both signal flags are cleared on every bar, so a bar that matches neither branch
            ' cannot reuse the previous bar's result.
            bLtoLSignal = False
            bHtoHSignal = False

            '***************************************
            ' Is this a positive bump trendline?
            '***************************************
            If afCCI(i) > afCCI(i - 1) And afCCI(i) > abBumpHLtoL(1) And bCCIDirDown = True Then
                ' Buy branch: the CCI rises above the newest peak while a new low has been
                ' recorded since the last buy.
                nPivotPriceHtoH = abBumpHLtoL(1)
                nLastHTLB = nBumpCount * 2
                '****************************************
                ' Yes - find the last bump which the CCI
                '  has stayed below - i.e the count back
                '  from which the CCI has remained below
                '****************************************
                For nCount = 2 To nBumpCount * 2
                    If afCCI(i) < abBumpHLtoL(nCount) Then
                        nLastHTLB = nCount
                        Exit For
                    Else
                        '************************************************
                        ' The CCI has risen above another trendline
                        ' The new line to test is that one above
                        '  which the CCI has remained below
                        '************************************************
                        nPivotPriceHtoH = Math.Max(nPivotPriceHtoH, abBumpHLtoL(nCount))
                    End If
                Next nCount
                '******************************************************
                ' Now that we know which trendline to test,
                '  determine the number of times that bumps within a
                '  certain range have been formed (as a measure of support/resistance)
                'Since we understand that CCI and price are not always
                '  perfectly correlated, we want to ensure that the CCI
                '  has 2 of its own last 3 minima registering as a support - 
                '  the first of which (n=1) is within our cushion or
                '  slightly beyond it (n=2)
                '******************************************************
                nPivotDateHtoH = 0
                If nLastHTLB > 1 Then
                    For nCount = 1 To Math.Min(nBumpCount * 2, nLastHTLB - 1)
                        If abBumpHLtoL(nCount) >= nPivotPriceHtoH - fCushion And anBumpLHtoH(nCount + 1) > nStudyStartRec Then nPivotDateHtoH = nPivotDateHtoH + 1
                    Next nCount
                End If
                ' The drawn level sits half the cushion below the line: (2 * 40 - 10) / 2 =
                ' 35.
                fInnerSpread = ((2 * nPivotPriceHtoH) - fCushion) / 2
                '*********************************************************************
                ' Have the conditions for forming a line been met? If so,
                ' Pivot date high to high will be at least BumpCount away from
                ' the last bump- there will be an appropriate pattern of price movements
                ' surrounding the pivot date and the CCI value at the pivot date will
                ' be near the 0% line
                '*********************************************************************
                bHtoHSignal = (nPivotDateHtoH >= nBumpCount And afCCI(i) > nPivotPriceHtoH And nPivotPriceHtoH > afCCI(i - 1) And bCCIDirDown = True)
                ' The level must lie strictly inside plus or minus fInnerThreshold, so only
                ' lines near zero qualify; 35 passes with the default of 50.
                bHtoHSignal = bHtoHSignal And (fInnerSpread < fInnerThreshold And fInnerSpread > -fInnerThreshold)
            ElseIf afCCI(i) < afCCI(i - 1) And afCCI(i) < abBumpLHtoH(1) And bCCIDirUp = True Then
                ' The sell branch mirrors the buy on the trough stack. The line is the lowest
                ' trough passed, troughs count if no more than the cushion above it, and the
                ' drawn level is half the cushion above; for example, -40 and 10 give -35.
                nPivotPriceLtoL = abBumpLHtoH(1)
                '****************************************
                ' Yes - find the last bump which the CCI
                '  has stayed above - i.e the count back
                '  from which the CCI has remained above
                '****************************************
                nLastHTLB = nBumpCount * 2
                For nCount = 2 To nBumpCount * 2
                    If afCCI(i) > abBumpLHtoH(nCount) Then
                        nLastHTLB = nCount
                        Exit For
                    Else
                        '************************************************
                        ' The CCI has fallen below another trendline
                        ' The new line to test is that one below
                        '  which the CCI has remained above
                        '************************************************
                        nPivotPriceLtoL = Math.Min(nPivotPriceLtoL, abBumpLHtoH(nCount))
                    End If
                Next nCount
                '******************************************************
                ' Now that we know which trendline to test,
                '  determine the number of times that bumps within a
                '  certain range have been formed (as a measure of support/resistance)
                'Since we understand that CCI and price are not always
                '  perfectly correlated, we want to ensure that the CCI
                '  has 2 of its own last 3 minima registering as a support - 
                '  the first of which (n=1) is within our cushion or
                '  slightly beyond it (n=2)
                '******************************************************
                nPivotDateLtoL = 0
                If nLastHTLB > 1 Then
                    For nCount = 1 To Math.Min(nBumpCount * 2, nLastHTLB - 1)
                        If abBumpLHtoH(nCount) <= nPivotPriceLtoL + fCushion And anBumpHLtoL(nCount + 1) > nStudyStartRec Then nPivotDateLtoL = nPivotDateLtoL + 1
                    Next nCount
                End If
                '*********************************************************************
                ' Have the conditions for forming a line been met? If so,
                ' Pivot date low to low will be at least BumpCount away from
                ' the last bump- there will be an appropriate pattern of price movements
                ' surrounding the pivot date and the CCI value at the pivot date will
                ' be near the 0% line
                '*********************************************************************
                fInnerSpread = ((2 * nPivotPriceLtoL) + fCushion) / 2
                bLtoLSignal = (nPivotDateLtoL >= nBumpCount And afCCI(i) < nPivotPriceLtoL And nPivotPriceLtoL < afCCI(i - 1) And bCCIDirUp = True)
                bLtoLSignal = bLtoLSignal And (fInnerSpread < fInnerThreshold And fInnerSpread > -fInnerThreshold)
            End If
            '****************************************
            ' Positive Bump Signal Crossed
            '****************************************
            If bHtoHSignal = True Then
                ' Clearing this flag blocks another buy until a new low is recorded in a down
                ' leg.
                bCCIDirDown = False
                Call oSignals.AddSignal(enuSignals.enuSignalsLong, i)
                If bPlot = True Then
                    Call oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, afCCI(i) - 20, enuPCDChartZone.enuChartZonePlot1)
                    ' The line runs from the record of the last counted peak to this bar, at
                    ' the drawn level. nLastHTLB comes from this bar's branch, since both
                    ' flags were cleared at the top of the loop.
                    Call oPlot.PlotFullLine(anBumpHLtoL(nLastHTLB - 1), fInnerSpread, i, fInnerSpread, anColor(1), anStyle(1), anWidth(1), DownSignalLine, UpSignalLine)
                End If
                '****************************************
                'Negative Bump Signal Crossed
                '****************************************
            ElseIf bLtoLSignal = True Then
                ' This blocks another sell until a new high is recorded in an up leg.
                bCCIDirUp = False
                Call oSignals.AddSignal(enuSignals.enuSignalsShort, i)
                If bPlot = True Then
                    Call oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, i, afCCI(i) + 20, enuPCDChartZone.enuChartZonePlot1)
                    Call oPlot.PlotFullLine(anBumpLHtoH(nLastHTLB - 1), fInnerSpread, i, fInnerSpread, anColor(2), anStyle(2), anWidth(2), DownSignalLine, UpSignalLine)
                End If
            End If
            '*****************************************************************
            ' Establish line patterns and extrema for the zig-zag indicator
            '*****************************************************************
            '******************************************************
            ' If the pivot direction is up
            '******************************************************
            If nPivotDir > 0 Then
                '*****************************************
                ' Is this record a new high? If so, update
                ' the pivot value and pivot date
                '*****************************************
                If afCCI(i) > nPivotPrice Then
                    ' The zigzag updates after the signal tests, so a pivot confirmed on this
                    ' bar only affects later bars. A new high extends the up leg and arms
                    ' sells.
                    nPivotPrice = afCCI(i)
                    nPivotDate = i
                    bCCIDirUp = True
                    '********************************************************
                    ' If I make it to this point, that means that I
                    ' had been heading up and have just reversed
                    ' direction by a certain amount- start heading down
                    '********************************************************
                ElseIf afCCI(i) < nPivotPrice - nPivotSense Then
                    '*****************************************************************
                    ' Shift the old values up the array and push the previous high
                    ' into the stack
                    '*****************************************************************
                    For nCount = nBumpCount * 2 + 1 To 1 Step -1
                        abBumpHLtoL(nCount) = abBumpHLtoL(nCount - 1)
                        anBumpHLtoL(nCount) = anBumpHLtoL(nCount - 1)
                    Next nCount
                    abBumpHLtoL(1) = nPivotPrice
                    anBumpHLtoL(1) = nPivotDate
                    '************************************************
                    ' Now get ready to track the next low
                    '************************************************
                    nPivotPrice = afCCI(i)
                    ' The next low is tracked starting from this bar.
                    nPivotDate = i
                    nPivotDir = -1
                End If
                '******************************************************
                ' If the pivot direction is down
                '******************************************************
            ElseIf nPivotDir < 0 Then
                '**************************************************
                ' Is this record a new low? If so, save the
                ' value of the bottom
                '**************************************************
                If afCCI(i) < nPivotPrice Then
                    ' A new low extends the down leg and arms buys.
                    nPivotPrice = afCCI(i)
                    nPivotDate = i
                    bCCIDirDown = True
                    '****************************************************
                    ' If I make it to this point, that means that I
                    ' had been heading down and have just reversed
                    ' direction by a certain amount- start heading up
                    '****************************************************
                ElseIf afCCI(i) > nPivotPrice + nPivotSense Then
                    '*****************************************************************
                    ' Shift the old values up the array and push the previous low
                    ' into the stack
                    '*****************************************************************
                    For nCount = nBumpCount * 2 + 1 To 1 Step -1
                        ' This mirrors the high case: a rise of more than nPivotSense above
                        ' the low pushes the low onto the trough stack.
                        abBumpLHtoH(nCount) = abBumpLHtoH(nCount - 1)
                        anBumpLHtoH(nCount) = anBumpLHtoH(nCount - 1)
                    Next nCount
                    abBumpLHtoH(1) = nPivotPrice
                    anBumpLHtoH(1) = nPivotDate
                    '***************************************************
                    ' Now get ready to reverse and track the maximum
                    ' expected price rise from here
                    '***************************************************
                    nPivotPrice = afCCI(i)
                    nPivotDate = i
                    nPivotDir = 1
                End If
            End If

        Next i

        '*****************************************************************
        ' DISPLAY
        '*****************************************************************
        If bPlot = True Then
            ' Clamping rewrites afCCI in place, so it must stay after the signal loop.
            For i = 0 To nEndRec
                If afCCI(i) > 300 Then afCCI(i) = 300
                If afCCI(i) < -300 Then afCCI(i) = -300
            Next i
            Call oPlot.PlotFullScaleAuto(DownSignalLine, UpSignalLine)
            Call oPlot.PlotFullIndicator(nStudyStartRec, oDP.NumRec - 1, afCCI, anColor(0), anStyle(0), anWidth(0), DownSignalLine, UpSignalLine)
        End If
    End Sub

End Class
