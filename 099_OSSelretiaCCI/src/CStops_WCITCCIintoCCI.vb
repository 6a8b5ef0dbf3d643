#Region "Imports..."
Imports EldeLin
Imports System.Drawing
#End Region

''' <summary>
''' Exit that is signalled when the TCCI crosses back into the CCI.
''' </summary>
Public Class CStops_WCITCCIintoCCI
    Inherits CStopBase

    ''' <summary>
    ''' The constructor fills parallel arrays with one slot per parameter or plot. Each
    ''' parameter array is dimensioned to 1, giving two slots, which matches the count 2 passed
    ''' to InitializeParameters. Adding a parameter means growing every array and that count
    ''' together.
    ''' </summary>
    Public Sub New()

        Dim sDescription As String ' Detail description of stop
        Dim aLineColor() As System.Drawing.Color ' Array of default colors
        Dim aLineStyle() As enuLineStyle ' Array of default line styles
        Dim aLineWidth() As Short ' Array of default line widths
        Dim asPlotNames() As String ' Array of names of plots
        Dim aeParamTypes() As enuParamType ' Array of parameter types of stop
        Dim asParamNames() As String ' Array of parameter names of stop
        Dim aParamDefault() As Single ' Array of parameter default values for stop
        Dim aParamMin() As Single ' Array of parameter min values for stop
        Dim aParamMax() As Single ' Array of parameter max values for stop
        Dim aParamResolution() As Single ' Array of parameter resolutions (minimum step) for stop
        Dim aParamAdaptive() As Single ' Array of parameter default values for stop
        Dim afDefaultPerformanceWeight() As Single ' Array of default weight of dependent variables
        Dim anStartRec() As Boolean
        Dim anStartExit() As Boolean
        sDescription = "Signals an exit when the turbo CCI crosses back into the CCI against the trade."
        ReDim asPlotNames(0)
        asPlotNames(0) = "Stop Level"
        ReDim aLineColor(0)
        aLineColor(0) = Color.Red
        ReDim aLineStyle(0)
        aLineStyle(0) = enuLineStyle.enuLineStyleSolid
        ReDim aLineWidth(0)
        aLineWidth(0) = 1

        '/* Describing parameter properties below */
        ReDim asParamNames(1) ' Set dimension of array of parameter names here
        ReDim aeParamTypes(1) ' Set dimension of array of parameter types here
        ReDim aParamDefault(1) ' Set dimension of array of parameter default values here
        ReDim aParamMin(1) ' Set dimension of array of parameter min values here
        ReDim aParamMax(1) ' Set dimension of array of parameter max values here
        ReDim aParamResolution(1) ' Set dimension of array of parameter resolutions here
        ReDim aParamAdaptive(1) ' Set dimension of array of parameter default values here
        ReDim afDefaultPerformanceWeight(1)
        ReDim anStartRec(1)
        ReDim anStartExit(1)
        ' Please add description of parameters here
        asParamNames(0) = "CCI Periods"
        asParamNames(1) = "TCCI Periods"
        ' Please set parameter types here
        aeParamTypes(0) = enuParamType.enuParamTypeInteger
        aeParamTypes(1) = enuParamType.enuParamTypeInteger
        ' Please set parameter default values here. 
        aParamDefault(0) = 14
        ' TCCI defaults to fewer periods than the CCI. CalculateExit does nothing when CCI
        ' Periods is below TCCI Periods, so the fast index has to stay the shorter one.
        aParamDefault(1) = 6
        ' Please set minimum allowed values for parameters here
        aParamMin(0) = 1
        ' A minimum of 1 is accepted here, but CalculateExit does nothing when CCI Periods is
        ' below 2.
        aParamMin(1) = 1
        ' Please set maximum allowed values for parameters here
        aParamMax(0) = 100
        aParamMax(1) = 100
        ' Please set  parameter resolutions here (lowest possible change)
        aParamResolution(0) = 2
        aParamResolution(1) = 2
        ' This parameter is only used for stepped optimization
        aParamAdaptive(0) = 100
        aParamAdaptive(1) = 100
        ' Default performance weight
        afDefaultPerformanceWeight(0) = 5
        afDefaultPerformanceWeight(1) = 5
        '/* End of entering Parameter Values */

        ' Do not change the following calls!
        InitializeStop(False, True, enuPriceUnit.enuPriceUnitATR, False, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        InitializeDescription("CCI TCCI crossing into CCI", "TCCI into CCI", sDescription)
        InitializeDisplaySettings(1, asPlotNames, aLineColor, aLineStyle, aLineWidth)
        InitializeParameters(2, asParamNames, aeParamTypes, aParamDefault)
        InitializeParameterDisplaySettings(aParamMin, aParamMax, anStartRec)
        InitializeOptimization(aParamResolution, aParamAdaptive, afDefaultPerformanceWeight, anStartExit)

    End Sub

    ''' <summary>
    ''' Searches for the first bar after the entry where the TCCI crosses back into the CCI
    ''' </summary>
    ''' <param name="bLong">True if Long position</param>
    ''' <param name="oDP">Data point object</param>
    ''' <param name="oIndicators">Indicator library object</param>
    ''' <param name="lEntryRec">Record number of entry</param>
    ''' <param name="fEntryValue">Entry value</param>
    ''' <param name="bCloseThruStop">True if exits should be set to worst case scenario</param>
    ''' <param name="anLongAdvisor">Multi time frame long advisor</param>
    ''' <param name="anShortAdvisor">Multi time frame short advisor</param>
    ''' <param name="tExitInfo">Exit information</param>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                                                ByVal oDP As CNSDPBase, _
                                                ByVal oIndicators As CIndicatorLibBase, _
                                                ByVal lEntryRec As Integer, _
                                                ByVal fEntryValue As Single, _
                                                ByVal bCloseThruStop As Boolean, _
                                                ByVal anLongAdvisor() As Short, _
                                                ByVal anShortAdvisor() As Short, _
                                                ByRef tExitInfo As INSStops.TypeExitInfo)

        Dim afCCI1() As Single
        Dim afCCI2() As Single

        ' Index 0 is the slow CCI and index 1 the fast TCCI, in the order set in the
        ' constructor.
        Dim nCCIPeriods As Integer = Me.ParameterValue(0)
        Dim nTCCIPeriods As Integer = Me.ParameterValue(1)
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single

        Dim nStartBar As Integer
        Dim lCount As Integer

        ' Either guard returns before bActive is set, so tExitInfo keeps what the caller
        ' passed and no TCCI exit is searched.
        If nCCIPeriods < nTCCIPeriods Then Exit Sub
        If nCCIPeriods < 2 Then Exit Sub

        ' Get required price data
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ' First we need to calculate a range around the current bar to be evaluated
        nStartBar = Math.Max(lEntryRec + 1, 2 * nCCIPeriods)

        ' Initializing exit
        tExitInfo.bActive = True

        ' Now we need to calculate the CCI values
        oIndicators.indCCI(Math.Max(0, lEntryRec - 2 * nCCIPeriods + 1), tExitInfo.nExitBar - lEntryRec + 2 * nCCIPeriods, afHigh, afLow, afClose, nCCIPeriods, afCCI1)
        ' Both calls use the same window, so the two arrays line up bar for bar. The window
        ' starts 2 * CCI Periods - 1 bars before entry and ends at tExitInfo.nExitBar, and the
        ' scan reads it by absolute bar number. Example: entry 100, 14 periods and exit bar
        ' 150 give start 73 and length 78.
        oIndicators.indCCI(Math.Max(0, lEntryRec - 2 * nCCIPeriods + 1), tExitInfo.nExitBar - lEntryRec + 2 * nCCIPeriods, afHigh, afLow, afClose, nTCCIPeriods, afCCI2)

        ' nExitBar as passed in is the last bar searched. It is overwritten only when a cross
        ' is found; otherwise it stays as the caller set it, with bActive now True.
        If bLong Then
            ' The scan never starts on the entry bar itself and never before bar 2 * CCI
            ' Periods. Example: entry 10 with 14 periods starts at 28, and entry 50 starts at
            ' 51. This keeps lCount - 1 at or after the entry bar.
            For lCount = nStartBar To tExitInfo.nExitBar
                ' A long exit needs three things: the TCCI was above the CCI on the previous
                ' bar, it is at or below the CCI now, and the CCI was still positive on that
                ' previous bar. The first such bar wins.
                If afCCI2(lCount) <= afCCI1(lCount) And afCCI2(lCount - 1) > afCCI1(lCount - 1) And afCCI1(lCount - 1) > 0 Then
                    tExitInfo.nExitBar = lCount
                    tExitInfo.nSigExit = enuStops.enuStopUserDefined
                    Exit Sub
                End If
            Next lCount
        Else
            For lCount = nStartBar To tExitInfo.nExitBar
                ' The short exit mirrors this. The TCCI rises from below to at or above the
                ' CCI, and the CCI was negative on the previous bar.
                If afCCI2(lCount) >= afCCI1(lCount) And afCCI2(lCount - 1) < afCCI1(lCount - 1) And afCCI1(lCount - 1) < 0 Then
                    tExitInfo.nExitBar = lCount
                    tExitInfo.nSigExit = enuStops.enuStopUserDefined
                    Exit Sub
                End If
            Next lCount
        End If

    End Sub

    ''' <summary>
    ''' This stop draws nothing of its own.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                                ByVal oSignals As CSignalsBase, _
                                ByVal oIndicators As CIndicatorLibBase, _
                                ByVal oPlot As CSystemPlotBase, _
                                ByVal anLongAdvisor() As Short, _
                                ByVal anShortAdvisor() As Short)
        ' We don't want to plot anything right here.
        ' This is just in case the program enters here
    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim fStop As Single ' Helper variable
            Dim sSummary As String ' Summary line

            fStop = Me.ParameterValue(0)
            ' Generate text here
            Select Case Unit
                Case enuPriceUnit.enuPriceUnitATR
                    sSummary = "Sample Stop with a stop of " & Format(fStop, "") & " ATR."
                Case enuPriceUnit.enuPriceUnitPercent
                    sSummary = "Sample Stop with a stop of " & Format(fStop, "") & " percent."
                Case enuPriceUnit.enuPriceUnitPoints
                    sSummary = "Sample stop with a stop of " & Format(fStop, "") & " points."
                Case enuPriceUnit.enuPriceUnitPip
                    sSummary = "Sample Stop with a stop of " & Format(fStop, "") & " PIP."
                Case Else
                    ' Debug.Assert is dropped from release builds, so there any other unit
                    ' returns Nothing.
                    Debug.Assert(False)
            End Select
            Return sSummary
        End Get
    End Property

End Class
