' Builds an Adaptive CCI crossover trading system on CSystemBase: the constructor registers the
' two period parameters, their optimization ranges and display settings, and both CreateSignals
' and CreatePlot run RunSignals. RunSignals gets the adaptive CCI series from
' CAdaptiveIndicatorLib for the record range, then GenerateSignalsCCI walks it with a small state
' machine and adds long and short signals to oSignals. Only the plot path then draws the scale,
' the CCI line from its first defined value, and the signals. The fixed levels -100 and +100 drive
' the signals and also serve as scale marks.
Imports System.Drawing
Imports EldeLin

Public Class CSystemAdaptCCIC
    Inherits CSystemBase

    Public Sub New()
        MyBase.New()

        Dim sDescription As String = "Crossings from above +100 to the downside constitute a short and crossings from below -100 to the upside constitute a long.  The period used for Adaptive CCI and crossover levels can be optimized."
        Dim sINDName() As String = {"Min Periods", _
                                    "Max Periods"}

        Dim objColor() As System.Drawing.Color = {Color.DarkGray, Color.DarkGray, Color.DarkGray}
        Dim objStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}

        Dim penmParamType() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}

        ' Parallel arrays indexed by parameter: slot 0 is Min Periods and slot 1 is Max Periods,
        ' the same slots RunSignals and ValidParameters read from mafParamValue.
        Dim afParamMin() As Single = {6, 50}
        Dim afParamStep() As Single = {2, 6}
        Dim afParamMax() As Single = {22, 100}
        Dim afParamDefault() As Single = {4, 8}

        Dim abOptimized() As Boolean = {False, False}
        Dim aOptimizePriority() As Single = {1, 2}
        Dim aOptimizePercent() As Single = {100, 100}

        MyBase.InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        MyBase.InitializeDescription("Adaptive Commodity Channel Index Crossover", "ACCI-C", sDescription)
        MyBase.InitializeDisplaySettings(1, Nothing, objColor, objStyle, Nothing)
        MyBase.InitializeParameters(sINDName.Length, sINDName, penmParamType, afParamMin)
        MyBase.InitializeParameterDisplaySettings(aOptimizePriority, aOptimizePercent, Nothing, Nothing, Nothing, Nothing)
        MyBase.InitializeOptimization(afParamStep, afParamMax, afParamDefault, abOptimized)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "an Adaptive CCI Crossover"
        End Get
    End Property

    ''' <summary>
    ''' Scales with the largest Max Periods tried; a maximum of 100 asks for 201 warm-up records.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return (CInt(afMaxParm(1)) * 2) + 1

    End Function


    ''' <summary>
    ''' Values are rounded with CInt, then checked in order (Min at least 1, Max at least 2, Min
    ''' strictly below Max); the first failing rule sets the message and returns False.
    ''' </summary>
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

    ''' <summary>
    ''' The plot pass always spans every record, 0 through NumRec - 1, and regenerates the signals
    ''' it draws.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim adblCCIP() As Single = Nothing

        Dim afScaleMinData(3) As Single
        Dim astrScaleMinLabel(3) As String

        Dim lEnd As Integer

        ' Get System Parameters
        Dim lMinPeriods As Integer = mafParamValue(0)
        Dim lMaxPeriods As Integer = mafParamValue(1)


        ' lEnd is a record count, not an index: records 10 through 19 give 10. An empty range or a
        ' negative start adds no signals and draws nothing.
        lEnd = (lEndRec - lStartRec) + 1
        If (lEnd <= 0 Or lStartRec < 0) Then Exit Sub

        Dim lReturnIndex As Integer

        Dim sngLevel1 As Single = -100
        Dim sngLevel2 As Single = 100

        Dim oIND As New CAdaptiveIndicatorLib

        If Not (oIND.indAdaptCCI(lStartRec, lEnd, lMinPeriods, lMaxPeriods, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, adblCCIP)) Then Exit Sub
        oIND = Nothing

        ' *** Generate Signals and Set Last Position
        lReturnIndex = GenerateSignalsCCI(sngLevel1, sngLevel2, adblCCIP, oSignals, lStartRec, lEndRec)

        If bPlot Then

            ' *** Indicator 1st Scale
            ' Set the Data for the 1st plot top
            afScaleMinData(0) = sngLevel1
            afScaleMinData(1) = sngLevel2

            astrScaleMinLabel(0) = System.Math.Round(sngLevel1).ToString
            astrScaleMinLabel(1) = System.Math.Round(sngLevel2).ToString
            afScaleMinData(2) = 0
            astrScaleMinLabel(2) = 0

            ' Plot Scale 
            oPlot.PlotFullScaleCustom(3, afScaleMinData, astrScaleMinLabel, adblCCIP, adblCCIP, True, oPlot.Palette(enuPCDPalette.enuPalScale))

            oPlot.PlotFullIndicator(lStartRec + lReturnIndex, lEndRec, adblCCIP, manLineColor(0), manLineStyle(0), manLineWidth(0), adblCCIP, adblCCIP)

            ' *** Plot all the signals 
            oPlot.PlotFullSignals(oSignals, adblCCIP, adblCCIP)

        End If

    End Sub

    ''' <summary>
    ''' Treats Single.MinValue as no value and returns the index of the first other value; if every
    ''' value is MinValue it returns 0 and adds no signals.
    ''' </summary>
    Private Shared Function GenerateSignalsCCI(ByVal fLevel1 As Single, ByVal flevel2 As Single, ByRef afData() As Single, ByVal oSignals As CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer) As Integer

        Dim bLongPossible As Boolean = True
        Dim bLongEntered As Boolean = False
        Dim bShortEntered As Boolean = False
        Dim bEntryMade As Boolean = False
        Dim bWasOverSold As Boolean = False
        Dim sngCCIEXT As Single = 0


        Dim lCurrentPos As Integer = 0
        Dim lStartIndex As Integer = 0
        Dim lLast As Integer = 0

        ' After this loop lLast points at the first defined value or lies past lEndRec.
        For lLast = lStartRec To lEndRec
            If afData(lLast) <> System.Single.MinValue Then
                Exit For
            End If
        Next lLast

        If lLast <= lEndRec Then

            sngCCIEXT = afData(lLast)
            lStartIndex = lLast
            lLast += 1

        End If

        ' Arming and firing are separate: a drop below fLevel1 arms a long, and a rise above
        ' flevel2 arms a short. The armed side fires when CCI crosses back through its level.
        ' Example: with a long armed, a previous value of -120 and a current value of -90 give a
        ' long at this bar, drawn at -100.
        Do While lLast <= lEndRec

            If Not bWasOverSold AndAlso bLongEntered AndAlso sngCCIEXT <= fLevel1 AndAlso afData(lLast) > fLevel1 Then

                bEntryMade = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lLast, fLevel1, enuPCDChartZone.enuChartZoneSystemPlot)
                lCurrentPos = 1
                bLongEntered = False
                bShortEntered = True

            ElseIf Not bWasOverSold AndAlso bShortEntered AndAlso sngCCIEXT >= flevel2 AndAlso afData(lLast) < flevel2 Then

                bEntryMade = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lLast, flevel2, enuPCDChartZone.enuChartZoneSystemPlot)
                lCurrentPos = 2
                bShortEntered = False
                bLongEntered = True

            ElseIf sngCCIEXT >= fLevel1 AndAlso afData(lLast) < fLevel1 Then

                If lCurrentPos = 1 OrElse bLongPossible Then

                    lCurrentPos = 0
                    bLongEntered = True

                    bLongPossible = False

                End If

            ElseIf sngCCIEXT <= flevel2 AndAlso afData(lLast) > flevel2 Then

                If lCurrentPos = 2 OrElse bLongPossible Then

                    lCurrentPos = 0
                    bShortEntered = True
                    bLongPossible = False

                End If

            End If

            ' A signal bar sets bWasOverSold, which blocks both signal branches on the next bar
            ' and is then cleared, so signals never fall on consecutive bars.
            If bEntryMade Then
                bWasOverSold = True
                bEntryMade = False
            ElseIf bWasOverSold Then
                bWasOverSold = False
            End If

            sngCCIEXT = afData(lLast)
            lLast += 1

        Loop

        Return lStartIndex

    End Function

End Class
