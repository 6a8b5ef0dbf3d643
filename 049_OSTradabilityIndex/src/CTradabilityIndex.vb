' Computes a tradability index: short and long simple moving averages of the close mark crossover
' bars, pivot peaks and valleys from the data provider bound a span before each crossover, and
' per-bar risk and reward percentages over that span are summed at the crossover bar. A rolling
' lookback window averages those sums and divides their magnitude by the number of crossovers in
' the window. Plot and GetEntryFilterData both run PerformTICalculations, which chains
' GetCrossovers, GetPivots, GetRewardRisk and GetTIValues in that order, each filling arrays the
' next one reads.
Option Explicit On
Option Strict ON

Imports System.Drawing
Imports EldeLin


Public Class CTradabilityIndex
    Inherits CIndicatorBase
    '   Specific constants to the System.
    Private Const BASE_FACTOR = 20.0F           'Base Factor for the sums of Risk and Reward.
    Private Const PI = 3.14159265359F           'Pi.
    Private Const DEFAULT_TI_LEVEL = 70.0F      'Default level for the TI to cross. 

    '   Constructor for the class.
    Public Sub New()
        ' Registers as a level indicator; the description, display, parameter, display-range and
        ' optimization set-ups follow, each array sized to match the counts passed.
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        '   System descriptors.
        Call InitializeDescription("Tradability Index Filter", "TI", "")

        '   Display settings.
        Dim ColorsList(2) As Color
        Dim LineStyleList(2) As enuLineStyle

        ' Index 0 colours the index line, 1 the histogram and 2 the horizontal level line,
        ' matching the manLineColor indexes used in Plot.
        ColorsList(0) = Color.Red
        ColorsList(1) = Color.DarkGray
        ColorsList(2) = Color.DarkRed

        LineStyleList(0) = enuLineStyle.enuLineStyleSolid
        LineStyleList(1) = enuLineStyle.enuLineStyleSolid
        LineStyleList(2) = enuLineStyle.enuLineStyleSolid

        Call InitializeDisplaySettings(3, Nothing, ColorsList, LineStyleList, Nothing)

        '   Parameters.
        Dim ParamNames(3) As String
        Dim ParamTypes(3) As enuParamType
        Dim ParamDefaultValues(3) As Single

        ' Parameter order matters: the rest of the class reads mafParamValue(0) as the lookback,
        ' (1) as the short period, (2) as the long period and (3) as the level.
        ParamNames(0) = "Lookback Periods"
        ParamNames(1) = "Short Periods"
        ParamNames(2) = "Long Periods"
        ParamNames(3) = "TI Level"

        ParamTypes(0) = enuParamType.enuParamTypeInteger
        ParamTypes(1) = enuParamType.enuParamTypeInteger
        ParamTypes(2) = enuParamType.enuParamTypeInteger
        ParamTypes(3) = enuParamType.enuParamTypeFloat

        ParamDefaultValues(0) = 250
        ParamDefaultValues(1) = 10
        ParamDefaultValues(2) = BASE_FACTOR
        ParamDefaultValues(3) = DEFAULT_TI_LEVEL

        Call InitializeParameters(4, ParamNames, ParamTypes, ParamDefaultValues)

        '   Parameter display settings.
        Dim arrColSchs()() As Integer
        Dim ArrColLabels()() As String
        Dim ByArr(3) As Single
        Dim ToArr(3) As Single

        ' Each By/To pair gives a parameter's display step and upper bound; the lookback runs in
        ' steps of 50 up to 999 and the level up to 100.
        ByArr(0) = 50
        ByArr(1) = 1
        ByArr(2) = 1
        ByArr(3) = 1
        ToArr(0) = 999
        ToArr(1) = 300
        ToArr(2) = 300
        ToArr(3) = 100

        Call InitializeParameterDisplaySettings(ByArr, ToArr, Nothing, Nothing, arrColSchs, ArrColLabels)

        '   Optimization settings.
        Dim OptByArr(3) As Single
        Dim OptToArr(3) As Single
        Dim OptDecs(3) As Single
        Dim OptIncludeInOpt(3) As Boolean

        OptByArr(0) = 50
        OptByArr(1) = 2
        OptByArr(2) = 2
        OptByArr(3) = 1
        OptToArr(0) = 999
        OptToArr(1) = 300
        OptToArr(2) = 300
        OptToArr(3) = 100
        OptDecs(0) = 1
        OptDecs(1) = 1
        OptDecs(2) = 1
        OptDecs(3) = 1
        ' All four parameters are excluded from optimization, so the Opt ranges above only matter
        ' if these flags are turned on.
        OptIncludeInOpt(0) = False
        OptIncludeInOpt(1) = False
        OptIncludeInOpt(2) = False
        OptIncludeInOpt(3) = False

        Call InitializeOptimization(OptByArr, OptToArr, OptDecs, OptIncludeInOpt)
    End Sub


    '   Valid Parameters.
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Checks run in order and stop at the first failure; a failing branch leaves the function
        ' without a Return, so it yields False with sErrorDescription set. The lookback is not
        ' checked here; Plot and GetEntryFilterData guard it themselves.
        If mafParamValue(1) < 1 Then
            sErrorDescription = "Short Periods cannot be less than one (1)."
        ElseIf mafParamValue(2) < 1 Then
            sErrorDescription = "Long Periods cannot be less than one (1)."
        ElseIf mafParamValue(1) >= mafParamValue(2) Then
            sErrorDescription = "Short Periods cannot equal or be greater than Long Periods."
        ElseIf mafParamValue(3) < 1 Or mafParamValue(3) > 100 Then
            sErrorDescription = "Tradability level must be set between 1 and 100."
        Else
            Return True
        End If
    End Function


    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        ' Needs at least as many bars as each of the three periods and a positive lookback,
        ' otherwise nothing is drawn.
        If oDP.NumRec < mafParamValue(1) Then Exit Sub
        If oDP.NumRec < mafParamValue(2) Then Exit Sub
        If oDP.NumRec < mafParamValue(0) Then Exit Sub
        If mafParamValue(0) <= 0 Then Exit Sub

        Dim lEndRec As Integer = oDP.NumRec - 1
        Dim lStartRec As Integer = 0

        Dim afValues() As Single = New Single(lEndRec) {}
        Dim afLevels(6) As Single
        Dim asLevels(6) As String

        ' When pivots could not be obtained the values stay unfilled and nothing is plotted.
        Dim bRC As Boolean = PerformTICalculations(oDP, oIndicators, afValues)
        If Not bRC Then Return

        Dim afHistValues() As Single = Nothing
        Call SetupHistogram(lStartRec, lEndRec, afValues, afHistValues)
        ' The index line starts at the record equal to the lookback, one past lookback - 1, the
        ' first record GetTIValues fills.
        Call oPlot.PlotFullIndicator(CInt(mafParamValue(0)), lEndRec, afValues, manLineColor(0), manLineStyle(0), manLineWidth(0), afValues, afValues)

        ' The histogram is based at the TI level over all records, so only bars above the level
        ' show height.
        Call oPlot.PlotFullHistogram(0, lEndRec, mafParamValue(3), afHistValues, manLineColor(1), manLineStyle(1), manLineWidth(1), afValues, afValues)

        afLevels(0) = 100.0
        afLevels(1) = 80.0
        afLevels(2) = 60.0
        afLevels(3) = 40.0
        afLevels(4) = 20.0
        afLevels(5) = 0
        asLevels(0) = "100"
        asLevels(1) = "80"
        asLevels(2) = "60"
        asLevels(3) = "40"
        asLevels(4) = "20"
        asLevels(5) = "0"

        ' Draws a flat line at the TI level from record 0 to the last record.
        Call oPlot.PlotFullLine(0, mafParamValue(3), lEndRec, mafParamValue(3), manLineColor(2), manLineStyle(2), manLineWidth(2), afValues, afValues)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As System.Single, ByRef afShortIndicator() As System.Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' Each early exit returns False, the function's default value, leaving the output arrays
        ' and flag untouched.
        If oDP.NumRec < ParameterValue(1) Then Exit Function
        If oDP.NumRec < ParameterValue(2) Then Exit Function
        If oDP.NumRec < ParameterValue(0) Then Exit Function

        If ParameterValue(0) <= 0 Then Exit Function

        Dim lEndRec As Integer = oDP.NumRec - 1
        Dim afValue() As Single = New Single(lEndRec) {}
        Dim aSignal() As Object = New Object(lEndRec) {}
        Dim bRC As Boolean

        bRC = PerformTICalculations(oDP, oIndicators, afValue)

        ' The same series serves long and short filtering; the short array is a copy, so changing
        ' one does not alter the other.
        afLongIndicator = afValue
        afShortIndicator = CType(afLongIndicator.Clone, Single())
        bSeperateArrays = False

        Return bRC
    End Function

    ''' <summary>
    ''' Returns False when no pivot data could be obtained, in which case afValues is not written
    ''' and keeps the zeros the callers allocate.
    ''' </summary>
    Private Function PerformTICalculations(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afValues() As Single) As Boolean
        'purpose:   Peform calculations and manipulations of data to form
        '           and create the data for an Tradability Index.
        Dim lEndRec As Integer = oDP.NumRec - 1
        Dim lStartRec As Integer = 0

        Dim ShortCross() As Boolean = New Boolean(lEndRec) {}
        Dim LongCross() As Boolean = New Boolean(lEndRec) {}

        '   Local variables.
        Dim RewardPtValues() As Single = New Single(lEndRec) {}
        Dim RiskPtValues() As Single = New Single(lEndRec) {}
        Dim arrClose() As Single = New Single(lEndRec) {}
        Dim arrLow() As Single = New Single(lEndRec) {}
        Dim arrHigh() As Single = New Single(lEndRec) {}
        Dim Peaks() As Integer = New Integer(lEndRec) {}
        Dim Valleys() As Integer = New Integer(lEndRec) {}
        Dim arrShort() As Single = New Single(lEndRec) {}
        Dim arrLong() As Single = New Single(lEndRec) {}

        arrClose = oDP.ArrClose
        arrLow = oDP.ArrLow
        arrHigh = oDP.ArrHigh
        ' Short and long simple moving averages of the close, using parameters 1 and 2 as periods,
        ' feed the crossover search.
        Call oIndicators.indSimpleMovAvg(lStartRec, lEndRec + 1, arrClose, CInt(mafParamValue(1)), arrShort)
        Call oIndicators.indSimpleMovAvg(lStartRec, lEndRec + 1, arrClose, CInt(mafParamValue(2)), arrLong)
        Call GetCrossovers(lStartRec, lEndRec, arrShort, arrLong, LongCross, ShortCross)

        Dim bFound As Boolean = GetPivots(CType(oDP, CNSDPBase), Peaks, Valleys)

        '   Ensure we were able to get pivots.
        If bFound Then
            Call GetRewardRisk(lStartRec, lEndRec, arrClose, arrLow, arrHigh, LongCross, ShortCross, Peaks, Valleys, RiskPtValues, RewardPtValues)

            Call GetTIValues(lEndRec, RiskPtValues, RewardPtValues, LongCross, ShortCross, afValues)
        End If

        Return bFound
    End Function

    ''' <summary>
    ''' Tracks which average is on top: when afMovAvg1 is below afMovAvg2 it searches ahead for the
    ''' first bar where it is strictly above and marks a long crossover there, otherwise it searches
    ''' for the first bar strictly below and marks a short one. Equal values take the else branch
    ''' and count as neither crossing. Example: afMovAvg1 of 1,1,3,3,1 against a flat 2 marks long
    ''' at bar 2 and short at bar 4.
    ''' </summary>
    Private Sub GetCrossovers(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afMovAvg1() As Single, ByRef afMovAvg2() As Single, ByRef abCrossOverLong() As Boolean, ByRef abCrossOverShort() As Boolean)
        For i As Integer = lStartRec To lEndRec
            If afMovAvg1(i) < afMovAvg2(i) Then
                For j As Integer = i To lEndRec
                    If afMovAvg1(j) > afMovAvg2(j) Then
                        abCrossOverLong(j) = True
                        ' Setting i to j - 1 makes the outer loop resume at the crossover bar
                        ' itself; if no crossover is found i is untouched and the search repeats
                        ' from the next bar.
                        i = j - 1
                        Exit For
                    End If
                Next
            Else
                For j As Integer = i To lEndRec
                    If afMovAvg1(j) < afMovAvg2(j) Then
                        abCrossOverShort(j) = True
                        i = j - 1
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Requests medium-term pivot points with a 1 percent setting from the data provider; element 0
    ''' is taken as peaks and element 1 as valleys. Returns False, leaving the caller's arrays
    ''' unchanged, if the result or either array is missing or either length differs from NumRec,
    ''' since later steps index both by record.
    ''' </summary>
    Private Function GetPivots(ByVal oDP As CNSDPBase, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean
        Dim oOTDP As IOTDP = CType(oDP, IOTDP)
        Dim oCalcs As CCalculationsBase
        Dim afPercent(0) As Single
        afPercent(0) = 1

        oCalcs = CType(oOTDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermMedium, afPercent), CCalculationsBase)

        If oCalcs Is Nothing Then
            Return False
        ElseIf oCalcs.ArrayIntegerData(0) Is Nothing Or oCalcs.ArrayIntegerData(1) Is Nothing Then
            Return False
        ElseIf oCalcs.ArrayIntegerData(0).Length <> oDP.NumRec Or oCalcs.ArrayIntegerData(1).Length <> oDP.NumRec Then
            Return False
        End If
        anPeaks = oCalcs.ArrayIntegerData(0)
        anValleys = oCalcs.ArrayIntegerData(1)

        Return True
    End Function

    ''' <summary>
    ''' For each crossover bar, sums per-bar risk and reward over the span between its stored pivots
    ''' into afRisk and afReward at that bar; other bars are not written. A long crossover spans
    ''' from the valley record to the peak record, a short one from the peak to the valley. When the
    ''' start record lies after the end record the loop does not run and both sums are 0.
    ''' </summary>
    Private Sub GetRewardRisk(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afClose() As Single, ByRef afLow() As Single, ByRef afHigh() As Single, ByRef abCrossOverLong() As Boolean, ByRef abCrossOverShort() As Boolean, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afRisk() As Single, ByRef afReward() As Single)
        Dim fNewReward As Single
        Dim fVal As Single
        Dim fRisk As Single
        Dim fReward As Single
        Dim lPivotDay As Integer
        Dim lPreviousDay As Integer

        For i As Integer = lStartRec To lEndRec
            fReward = 0
            fRisk = 0

            If abCrossOverLong(i) Then
                ' Find previous day pivot.
                lPivotDay = GetPreviousPivot(i, False, anPeaks, anValleys)

                ' Find reward / risk.
                lPreviousDay = GetPreviousPivot(i, True, anPeaks, anValleys)
                ' Each bar j in the span is measured from its own close against the extremes from
                ' j + 1 to the end pivot.
                For j As Integer = lPivotDay To lPreviousDay
                    fVal = GetRisk(j, lPreviousDay, True, afClose(j), afLow, afHigh)
                    fNewReward = GetReward(j, lPreviousDay, True, afClose(j), afLow, afHigh)

                    fReward = fReward + fNewReward
                    fRisk = fRisk + fVal
                Next

                ' Get sum of values and quantity in period specified.
                afReward(i) = fReward
                afRisk(i) = fRisk
            ElseIf abCrossOverShort(i) Then
                ' Find previous day pivot.
                lPivotDay = GetPreviousPivot(i, True, anPeaks, anValleys)

                ' Find reward / risk.
                lPreviousDay = GetPreviousPivot(i, False, anPeaks, anValleys)
                For j As Integer = lPivotDay To lPreviousDay
                    fVal = GetRisk(j, lPreviousDay, False, afClose(j), afLow, afHigh)
                    fNewReward = GetReward(j, lPreviousDay, False, afClose(j), afLow, afHigh)

                    fReward = fReward + fNewReward
                    fRisk = fRisk + fVal
                Next

                ' Get sum of values and quantity in period specified.
                afReward(i) = fReward
                afRisk(i) = fRisk
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each bar from lookback - 1 on, sums risk and reward over the lookback bars ending there
    ''' and counts the crossover bars among them; earlier bars are not written. Means divide by the
    ''' full lookback, not by the count. Example: mean risk 3 and mean reward 4 give a magnitude of
    ''' 5; with 2 crossovers the value is 5 * 3.14159 / 2 * 20, about 157.1.
    ''' </summary>
    Private Sub GetTIValues(ByVal lEndRec As Integer, ByRef afRisk() As Single, ByRef afReward() As Single, ByRef abCrossOverLong() As Boolean, ByRef abCrossOverShort() As Boolean, ByRef afValues() As Single)
        Dim fSumRisk As Single
        Dim fSumReward As Single
        Dim fMeanRisk As Single
        Dim fMeanReward As Single
        Dim lCount As Integer
        For i As Integer = CInt(mafParamValue(0) - 1) To lEndRec
            fSumRisk = 0
            fSumReward = 0
            lCount = 0
            ' j runs back from i to i - lookback + 1, exactly lookback bars, which is why i starts
            ' at lookback - 1.
            For j As Integer = i To i - CInt(mafParamValue(0) - 1) Step -1
                ' Sum reward and risk measures
                fSumRisk = fSumRisk + afRisk(j)
                fSumReward = fSumReward + afReward(j)

                ' Count number of crossovers
                If abCrossOverLong(j) Or abCrossOverShort(j) Then
                    lCount = lCount + 1
                End If
            Next

            fMeanRisk = fSumRisk / mafParamValue(0)
            fMeanReward = fSumReward / mafParamValue(0)

            ' Calculate TI
            If lCount > 0 Then
                '   Determines the relationship of a reward point value to it's peer
                '   risk point value.  The resulting value is either positive (likely
                '   something good: or less of something bad), 0 or infinity.  Most importantly,
                '   this value can be measured and plotted historically to provide
                '   a controlled version of a given portion of price action.
                '   I = Sqrt(x^2 + y^2)*(PI/n)*k;
                '   I = Indicator
                '   x = Sum of all reward points divided by the lookback period
                '   y = Sum of all risk points divided by the lookback period
                '   n = Total number of crosses (both long and short) within the total lookback period
                '   k = The value of of the following equation = 20 (base factor)
                '   PI = 3.14159265359
                Dim temp As Double = Math.Sqrt(Math.Pow(-fMeanRisk, 2) + Math.Pow(-fMeanReward, 2))
                ' Negating the means before squaring has no effect; dividing by lCount means more
                ' crossovers in the window lower the index.
                afValues(i) = CType(temp * PI / lCount * BASE_FACTOR, Single)
            Else
                ' Risk and reward are only written at crossover bars, so a window without
                ' crossovers has zero sums and scores 0.
                afValues(i) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the record stored for the current bar in the peaks array when bLong is True and in the
    ''' valleys array otherwise; a stored -1 becomes record 0.
    ''' </summary>
    Private Function GetPreviousPivot(ByVal lCurrentRec As Integer, ByVal bLong As Boolean, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Integer
        Dim lPeakRec As Integer
        If bLong Then
            lPeakRec = anPeaks(lCurrentRec)
        Else
            lPeakRec = anValleys(lCurrentRec)
        End If
        If lPeakRec = -1 Then
            lPeakRec = 0
        End If
        Return lPeakRec
    End Function

    ''' <summary>
    ''' Long risk is the percentage drop from the close at lStartRec to the lowest low after it up
    ''' to lEndRec; short risk is how far that close sits below the highest high, in percent. The
    ''' extremes start at the close, so with positive prices the result is never negative. Example
    ''' long: close 50 and lowest later low 45 give 100 - 45/50*100 = 10. When the guard fails the
    ''' result stays 0.
    ''' </summary>
    Private Function GetRisk(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean, ByVal fCurrentClose As Single, ByRef afLow() As Single, ByRef afHigh() As Single) As Single
        Dim fTest2 As Single
        Dim fPivotPrice As Single = fCurrentClose
        Dim fHighestPrice As Single = fCurrentClose

        If bLong Then
            For i As Integer = lStartRec + 1 To lEndRec
                If afLow(i) < fPivotPrice Then
                    fPivotPrice = afLow(i)
                End If
            Next
        Else
            For i As Integer = lStartRec + 1 To lEndRec
                If afHigh(i) > fHighestPrice Then
                    fHighestPrice = afHigh(i)
                End If
            Next
        End If

        ' Reward risk.
        If fHighestPrice + fPivotPrice > 0 And fCurrentClose > 0 Then
            fTest2 = CType(100 - (CType(IIf(bLong, fPivotPrice / fCurrentClose, fCurrentClose / fHighestPrice), Single) * 100), Single)
        End If

        Return fTest2

    End Function

    ''' <summary>
    ''' Mirrors GetRisk with the opposite extremes: long reward compares the close with the highest
    ''' high after it, short reward compares the lowest low after it with the close. Example long:
    ''' close 50 and highest later high 55 give 100 - 50/55*100, about 9.09.
    ''' </summary>
    Private Function GetReward(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean, ByVal fCurrentClose As Single, ByRef afLow() As Single, ByRef afHigh() As Single) As Single
        Dim fTest1 As Single
        Dim fPivotPrice As Single = fCurrentClose
        Dim fHighestPrice As Single = fCurrentClose

        If bLong Then
            For i As Integer = lStartRec + 1 To lEndRec
                If afHigh(i) > fHighestPrice Then
                    fHighestPrice = afHigh(i)
                End If
            Next
        Else
            For i As Integer = lStartRec + 1 To lEndRec
                If afLow(i) < fPivotPrice Then
                    fPivotPrice = afLow(i)
                End If
            Next
        End If

        ' Reward risk.
        If fHighestPrice + fPivotPrice > 0 And fCurrentClose > 0 Then
            fTest1 = CType(100 - (CType(IIf(bLong, fCurrentClose / fHighestPrice, fPivotPrice / fCurrentClose), Single) * 100), Single)
        End If

        Return fTest1
    End Function

    ''' <summary>
    ''' Builds histogram bars based at the TI level: values at or below the level sit at the level
    ''' and show no height, while higher values are kept. Example with level 70: 85 stays 85 and 60
    ''' becomes 70.
    ''' </summary>
    Private Sub SetupHistogram(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afValues() As Single, ByRef afHistValues() As Single)
        ' ReDim gives the caller's variable a new array of lEndRec + 1 elements.
        ReDim afHistValues(lEndRec)
        For i As Integer = 0 To lEndRec
            ' Bars before the lookback bar, where the index line starts, stay at the level.
            If i < mafParamValue(0) Then
                afHistValues(i) = mafParamValue(3)
            ElseIf afValues(i) <= mafParamValue(3) Then
                afHistValues(i) = mafParamValue(3)
            Else
                afHistValues(i) = afValues(i)
            End If
        Next
    End Sub
End Class
