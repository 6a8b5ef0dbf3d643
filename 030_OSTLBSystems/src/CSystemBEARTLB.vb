Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSIndi

''' <summary>
''' Bear-power indicator paired with trendline-break detection. The system's own parameters and
''' lines sit after those of the indicator and trendlines, so they are read at mnSystemParms + 0 and
''' + 1.
''' </summary>
Public Class CSystemBEARTLB
    Inherits CSystemBase

    ''' <summary>
    ''' Index of the first system-owned parameter and line in the combined lists, set once in New.
    ''' </summary>
    Private mnSystemParms As Integer
    Private mnSystemLines As Integer
    ''' <summary>
    ''' Counts of system-owned parameters and lines. They get no value in this class except through
    ''' PrepTLBParms, which New calls before summing the totals.
    ''' </summary>
    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer

    ''' <summary>
    ''' Handed to PrepTLBParms as center, lowest, highest and increment, in that order.
    ''' </summary>
    Private Const mfLOWEST_VALUE As Single = -2
    Private Const mfCENTER_VALUE As Single = 0
    Private Const mfHIGHEST_VALUE As Single = 2
    Private Const mfINCREMENT_VALUE As Single = 1
    
    ''' <summary>
    ''' mfLONG_BELOW is also passed to FilterSignals in CreateSignals, while CreatePlot passes a
    ''' literal 0 there, so the two agree only while this stays 0.
    ''' </summary>
    Private Const mfSHORT_ABOVE As Single = 0
    Private Const mfLONG_BELOW As Single = 0

    ''' <summary>
    ''' Kept for the object's lifetime; each run calls WriteParametersBack on them before reading
    ''' their values.
    ''' </summary>
    Private moInd As New CBearPower
    Private moTrendlines As New CPatternTrendlines

    ''' <summary>
    ''' Builds the combined parameter and line lists. PrepTLBParms and OverrideEditableParameters
    ''' come first because the totals below read mnNumSystemParms and moTrendlines.NumUserParms.
    ''' </summary>
    Public Sub New()

        Dim nNumParms As Integer
        Dim nNumLines As Integer

        ' Variables to contain the parameters and plot characteristics
        Dim abCanOptimize() As Boolean
        Dim abIntegerOnly() As Boolean
        Dim afIncrement() As Single
        Dim afDefault() As Single
        Dim afMinimum() As Single
        Dim afMaximum() As Single
        Dim anTypeNums() As Integer
        Dim anOptions()() As Integer
        Dim asOptions()() As String
        Dim asLineNames() As String
        Dim aenuParamTypes() As enuParamType
        Dim aenuDefaultStyles() As enuLineStyle
        Dim aoDefaultColors() As System.Drawing.Color
        Dim asParamNames() As String

        Dim oSysLine As structLines
        Dim oSysparam As structParms

        ' Initialize system variables
        PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, _
                mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, _
                mnNumSystemParms, mnNumSystemLines, oSysparam, oSysLine)

        ' Override pattern defaults
        OverrideEditableParameters(moTrendlines)

        ' Add pattern parameters to indicator creating systems's parameters
        nNumParms = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms

        ' Redim as necessary
        ReDim asParamNames(nNumParms - 1)
        ' Every parameter array has the same length, so one index names the same parameter in all
        ' of them.
        ReDim aenuParamTypes(nNumParms - 1)
        ReDim afDefault(nNumParms - 1)
        ReDim afMinimum(nNumParms - 1)
        ReDim afMaximum(nNumParms - 1)
        ReDim abIntegerOnly(nNumParms - 1)
        ReDim abCanOptimize(nNumParms - 1)
        ReDim afIncrement(nNumParms - 1)
        ReDim asOptions(nNumParms - 1)
        ReDim anOptions(nNumParms - 1)
        ReDim anTypeNums(nNumParms - 1)

        ' Get number of lines and line names
        nNumLines = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines

        ReDim asLineNames(nNumLines - 1)
        ReDim aoDefaultColors(nNumLines - 1)
        ReDim aenuDefaultStyles(nNumLines - 1)

        ' Example: with 1 indicator, 4 trendline and 2 system parameters, nNumParms is 7 and
        ' mnSystemParms is 5, so the system values sit at 5 and 6.
        mnSystemParms = nNumParms - mnNumSystemParms
        mnSystemLines = nNumLines - mnNumSystemLines

        LoadParameters(moInd, moTrendlines, nNumParms, asParamNames, aenuParamTypes, afDefault, afMinimum, afMaximum, _
                abIntegerOnly, abCanOptimize, afIncrement, asOptions, anOptions, anTypeNums, oSysparam)
        ' Load lines
        LoadLines(moInd, moTrendlines, nNumLines, asLineNames, aoDefaultColors, aenuDefaultStyles, oSysLine)

        ' Set optimization range 1 to 100, stepsize 4
        afMinimum(0) = 1
        afMinimum(1) = 1
        afMinimum(2) = 1
        afMaximum(0) = 100
        afMaximum(1) = 100
        afMaximum(2) = 100
        afIncrement(0) = 4
        afIncrement(1) = 4
        afIncrement(2) = 4
        ' ----------------------------------------------------------------

        ' Initialize system description
        Dim sSystemName As String
        Dim sSystemLabel As String
        Dim sSystemDescription As String
        sSystemName = moInd.Name & "-" & moTrendlines.Name
        sSystemLabel = "BEAR-TLB"
        ' IIf returns Object, hence CStr; an empty indicator description falls back to its name.
        sSystemDescription = CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) & " - " & moTrendlines.Description
        InitializeDescription(sSystemName, sSystemLabel, sSystemDescription)

        ' Initialize parameters
        InitializeParameters(nNumParms, asParamNames, aenuParamTypes, afDefault)
        ' Initialize plot behavior characteristics
        InitializeDisplaySettings(nNumLines, asLineNames, aoDefaultColors, aenuDefaultStyles, Nothing)
        ' Set parameter display characteristics and optimization ranges
        InitializeParameterDisplaySettings(afMinimum, afMaximum, abIntegerOnly, anTypeNums, anOptions, asOptions)
        ' Picks up the ranges overridden above.
        InitializeOptimization(afMinimum, afMaximum, afIncrement, abCanOptimize)

    End Sub

    ''' <summary>
    ''' Bear power is computed from lows and closes over every record, not just nStartRec to
    ''' nEndRec, then signals are detected, filtered and recorded within the range. If indBearPower
    ''' returns False, nothing is recorded.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        ' Called only by single system run, not by optimizer
        Dim afBPResults() As Single                               ' bear power indicator values
        Dim aoPatternResults() As CPatternBase.TypePatternResult   ' trendline pattern array
        Dim bDoUpright As Boolean = False                  ' signal selection - upright 
        Dim bDoInverted As Boolean = True                  ' signal selection - inverted
        Dim fHighThresh As Single
        Dim fLowThresh As Single
        Dim nLookbackPeriod As Integer
        ' With oPlot Nothing and bPlot False, RunSignals is asked to draw nothing.
        Dim oPlot As CSystemPlotBase = Nothing ' Plot object, null for strategy execution, not null for plot
        Dim bPlot As Boolean                              ' Whether to run trendline plot routines

        ' Load pattern and indicator names
        bPlot = False
        ' Must run before moInd.ParameterValue is read below.
        WriteParametersBack(Me, moInd, moTrendlines)
        ' CInt rounds half to even, so a lookback of 12.5 becomes 12 and 13.5 becomes 14.
        nLookbackPeriod = CInt(moInd.ParameterValue(0))

        ' CreatePlot reads these same two parameters as fLongBelow and fShortAbove and passes them
        ' to FilterSignals in the same positions, so signals here match the plotted ones.
        fHighThresh = Me.ParameterValue(mnSystemParms + 0)
        fLowThresh = Me.ParameterValue(mnSystemParms + 1)

        ' Run the bearpower and trend line patterns, return indicator array and pattern array.
        If oIndicators.indBearPower(0, oDP.NumRec, oDP.ArrLow(), oDP.ArrClose(), nLookbackPeriod, _
                        afBPResults) Then

            ' Run trendline engine and record signals
            aoPatternResults = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, oPlot, bPlot, _
                                          moTrendlines, moInd, afBPResults)
            ' Filter signals using datagen parameters
            aoPatternResults = FilterSignals(nStartRec, nEndRec, fHighThresh, fLowThresh, mfLONG_BELOW, bDoInverted, oDP, afBPResults, aoPatternResults)
            ' Only signals that survived FilterSignals are recorded.
            RecordSignals(aoPatternResults, oDP, oSignals, afBPResults)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes everything over the full series, records the signals, then draws the indicator
    ''' and the trendline signals.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        ' No optimized parameters here, all as-was
        'Load parms
        Dim fShortAbove As Single
        Dim fLongBelow As Single
        Dim nLookbackPeriod As Integer

        Dim afBPResults() As Single                               ' bear power indicator values
        Dim aoPatternResults() As CPatternBase.TypePatternResult ' trendline pattern array
        Dim bPlotPivots As Boolean = False                ' Whether to plot the pivots
        Dim bDoUpright As Boolean = True                  ' signal selection - upright 
        Dim bPlot As Boolean = True                       ' Whether to run trendline plot routines
        Dim nStartRec As Integer = 0
        ' Computed before the guards; with no records it is -1, but the guards exit before it is
        ' used.
        Dim nEndRec As Integer = oDP.NumRec - 1
        Dim fSavedClose, fSavedHigh, fSavedLow, fSavedOpen As Single
        Dim fBar1Close, fBar1High, fBar1Low, fBar1Open As Single
        Dim nIndex As Integer
        Dim afHLCBar2() As Single
        Dim afHLCBar1() As Single


        WriteParametersBack(Me, moInd, moTrendlines)
        ' Only the plot path copies line settings back.
        WriteLinesBack(Me, moInd, moTrendlines)

        nLookbackPeriod = CInt(moInd.ParameterValue(0))

        fLongBelow = Me.ParameterValue(mnSystemParms + 0)
        fShortAbove = Me.ParameterValue(mnSystemParms + 1)

        ' Leaves without drawing when the lookback is not positive or exceeds the record count,
        ' e.g. 60 with 50 records. Or evaluates both sides.
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then
            Exit Sub
        End If

        If oDP.NumRec <= 0 Then Exit Sub

        ' Replace the last bar for intrabar plot
        Dim bPlotBar2 As Boolean = True
        If bPlotBar2 = False Then
            oDP.ArrHigh(nIndex) = fSavedHigh
            oDP.ArrLow(nIndex) = fSavedLow
            oDP.ArrOpen(nIndex) = fSavedOpen
            oDP.ArrClose(nIndex) = fSavedClose
            If bPlotBar2 = False Then
                oDP.ArrHigh(nIndex) = fBar1High
                oDP.ArrLow(nIndex) = fBar1Low
                oDP.ArrOpen(nIndex) = fBar1Open
                oDP.ArrClose(nIndex) = fBar1Close
            End If
        End If

        ' Run the bear-power and trendline indicators, get back indicator values and results.
        If oIndicators.indBearPower(0, oDP.NumRec, oDP.ArrLow(), oDP.ArrClose(), _
                                nLookbackPeriod, afBPResults) Then
            ' Array assignment shares one array, so both names see the same values as afBPResults.
            afHLCBar1 = afBPResults
            afHLCBar2 = afBPResults

            ' Run trendline engine
            aoPatternResults = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, oPlot, _
                                                  bPlot, moTrendlines, moInd, afBPResults)
            ' Filter signals using datagen parameters
            aoPatternResults = FilterSignals(nStartRec, nEndRec, fLongBelow, fShortAbove, 0, bDoUpright, oDP, afBPResults, aoPatternResults)

            ' Recorded here too, so oSignals holds exactly the signals that get plotted.
            RecordSignals(aoPatternResults, oDP, oSignals, afBPResults)
            ' Plot the indicator
            moInd.Plot(oDP, oIndicators, oPlot, Nothing)
            ' Plot the trendline patterns
            PlotSignals(aoPatternResults, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afBPResults, afHLCBar1, afHLCBar2, False)

            If bPlotPivots Then
                PlotPivots(afBPResults, CType(CInt(moTrendlines.ParameterValue(0)), CTrendline.enuPivotTerms), _
                        mnSystemLines, mnSystemLines, oPlot, oDP, manLineColor, manLineStyle, manLineWidth, _
                        afHLCBar1, afHLCBar2, oIndicators)
            End If
        End If
    End Sub
End Class
