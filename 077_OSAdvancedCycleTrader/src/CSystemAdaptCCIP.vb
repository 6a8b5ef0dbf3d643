' Builds the Adaptive CCI peak system: the constructor registers Min and Max Periods with their
' ranges, and CreateSignals and CreatePlot both run RunSignals, which draws only on the plot path.
' RunSignals gets the adaptive CCI series, skips the first 2 × Max Periods − 1 records and hands
' the rest to GenerateSignalsCCIP. That routine fires a long when CCI turns up while below -100
' and a short when it turns down while above +100, each only after that side has been armed. The
' plot adds scale marks at -100, 0 and +100 and at the series' minimum and maximum.
Imports System.Drawing
Imports EldeLin

Public Class CSystemAdaptCCIP
    Inherits CSystemBase

    Public Sub New()
        MyBase.New()


        Dim sDescription As String = "The Adaptive Commodity Channel Index is an oscillator based on the average price " & _
                                     "over n periods.  The CCI-P system generates buy and sell signals when the Adaptive " & _
                                     "CCI oscillator moves above 100 and below -100, then reverses to form a pk."

        Dim sINDName() As String = {"Min Periods", _
                                    "Max Periods"}

        Dim objColor() As System.Drawing.Color = {Color.DarkGray}
        Dim objStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}

        Dim penmParamType() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}

        Dim afParamMin() As Single = {6, 50}
        Dim afParamStep() As Single = {5, 10}
        Dim afParamMax() As Single = {21, 100}
        Dim afParamDefault() As Single = {4, 8}

        Dim abOptimized() As Boolean = {False, False}
        Dim aOptimizePriority() As Single = {1, 2}
        Dim aOptimizePercent() As Single = {100, 100}

        MyBase.InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        MyBase.InitializeDescription("Adaptive Commodity Channel Index Peaks", "ACCI-P", sDescription)
        MyBase.InitializeDisplaySettings(1, Nothing, objColor, objStyle, Nothing)
        MyBase.InitializeParameters(sINDName.Length, sINDName, penmParamType, afParamMin)
        MyBase.InitializeParameterDisplaySettings(aOptimizePriority, aOptimizePercent, Nothing, Nothing, Nothing, Nothing)
        MyBase.InitializeOptimization(afParamStep, afParamMax, afParamDefault, abOptimized)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "an Adaptive Commodity Channel Index Peak"
        End Get
    End Property

    ''' <summary>
    ''' Twice the largest Max Periods; RunSignals itself skips 2 × Max Periods − 1 records before
    ''' scanning.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return CInt(afMaxParm(1)) * 2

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

        Dim lStart As Integer
        Dim lEnd As Integer
        Dim l1 As Integer
        Dim l2 As Integer

        Dim adblCCIP() As Single = Nothing

        Dim afScaleMinData(4) As Single
        Dim astrScaleMinLabel(4) As String
        Dim sngMax As Single
        Dim sngMin As Single

        ' Get System Parameters
        Dim lMinPeriods As Integer = mafParamValue(0)
        Dim lMaxPeriods As Integer = mafParamValue(1)

        lEnd = (lEndRec - lStartRec) + 1
        l1 = -100
        l2 = 100

        ' Besides an empty range, this rejects periods below their minimums and any range too
        ' short for the warm-up: with lStartRec 0 and Max Periods 50, lEndRec must be at least 99.
        If (lEnd <= 0 Or lMinPeriods < 1 Or lMaxPeriods < 2 Or lStartRec + (lMaxPeriods * 2) - 1 > lEndRec) Then Exit Sub

        Dim oIND As New CAdaptiveIndicatorLib

        If Not (oIND.indAdaptCCI(lStartRec, lEnd, lMinPeriods, lMaxPeriods, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, adblCCIP)) Then Exit Sub

        ' *** Generate Signals and Set Last Position
        GenerateSignalsCCIP(lStartRec + (lMaxPeriods * 2) - 1, lEndRec, l1, l2, adblCCIP, oSignals)

        If bPlot Then

            ' The minimum is taken only from the offset GetStartIndex returns onward, while the
            ' maximum spans the whole range.
            lStart = GetStartIndex(adblCCIP)
            sngMin = oIndicators.indMin(lStartRec + lStart, lEnd - lStart, adblCCIP)
            sngMax = oIndicators.indMax(lStartRec, lEnd, adblCCIP)

            ' *** Indicator 1st Scale
            ' Set the Data for the 1st plot top
            afScaleMinData(0) = l1
            astrScaleMinLabel(0) = l1

            afScaleMinData(1) = 0
            astrScaleMinLabel(1) = "0"

            afScaleMinData(2) = l2
            astrScaleMinLabel(2) = l2

            afScaleMinData(3) = sngMin
            astrScaleMinLabel(3) = ""

            afScaleMinData(4) = sngMax
            astrScaleMinLabel(4) = ""

            ' Plot Scale 
            oPlot.PlotFullScaleCustom(5, afScaleMinData, astrScaleMinLabel, adblCCIP, adblCCIP, True, oPlot.Palette(enuPCDPalette.enuPalScale))

            oPlot.PlotFullIndicator(lStartRec + lStart, lEndRec, adblCCIP, manLineColor(0), manLineStyle(0), manLineWidth(0), adblCCIP, adblCCIP)

            ' *** Plot all the signals 
            oPlot.PlotFullSignals(oSignals, adblCCIP, adblCCIP)

        End If

    End Sub

    ''' <summary>
    ''' A signal here needs only a turn while beyond the level, not a cross back through it, and its
    ''' marker sits at that bar's CCI value. Arming uses strict crossings: a previous value above
    ''' -100 and a current value below it arms a long.
    ''' </summary>
    Private Shared Sub GenerateSignalsCCIP(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lLevel1 As Integer, ByVal lLevel2 As Integer, ByRef afDest() As Single, ByVal oSignals As CSignalsBase)

        Dim bLongPossible As Boolean = True
        Dim bLongEntered As Boolean = False
        Dim bShortEntered As Boolean = False

        Dim bEntryMade As Boolean
        Dim bWasOverSold As Boolean

        Dim sngCCIEXT As Single
        Dim lCurrentPos As Integer = 0
        Dim lLast As Integer = lStartRec

        sngCCIEXT = afDest(lLast)
        lLast += 1

        Do While lLast <= lEndRec

            ' When was the most recent peak
            If (Not bWasOverSold AndAlso afDest(lLast) > sngCCIEXT AndAlso sngCCIEXT < lLevel1) And bLongEntered Then

                bEntryMade = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lLast, afDest(lLast), enuPCDChartZone.enuChartZoneSystemPlot)
                lCurrentPos = 1
                bLongEntered = False
                bShortEntered = True

            ElseIf (Not bWasOverSold AndAlso afDest(lLast) < sngCCIEXT AndAlso sngCCIEXT > lLevel2) And bShortEntered Then

                bEntryMade = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lLast, afDest(lLast), enuPCDChartZone.enuChartZoneSystemPlot)
                lCurrentPos = 2
                bLongEntered = True
                bShortEntered = False

            ElseIf sngCCIEXT > lLevel1 AndAlso afDest(lLast) < lLevel1 Then

                If lCurrentPos = 1 OrElse bLongPossible Then

                    lCurrentPos = 0
                    bLongEntered = True
                    bLongPossible = False

                End If

            ElseIf sngCCIEXT < lLevel2 AndAlso afDest(lLast) > lLevel2 Then

                If lCurrentPos = 2 OrElse bLongPossible Then

                    lCurrentPos = 0
                    bShortEntered = True
                    bLongPossible = False

                End If

            End If

            ' One-bar lockout: the bar after any signal cannot fire another, even if the turn
            ' continues.
            If bEntryMade Then
                bWasOverSold = True
                bEntryMade = False
            ElseIf bWasOverSold Then
                bWasOverSold = False
            End If

            sngCCIEXT = afDest(lLast)
            lLast += 1

        Loop

    End Sub

End Class
