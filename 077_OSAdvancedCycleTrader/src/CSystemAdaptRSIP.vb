' Builds the Adaptive RSI peak system with four parameters: Min and Max Periods and a low and high
' threshold. CreateSignals and CreatePlot both run RunSignals, which gets the adaptive RSI series
' from CAdaptiveIndicatorLib, skips the first Max Periods records and passes the rest to
' GenerateSignalsRSIP. That routine arms a side when RSI crosses below the low threshold or above
' the high one, then fires once RSI turns back. Only the plot path builds per-record minimum and
' maximum arrays and draws the scale, the RSI line and the signals against them.
Imports System.Drawing
Imports EldeLin

Public Class CSystemAdaptRSIP
    Inherits CSystemBase

    Public Sub New()
        MyBase.New()

        Dim sDescription As String = "The Adaptive Relative Strength Index is an oscillator that measures price strength " & _
                                     "relative to the last n periods.  The ARSI-P system generates buy and sell signals " & _
                                     "when the oscillator crosses the upper and lower thresholds, then reverses direction."

        Dim sINDName() As String = {"Min Periods", _
                                    "Max Periods", _
                                    "Low Level", _
                                    "High Level"}

        Dim objColor() As System.Drawing.Color = {Color.DarkGray}
        Dim objStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}

        Dim penmParamType() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}

        ' Slots 2 and 3 are the low and high thresholds, typed as floats; each has equal minimum
        ' and maximum and a step of 0.
        Dim afParamMin() As Single = {6, 50, 30, 70}
        Dim afParamStep() As Single = {5, 10, 0, 0}
        Dim afParamMax() As Single = {21, 100, 30, 70}
        Dim afParamDefault() As Single = {4, 8, 0, 0}

        Dim abOptimized() As Boolean = {False, False, False, False}
        Dim aOptimizePriority() As Single = {1, 2, 5, 60}
        Dim aOptimizePercent() As Single = {100, 100, 40, 95}

        MyBase.InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        MyBase.InitializeDescription("Adaptive Relative Strength Index Peaks", "ARSI-P", sDescription)
        MyBase.InitializeDisplaySettings(1, Nothing, objColor, objStyle, Nothing)
        MyBase.InitializeParameters(sINDName.Length, sINDName, penmParamType, afParamMin)
        MyBase.InitializeParameterDisplaySettings(aOptimizePriority, aOptimizePercent, Nothing, Nothing, Nothing, Nothing)
        MyBase.InitializeOptimization(afParamStep, afParamMax, afParamDefault, abOptimized)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "an Adaptive Relative Strength Index Peak"
        End Get
    End Property

    ''' <summary>
    ''' Equals the largest Max Periods tried, the same count RunSignals skips before scanning; a
    ''' value of 100 gives 100.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return afMaxParm(1)

    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If CInt(mafParamValue(0)) < 1 Then
            sErrorDescription = "Min Periods cannot be less than one (1)."
            Return False
        End If

        If CInt(mafParamValue(1)) < 2 Then
            sErrorDescription = "Max Periods cannot be less than two (2)."
            Return False
        End If

        If CInt(mafParamValue(0)) >= CInt(mafParamValue(1)) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
            Return False
        End If

        Return True

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim adblRSI() As Single = Nothing

        Dim adblMax() As Single
        Dim adblMin() As Single

        Dim afScaleMinData(3) As Single
        Dim astrScaleMinLabel(3) As String
        Dim sngMax As Single
        Dim sngMin As Single
        Dim lEnd As Integer

        ' Get System Parameters
        Dim lMinPeriods As Integer = mafParamValue(0)
        Dim lMaxPeriods As Integer = mafParamValue(1)
        ' The thresholds come from parameters, so both the signal levels and the two scale marks
        ' follow whatever values are set.
        Dim sngLevel1 As Single = mafParamValue(2)
        Dim sngLevel2 As Single = mafParamValue(3)


        lEnd = (lEndRec - lStartRec) + 1
        ' Needs more records than Max Periods: with Max Periods 50 at least 51 records must be in
        ' range, and the scan seeds its previous value at lStartRec + 50.
        If (lEnd <= 0 Or lMinPeriods < 1 Or lMaxPeriods < 2 Or lEnd <= lMaxPeriods) Then Exit Sub

        Dim oIND As New CAdaptiveIndicatorLib

        If Not (oIND.indAdaptRelStrengthIndex(lStartRec, lEnd, lMinPeriods, lMaxPeriods, oDP.ArrClose, adblRSI)) Then Exit Sub
        oIND = Nothing

        GenerateSignalsRSIP(lStartRec + lMaxPeriods, lEndRec, sngLevel1, sngLevel2, adblRSI, oSignals)

        If bPlot Then

            ' adblMin starts at zero for every record and adblMax is set to 100 across the range.
            ' Both are passed with the RSI series to indMinArray and indMaxArray, and the returned
            ' arrays become the per-record bounds for the scale, the line and the signal markers.
            adblMin = New Single(lEndRec) {}
            adblMax = New Single(lEndRec) {}

            For lIndex As Integer = lStartRec To lEndRec
                adblMax(lIndex) = 100
            Next lIndex

            adblMin = oIndicators.indMinArray(lStartRec, lEnd, adblMin, adblRSI)
            adblMax = oIndicators.indMaxArray(lStartRec, lEnd, adblMax, adblRSI)

            ' *** Indicator 2nd Scale 
            Dim lStart As Integer = GetStartIndex(adblRSI)
            sngMin = oIndicators.indMin(lStartRec + lStart, lEnd - lStart, adblRSI)
            sngMax = oIndicators.indMax(lStartRec, lEnd, adblRSI)

            If sngMin = sngMax Then
                sngMin -= 1
                sngMax += 1
            End If

            ' Set the Data for the 1st plot top
            afScaleMinData(0) = sngLevel1
            astrScaleMinLabel(0) = sngLevel1
            afScaleMinData(1) = sngLevel2
            astrScaleMinLabel(1) = sngLevel2

            oPlot.PlotFullScaleCustom(2, afScaleMinData, astrScaleMinLabel, adblMin, adblMax, False, oPlot.Palette(enuPCDPalette.enuPalScale))
            oPlot.PlotFullIndicator(lStartRec + lStart, lEndRec, adblRSI, manLineColor(0), manLineStyle(0), manLineWidth(0), adblMin, adblMax)

            ' *** Plot all the signals 

            oPlot.PlotFullSignals(oSignals, adblMin, adblMax)

        End If

    End Sub

    ''' <summary>
    ''' fLevel1 is the low threshold and fLevel2 the high one; both are only read. lCurrentPos and
    ''' bWasOverSold start at their defaults, 0 and False. Nothing runs when lStartRec is past
    ''' lEndRec.
    ''' </summary>
    Private Shared Sub GenerateSignalsRSIP(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fLevel1 As Single, ByRef fLevel2 As Single, ByRef afDest() As Single, ByVal oSignals As CSignalsBase)

        Dim bLongPossible As Boolean = True
        Dim bLongEntered As Boolean = False
        Dim bShortEntered As Boolean = False

        Dim bEntryMade As Boolean
        Dim bWasOverSold As Boolean

        Dim sngRSIEXT As Single
        Dim lCurrentPos As Integer

        ' Verify Starting Index
        Dim lLast As Integer = lStartRec
        If lLast <= lEndRec Then
            sngRSIEXT = afDest(lLast)
            lLast += 1
        End If

        Do While lLast <= lEndRec

            ' Example with thresholds 30 and 70 and a long armed: a previous value of 25 and a
            ' current value of 28 is an upturn below 30, so a long is added here with its marker
            ' at 28, and a short is armed.
            If Not bWasOverSold AndAlso bLongEntered AndAlso sngRSIEXT < fLevel1 AndAlso afDest(lLast) > sngRSIEXT Then

                bEntryMade = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lLast, afDest(lLast), enuPCDChartZone.enuChartZoneSystemPlot)
                lCurrentPos = 1
                bLongEntered = False
                bShortEntered = True

            ElseIf Not bWasOverSold AndAlso bShortEntered AndAlso sngRSIEXT > fLevel2 AndAlso afDest(lLast) < sngRSIEXT Then

                bEntryMade = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lLast, afDest(lLast), enuPCDChartZone.enuChartZoneSystemPlot)
                lCurrentPos = 2
                bLongEntered = True
                bShortEntered = False

            ElseIf sngRSIEXT > fLevel1 AndAlso afDest(lLast) < fLevel1 Then

                If lCurrentPos = 1 OrElse bLongPossible Then

                    lCurrentPos = 0
                    bLongEntered = True
                    bLongPossible = False

                End If

            ElseIf sngRSIEXT < fLevel2 AndAlso afDest(lLast) > fLevel2 Then

                If lCurrentPos = 2 OrElse bLongPossible Then

                    lCurrentPos = 0
                    bShortEntered = True
                    bLongPossible = False

                End If

            End If

            ' A signal bar sets bWasOverSold so the next bar cannot fire; the bar after that
            ' clears it.
            If bEntryMade Then
                bWasOverSold = True
                bEntryMade = False
            ElseIf bWasOverSold Then
                bWasOverSold = False
            End If

            ' The current value becomes the previous value for the next bar's comparisons.
            sngRSIEXT = afDest(lLast)
            lLast += 1

        Loop

    End Sub

End Class
