' Builds a trading system that computes a linear regression curve over closing prices, runs a
' trendline pattern engine on that curve, filters the patterns by slope and records them as
' signals. The constructor merges the indicator's parameters, the trendline pattern's user
' parameters and the system's own parameters from PrepTLBParms into one list, in that order, and
' merges their plot lines the same way. CreateSignals and CreatePlot both first push the system's
' current parameter values back into moInd and moTrendlines, then run the same chain: indicator,
' RunSignals, FilterSignalsBySlope, RecordSignals. CreatePlot also draws the curve and the
' patterns.
Option Strict Off
Option Explicit On

Imports EldeLin
Public Class CSystemLNREGTLB
    Inherits CSystemBase
    ''' <summary>
    ''' Index of the first system-owned parameter, equal to the indicator's parameter count plus the
    ''' pattern's user parameter count; set in the constructor.
    ''' </summary>
    Dim mnSystemParms As Integer
    Dim mnSystemLines As Integer
    ''' <summary>
    ''' Passed to PrepTLBParms before being added into the parameter and line totals that size the
    ''' arrays.
    ''' </summary>
    Dim mnNumSystemParms As Integer
    Dim mnNumSystemLines As Integer

    ''' <summary>
    ''' These six constants go only to PrepTLBParms; both thresholds start at 0.
    ''' </summary>
    Private Const mfCENTER_VALUE As Single = 0
    Private Const mfLOWEST_VALUE As Single = -5
    Private Const mfHIGHEST_VALUE As Single = 5
    Private Const mfINCREMENT_VALUE As Single = 1
    Private Const mfSHORT_ABOVE As Single = 0
    Private Const mfLONG_BELOW As Single = 0

    ''' <summary>
    ''' Component objects whose parameters and lines are merged into this system's own; the signal
    ''' and plot methods read their values back after WriteParametersBack.
    ''' </summary>
    Dim moInd As New OSIndi.CLinearRegressionCurve
    Dim moTrendlines As New CPatternTrendlines

    Public Sub New()

        Dim nNumParms As Integer
        Dim nNumLines As Integer

        ' Local variables for initialization arrays
        Dim abCanOptimize() As Boolean
        Dim abIntegerOnly() As Boolean
        Dim anOptions()() As Integer
        Dim anTypeNums() As Integer
        Dim aenuParamTypes() As enuParamType
        Dim aenuDefaultStyles() As enuLineStyle
        Dim afDefault() As Single
        Dim afIncrement() As Single
        Dim afMinimum() As Single
        Dim afMaximum() As Single
        Dim aoDefaultColors() As System.Drawing.Color
        Dim asLineNames() As String
        Dim asOptions()() As String
        Dim asParamNames() As String

        Dim oSysParam As structParms
        Dim oSystemLine As structLines

        ' Initialize systems variables
        PrepTLBParms( _
              mfCENTER_VALUE, _
              mfLOWEST_VALUE, _
              mfHIGHEST_VALUE, _
              mfINCREMENT_VALUE, _
              mfSHORT_ABOVE, _
              mfLONG_BELOW, _
              mnNumSystemParms, _
              mnNumSystemLines, _
              oSysParam, _
              oSystemLine)

        ' Override pattern defaults
        OverrideEditableParameters(moTrendlines)

        ' Add pattern parameters to indicator creating systems's parameters
        nNumParms = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms

        ' Redim as necessary
        ReDim asParamNames(nNumParms - 1)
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

        ' Subtracting the system's own count leaves the combined indicator and pattern count. For
        ' example, 1 indicator parameter, 4 pattern parameters and 2 system parameters give
        ' nNumParms 7 and mnSystemParms 5, so the system parameters sit at indexes 5 and 6.
        mnSystemParms = nNumParms - mnNumSystemParms
        mnSystemLines = nNumLines - mnNumSystemLines

        LoadParameters(moInd, moTrendlines, nNumParms, asParamNames, aenuParamTypes, afDefault, afMinimum, afMaximum, _
            abIntegerOnly, abCanOptimize, afIncrement, asOptions, anOptions, anTypeNums, oSysParam)
        ' Load lines
        LoadLines(moInd, moTrendlines, nNumLines, asLineNames, aoDefaultColors, aenuDefaultStyles, oSystemLine)

        ' Set parameter ranges, defaults, optimization and step sizes
        afMinimum(0) = 6
        afMinimum(1) = 1
        afMinimum(2) = 2
        afMinimum(3) = 0
        afMinimum(4) = -1

        ' With minimum 6, maximum 38 and step 4, the optimizer can try 6, 10, 14 and so on up to
        ' 38, which is nine values.
        afMaximum(0) = 38
        afMaximum(1) = 7
        afMaximum(2) = 4
        afMaximum(3) = 1
        afMaximum(4) = 0

        afDefault(0) = 20
        afDefault(1) = 7
        afDefault(2) = 2
        afDefault(3) = 0
        afDefault(4) = 0

        ' Only index 0 is open to optimization; indexes 1 to 4 keep the ranges set here but are
        ' not stepped.
        abCanOptimize(0) = True
        abCanOptimize(1) = False
        abCanOptimize(2) = False
        abCanOptimize(3) = False
        abCanOptimize(4) = False

        afIncrement(0) = 4
        afIncrement(1) = 1
        afIncrement(2) = 1
        afIncrement(3) = 0.05
        afIncrement(4) = 0.05

        ' Initialize system description
        Dim sSystemName As String
        Dim sSystemLabel As String
        Dim sSystemDescription As String
        ' The name and description use fixed text for the indicator part instead of moInd.Name or
        ' moInd.Description.
        sSystemName = "LNREG-" & moTrendlines.Name
        sSystemLabel = "LNREG-TLB"
        sSystemDescription = "Linear Regression Curve - " & moTrendlines.Description
        InitializeDescription(sSystemName, sSystemLabel, sSystemDescription)

        ' Initialize parameters
        InitializeParameters(nNumParms, asParamNames, aenuParamTypes, afDefault)

        ' Initialize plot behavior characteristics
        InitializeDisplaySettings(nNumLines, asLineNames, aoDefaultColors, aenuDefaultStyles, Nothing)

        ' Set parameter display characteristics and optimization ranges
        InitializeParameterDisplaySettings(afMinimum, afMaximum, abIntegerOnly, anTypeNums, anOptions, asOptions)
        InitializeOptimization(afMinimum, afMaximum, afIncrement, abCanOptimize)
    End Sub
    Public Overrides Sub CreateSignals( _
        ByVal nStartRec As Integer, _
        ByVal nEndRec As Integer, _
        ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase)
        ' Called only by single system run, not by optimizer
        ' No optimized parameters here, all as-was
        'Load parms
        Dim fShortAbove As Single
        Dim fLongBelow As Single

        Dim nLookbackPeriod As Integer

        Dim aoPatternResults() As CPatternBase.TypePatternResult
        Dim afIndicatorValues() As Single
        Dim bDoUpright As Boolean = False
        Dim bDoInverted As Boolean = True

        ' Load pattern and indicator names
        WriteParametersBack(Me, moInd, moTrendlines)

        ' This reads the lookback only after WriteParametersBack has copied the system's current
        ' values into moInd, so the order of these two steps matters.
        nLookbackPeriod = CInt(moInd.ParameterValue(0))
        ' This offset equals mnSystemParms, so these are the first two system-owned parameters.
        fShortAbove = Me.ParameterValue(moInd.NumParameters + moTrendlines.NumUserParms + 0)
        fLongBelow = Me.ParameterValue(moInd.NumParameters + moTrendlines.NumUserParms + 1)

        ' Run the indicator
        If oIndicators.indLinearRegressionCurve(0, oDP.NumRec, oDP.ArrClose(), _
                         nLookbackPeriod, afIndicatorValues) = True Then

            ' Run the pattern
            aoPatternResults = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, _
                False, moTrendlines, moInd, afIndicatorValues)

            ' Apply a filter of specified slope
            aoPatternResults = FilterSignalsBySlope(nStartRec, nEndRec, fShortAbove, fLongBelow, fShortAbove, oIndicators, oDP, afIndicatorValues, aoPatternResults)

            ' Record the signals to the Signals object
            RecordSignals(aoPatternResults, oDP, oSignals, afIndicatorValues)

        End If
    End Sub

    Public Overrides Sub CreatePlot( _
        ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase)

        Dim aoPatternResults() As CPatternBase.TypePatternResult

        Dim fShortAbove As Single
        Dim fLongBelow As Single

        ' Load pattern and indicator names
        WriteParametersBack(Me, moInd, moTrendlines)
        ' WriteLinesBack pushes the line colors and styles to the components, so their plotting
        ' uses the system's current display settings.
        WriteLinesBack(Me, moInd, moTrendlines)

        Dim nLookbackPeriod As Integer
        nLookbackPeriod = CInt(moInd.ParameterValue(0))

        fShortAbove = Me.ParameterValue(moInd.NumParameters + moTrendlines.NumUserParms + 0)
        fLongBelow = Me.ParameterValue(moInd.NumParameters + moTrendlines.NumUserParms + 1)

        ' A lookback outside 1 to NumRec ends the plot early. For example, a lookback of 20 with
        ' 15 records exits before the indicator runs.
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then
            Exit Sub
        End If


        If oDP.NumRec <= 0 Then Exit Sub

        ' Run the linear regression curve indicator
        Dim afIndicatorValues() As Single
        If oIndicators.indLinearRegressionCurve(0, oDP.NumRec, oDP.ArrClose(), _
                                nLookbackPeriod, afIndicatorValues) = True Then
            ' Run the pattern
            aoPatternResults = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, _
                                    True, moTrendlines, moInd, afIndicatorValues)

            ' Apply a filter of specified slope
            aoPatternResults = FilterSignalsBySlope(0, oDP.NumRec - 1, fShortAbove, fLongBelow, fShortAbove, oIndicators, oDP, afIndicatorValues, aoPatternResults)

            ' Record the signals to the Signals object
            RecordSignals(aoPatternResults, oDP, oSignals, afIndicatorValues)

            ' Plot the linear regression result (line)
            moInd.Plot(oDP, oIndicators, oPlot, Nothing)

            ' Plot the signals using the default colors & style settings
            PlotSignals(aoPatternResults, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afIndicatorValues, Nothing, Nothing, True)
        End If
    End Sub

End Class
