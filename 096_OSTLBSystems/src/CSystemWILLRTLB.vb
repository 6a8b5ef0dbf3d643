' Builds a trading system that runs the trendline pattern over Williams %R and turns its results
' into signals. The constructor merges three sets into one group of parallel arrays: the
' indicator's parameters and lines, the trendline user parameters and lines, and a system block.
' It then passes them to the base class. CreateSignals and CreatePlot resync the helpers and
' compute %R over every record. Both run the same signal chain, and CreatePlot also draws the
' indicator and its signals.
Imports System.Drawing
Imports EldeLin
Imports OSIndi

Public Class CSystemWILLRTLB
    Inherits CSystemBase

#Region "Private Members"
    Private mnSystemParms As Integer
    Private mnSystemLines As Integer
    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer

    ''' <summary>
    ''' Williams %R runs from -100 to 0, so the scale, the centre and both fallback thresholds are
    ''' negative.
    ''' </summary>
    Private Const mfLOWEST_VALUE As Single = -100  'Default lowest value for this parameter to be tested
    Private Const mfCENTER_VALUE As Single = -50  'Default center (initial) value for this parameter to be tested
    Private Const mfHIGHEST_VALUE As Single = 0  'Default highest value for this parameter to be tested
    Private Const mfINCREMENT_VALUE As Single = 10   'Default incremental value
    Private Const mfSHORT_ABOVE As Single = -50 'Use this value if short above cannot be determined automatically
    Private Const mfLONG_BELOW As Single = -50 'Use this value if long below cannot be determined automatically


    ''' <summary>
    ''' The helpers hold their own parameter values apart from the base class copy, so they are
    ''' resynced before each use.
    ''' </summary>
    Private moInd As New CWILLR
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

        ' Yields the system block sizes and the parameter and line structures used by
        ' LoadParameters and LoadLines.
        modTLBSystemUtils.PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, mnNumSystemParms, mnNumSystemLines, stParms, stLines)

        'Make sure to set this call to OverrideEditableParameters before NumSystemParameters is used where there are user editable parameters
        modTLBSystemUtils.OverrideEditableParameters(moTrendlines)

        ' With 1 indicator parameter, 2 trendline user parameters and a system block of 2, the
        ' total is 5 and mnSystemParms is 3. In that case entries 3 and 4 below are the
        ' short-above and long-below thresholds.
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

        ' Line layout follows the parameter order, so mnSystemLines indexes the first system line.
        nNumSystemLines = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines
        ReDim msGroupNames(nNumSystemLines - 1)
        ReDim moLineColors(nNumSystemLines - 1)
        ReDim moLineStyles(nNumSystemLines - 1)
        mnSystemParms = nNumSystemParameters - mnNumSystemParms
        mnSystemLines = nNumSystemLines - mnNumSystemLines

        modTLBSystemUtils.LoadParameters(moInd, moTrendlines, nNumSystemParameters, msParamNames, moParamTypes, sngP, sngFrom, sngTo, bEnabled, bEnableOpt, snIncr, msTTips, nGroupMap, nGroupID, stParms)
        modTLBSystemUtils.LoadLines(moInd, moTrendlines, nNumSystemLines, msGroupNames, moLineColors, moLineStyles, stLines)

        'Signal Parameters:
        sngFrom(0) = 6
        sngFrom(1) = 1
        sngFrom(2) = 2
        sngFrom(3) = -50
        sngFrom(4) = -100

        ' Entry 3 spans -50 to 0 and entry 4 spans -100 to -50, the upper and lower halves of the
        ' scale around the -50 centre, each stepped by 10.
        sngTo(0) = 38
        sngTo(1) = 7
        sngTo(2) = 4
        sngTo(3) = 0
        sngTo(4) = -50

        sngP(0) = 14
        sngP(1) = 7
        sngP(2) = 2
        sngP(3) = -50
        sngP(4) = -50

        ' Only entry 0, the %R period defaulting to 14 and stepping 6 to 38 by 4, is marked for
        ' optimisation.
        bEnableOpt(0) = True
        bEnableOpt(1) = False
        bEnableOpt(2) = False
        bEnableOpt(3) = False
        bEnableOpt(4) = False

        snIncr(0) = 4
        snIncr(1) = 1
        snIncr(2) = 1
        snIncr(3) = 10
        snIncr(4) = 10

        sDetailedDescription = moInd.Name & "-" & moTrendlines.Name
        sShortName = "WIL-TLB"
        ' Uses the indicator name when it has no description.
        sDescription = CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) & " - " & moTrendlines.Description

        ' The arrays are final before these calls, so the base class gets the overridden defaults
        ' and ranges.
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

        ' Must run before moInd is read so that the period matches the current system parameter.
        modTLBSystemUtils.WriteParametersBack(Me, moInd, moTrendlines)

        Dim sngShortAbove As Single
        Dim sngLongBelow As Single
        Dim nLoParam As Integer

        nLoParam = CInt(moInd.ParameterValue(0))

        sngShortAbove = Me.ParameterValue(mnSystemParms + 0)
        sngLongBelow = Me.ParameterValue(mnSystemParms + 1)

        ' %R is computed over all records rather than only the requested window. A False return
        ' skips signal creation.
        If oIndicators.indWillR(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nLoParam, sngLong) Then

            pb_Signal = modTLBSystemUtils.RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, bPlot, moTrendlines, moInd, sngLong)

            ' Narrows the trendline results with the two thresholds and the -50 centre before
            ' RecordSignals stores them.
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

        nLoParam = CInt(moInd.ParameterValue(0))

        sngShortAbove = Me.ParameterValue(mnSystemParms + 0)
        sngLongBelow = Me.ParameterValue(mnSystemParms + 1)

        ' Exits when the period is not positive or is longer than the data, for example period 14
        ' with 10 records.
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then
            Exit Sub
        End If

        If oDP.NumRec <= 0 Then
            Exit Sub
        End If

        If oIndicators.indWillR(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nLoParam, sngIndicator) Then

            ' Both bounds alias the %R array itself, so signals and pivots sit on the indicator
            ' line.
            sngChartHigh = sngIndicator
            sngChartLow = sngIndicator


            ' Runs the same chain as CreateSignals, but over every record and with oPlot supplied.
            pb_Signal = modTLBSystemUtils.RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, bPlot, moTrendlines, moInd, sngIndicator)

            pb_Signal = modTLBSystemUtils.FilterSignals(0, oDP.NumRec - 1, sngShortAbove, sngLongBelow, mfCENTER_VALUE, bPlot, oDP, sngIndicator, _
                pb_Signal)

            modTLBSystemUtils.RecordSignals(pb_Signal, oDP, oSignals, sngIndicator)


            ' The indicator is drawn first, then PlotSignals adds the filtered signals from the
            ' same arrays.
            Call moInd.Plot(oDP, oIndicators, oPlot, Nothing)

            modTLBSystemUtils.PlotSignals(pb_Signal, oDP, oSignals, oIndicators, oPlot, bPlot, moTrendlines, moInd, sngIndicator, sngChartHigh, sngChartLow, False)

            If bPlotPivots Then
                ' Uses the first trendline parameter and the first system line index for pivot
                ' drawing.
                modTLBSystemUtils.PlotPivots(sngIndicator, moTrendlines.ParameterValue(0), mnSystemLines, mnSystemLines, oPlot, oDP, _
                       manLineColor, manLineStyle, manLineWidth, sngChartHigh, sngChartLow, oIndicators)
            End If

        End If

    End Sub
#End Region

End Class
