' Builds a trading system that runs the trendline pattern over the Ultimate Oscillator and turns
' its results into signals. The constructor merges three sets into one group of parallel arrays:
' the oscillator's parameters and lines, the trendline pattern's user parameters and lines, and a
' block of system parameters and lines. It then hands those arrays to the base class.
' CreateSignals and CreatePlot both resync the two helper objects from the base parameters and
' compute the oscillator over every record. Both then run the RunSignals, FilterSignals,
' RecordSignals chain. CreatePlot also draws the oscillator and the filtered signals.
Imports System.Drawing
Imports EldeLin
Imports OSIndi

Public Class CSystemULTOTLB
    Inherits CSystemBase

#Region "Private Members"
    ''' <summary>
    ''' Index of the first system parameter: the total count minus the system block, so the system
    ''' parameters sit at the tail of the parameter array.
    ''' </summary>
    Private mnSystemParms As Integer
    ''' <summary>
    ''' Index of the first system line, found the same way from the line count.
    ''' </summary>
    Private mnSystemLines As Integer
    ''' <summary>
    ''' Sizes of the system parameter and line blocks; they are read after PrepTLBParms to size
    ''' every array below.
    ''' </summary>
    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer

    ''' <summary>
    ''' The oscillator runs from 0 to 100, and the centre value is also passed to FilterSignals.
    ''' </summary>
    Private Const mfLOWEST_VALUE As Single = 20  'Default lowest value for this parameter to be tested
    Private Const mfCENTER_VALUE As Single = 50  'Default center (initial) value for this parameter to be tested
    Private Const mfHIGHEST_VALUE As Single = 80  'Default highest value for this parameter to be tested
    Private Const mfINCREMENT_VALUE As Single = 10   'Default incremental value
    Private Const mfSHORT_ABOVE As Single = 50 'Use this value if short above cannot be determined automatically
    Private Const mfLONG_BELOW As Single = 50 'Use this value if long below cannot be determined automatically


    ''' <summary>
    ''' Each helper keeps its own parameter values while the base class keeps the merged set, so
    ''' WriteParametersBack must run before the helpers are read.
    ''' </summary>
    Private moInd As New CUltimateOscillator
    Private moTrendlines As New CPatternTrendlines
#End Region

#Region " Initialization "
    Public Sub New()
        Dim bEnabled() As Boolean, bEnableOpt() As Boolean, sngP() As Single, sngTo() As Single, sngFrom() As Single, snIncr() As Single
        Dim nGroupID() As Integer, nGroupMap()() As Integer
        Dim moLineColors() As System.Drawing.Color, moLineStyles() As enuLineStyle, moParamTypes() As enuParamType
        Dim msTTips()() As String, msGroupNames() As String
        Dim msParamNames() As String
        Dim nNumSystemParameters As Integer
        Dim nNumSystemLines As Integer
        Dim sDescription As String, sShortName As String, sDetailedDescription As String

        Dim stLines As modTLBSystemUtils.structLines
        Dim stParms As modTLBSystemUtils.structParms

        ' Takes the default range, step and fallback thresholds, and yields the block sizes plus
        ' the structures consumed by LoadParameters and LoadLines.
        modTLBSystemUtils.PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, mnNumSystemParms, mnNumSystemLines, stParms, stLines)

        'Make sure to set this call to OverrideEditableParameters before NumSystemParameters is used where there are user editable parameters
        modTLBSystemUtils.OverrideEditableParameters(moTrendlines)

        ' The count is indicator parameters plus trendline user parameters plus the system block.
        ' With 3, 2 and 2 the total is 7 and mnSystemParms is 5, so ParameterValue(5) and (6) are
        ' read as the short-above and long-below thresholds.
        nNumSystemParameters = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms
        ReDim msParamNames(nNumSystemParameters - 1)
        ReDim moParamTypes(nNumSystemParameters - 1)
        ReDim sngP(nNumSystemParameters - 1)
        ReDim sngTo(nNumSystemParameters - 1)
        ReDim sngFrom(nNumSystemParameters - 1)
        ReDim bEnabled(nNumSystemParameters - 1)
        ReDim bEnableOpt(nNumSystemParameters - 1)
        ReDim snIncr(nNumSystemParameters - 1)
        ReDim msTTips(nNumSystemParameters - 1)
        ReDim nGroupMap(nNumSystemParameters - 1)
        ReDim nGroupID(nNumSystemParameters - 1)

        ' Lines are counted the same way, so mnSystemLines indexes the first system line.
        nNumSystemLines = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines
        ReDim msGroupNames(nNumSystemLines - 1)
        ReDim moLineColors(nNumSystemLines - 1)
        ReDim moLineStyles(nNumSystemLines - 1)
        mnSystemParms = nNumSystemParameters - mnNumSystemParms
        mnSystemLines = nNumSystemLines - mnNumSystemLines

        modTLBSystemUtils.LoadParameters(moInd, moTrendlines, nNumSystemParameters, msParamNames, moParamTypes, sngP, sngFrom, sngTo, bEnabled, bEnableOpt, snIncr, msTTips, nGroupMap, nGroupID, stParms)
        modTLBSystemUtils.LoadLines(moInd, moTrendlines, nNumSystemLines, msGroupNames, moLineColors, moLineStyles, stLines)

        'Signal Parameters:
        sngFrom(0) = 3
        sngFrom(1) = 10
        sngFrom(2) = 20
        sngFrom(3) = 1
        sngFrom(4) = 2

        sngTo(0) = 9
        sngTo(1) = 22
        sngTo(2) = 36
        sngTo(3) = 7
        sngTo(4) = 4

        ' These assignments run after LoadParameters, so they replace its defaults for entries 0
        ' to 4 only. Entries 0 to 2 line up with the three periods read from moInd in
        ' CreateSignals, are optimisable, and default to 7, 14 and 28. Entries 3 and 4 stay fixed
        ' at 7 and 2.
        sngP(0) = 7
        sngP(1) = 14
        sngP(2) = 28
        sngP(3) = 7
        sngP(4) = 2

        bEnableOpt(0) = True
        bEnableOpt(1) = True
        bEnableOpt(2) = True
        bEnableOpt(3) = False
        bEnableOpt(4) = False

        snIncr(0) = 2
        snIncr(1) = 4
        snIncr(2) = 4
        snIncr(3) = 1
        snIncr(4) = 1

        sDetailedDescription = moInd.Name & "-" & moTrendlines.Name
        sShortName = "UTO-TLB"
        ' Uses the indicator name when it has no description.
        sDescription = CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) & " - " & moTrendlines.Description

        ' Every array is filled before these calls, so the base class receives the final defaults,
        ' ranges and steps.
        Call MyBase.InitializeDescription(sDetailedDescription, sShortName, sDescription)
        Call MyBase.InitializeParameters(nNumSystemParameters, msParamNames, moParamTypes, sngP)
        Call MyBase.InitializeDisplaySettings(nNumSystemLines, msGroupNames, moLineColors, moLineStyles)
        Call MyBase.InitializeParameterDisplaySettings(sngFrom, sngTo, bEnabled, nGroupID, nGroupMap, msTTips)
        Call MyBase.InitializeOptimization(sngFrom, sngTo, snIncr, bEnableOpt)
    End Sub
#End Region

#Region " CreateSignals "
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sngLong() As Single
        Dim pb_Signal As CPatternBase.TypePatternResult()
        Dim bPlot As Boolean = False
        Dim bEnterOnClose As Boolean = True

        ' Runs first so that the periods read from moInd below match the values currently set on
        ' this system.
        modTLBSystemUtils.WriteParametersBack(Me, moInd, moTrendlines)

        Dim sngShortAbove As Single
        Dim sngLongBelow As Single
        Dim nLoParam As Integer
        Dim nMdParam As Integer
        Dim nHiParam As Integer

        nLoParam = CInt(moInd.ParameterValue(0))
        nMdParam = CInt(moInd.ParameterValue(1))
        nHiParam = CInt(moInd.ParameterValue(2))

        sngShortAbove = Me.ParameterValue(mnSystemParms + 0)
        sngLongBelow = Me.ParameterValue(mnSystemParms + 1)

        ' The oscillator is computed over all records, not only nStartRec to nEndRec. If the call
        ' returns False, nothing is recorded.
        If oIndicators.indUltimateOscillator(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nLoParam, nMdParam, nHiParam, sngLong) Then

            pb_Signal = modTLBSystemUtils.RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, bPlot, moTrendlines, moInd, sngLong)

            ' The trendline results are narrowed using the two thresholds, the 50 centre and
            ' enter-on-close, then RecordSignals writes them to oSignals.
            pb_Signal = modTLBSystemUtils.FilterSignals(nStartRec, nEndRec, sngShortAbove, sngLongBelow, mfCENTER_VALUE, bEnterOnClose, oDP, sngLong, _
                pb_Signal)

            modTLBSystemUtils.RecordSignals(pb_Signal, oDP, oSignals, sngLong)
        End If
    End Sub
#End Region

#Region " CreatePlot "
    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim pb_Signal As CPatternBase.TypePatternResult()
        Dim sngIndicator() As Single
        Dim sngChartHigh() As Single, sngChartLow() As Single
        Dim bPlot As Boolean = True
        Dim bPlotPivots As Boolean = False
        modTLBSystemUtils.WriteParametersBack(Me, moInd, moTrendlines)

        modTLBSystemUtils.WriteLinesBack(Me, moInd, moTrendlines)

        Dim sngShortAbove As Single
        Dim sngLongBelow As Single
        Dim nLoParam As Integer
        Dim nMdParam As Integer
        Dim nHiParam As Integer

        nLoParam = CInt(moInd.ParameterValue(0))
        nMdParam = CInt(moInd.ParameterValue(1))
        nHiParam = CInt(moInd.ParameterValue(2))

        sngShortAbove = Me.ParameterValue(mnSystemParms + 0)
        sngLongBelow = Me.ParameterValue(mnSystemParms + 1)

        ' Stops before computing when the first period is not positive or exceeds the record
        ' count, for example a 7-bar period with 5 records.
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then
            Exit Sub
        End If

        If oDP.NumRec <= 0 Then
            Exit Sub
        End If

        If oIndicators.indUltimateOscillator(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nLoParam, nMdParam, nHiParam, sngIndicator) Then

            ' Both chart bounds refer to the same array as sngIndicator, not copies, so marks are
            ' placed on the oscillator line itself.
            sngChartHigh = sngIndicator
            sngChartLow = sngIndicator


            ' Same chain as CreateSignals, but it covers every record and is given oPlot with
            ' bPlot True.
            pb_Signal = modTLBSystemUtils.RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, bPlot, moTrendlines, moInd, sngIndicator)

            pb_Signal = modTLBSystemUtils.FilterSignals(0, oDP.NumRec - 1, sngShortAbove, sngLongBelow, mfCENTER_VALUE, bPlot, oDP, sngIndicator, _
                pb_Signal)

            modTLBSystemUtils.RecordSignals(pb_Signal, oDP, oSignals, sngIndicator)

            ' Draws the oscillator, then PlotSignals overlays the filtered signals using the same
            ' arrays.
            Call moInd.Plot(oDP, oIndicators, oPlot, Nothing)

            modTLBSystemUtils.PlotSignals(pb_Signal, oDP, oSignals, oIndicators, oPlot, bPlot, moTrendlines, moInd, sngIndicator, sngChartHigh, sngChartLow, False)

            ' Pivot drawing takes the first trendline parameter and the first system line index
            ' for its line settings.
            If bPlotPivots Then
                modTLBSystemUtils.PlotPivots(sngIndicator, moTrendlines.ParameterValue(0), mnSystemLines, mnSystemLines, oPlot, oDP, _
                       manLineColor, manLineStyle, manLineWidth, sngChartHigh, sngChartLow, oIndicators)
            End If

        End If

    End Sub
#End Region


End Class
