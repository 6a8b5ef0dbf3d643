Option Strict On
Option Explicit On
Imports System
Imports System.Drawing
Imports EldeLin
Imports EldeLin.modConstants

''' <summary>
''' Reversal system on the money-zone bands. It fires a sell entry when the close falls back under
''' the upper band and a buy entry when it rises back over the lower band.
''' </summary>
Public Class CSystemMZReversal
    Inherits CSystemBase

    Public Sub New()
        Dim sDescription As String
        Dim asPlot() As String
        Dim aclrLineColor() As Color
        Dim alngLineStyle() As enuLineStyle
        Dim aintLineWidth() As Short
        Dim asParamName() As String
        Dim alngParamType() As enuParamType
        Dim aobjParamDefault() As Single
        Dim aobjParamMin() As Single
        Dim aobjParamMax() As Single
        Dim aobjParamInc() As Single
        Dim aobjOptiMax() As Single
        Dim aobjOptiInc() As Single
        Dim abExclude() As Boolean
        Dim abLog() As Boolean
        Dim alngListBoxPriority() As Integer
        Dim aalngChartPane As Integer()()
        Dim aasListBoxText As String()()

        sDescription = "This system fires reversal signals based on the money zone indicator."

        'DO NOT CHANGE THIS SECTION
        asPlot = {"Upper Money Zone", "Lower Money Zone"}
        aclrLineColor = {Color.Blue, Color.Blue}
        alngLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        aintLineWidth = {1, 1}

        asParamName = {"Size", _
                       "Unit", _
                       "Lookback EOD (days)", _
                       "Lookback RT (days)", _
                       "Developing"}
        alngParamType = {enuParamType.enuParamTypeFloat, _
                         enuParamType.enuParamTypeEnum, _
                         enuParamType.enuParamTypeFloat, _
                         enuParamType.enuParamTypeFloat, _
                         enuParamType.enuParamTypeBoolean}
        ' All the parameter arrays are read by index, so entry 4 is the Developing checkbox
        ' everywhere, and RunSignals treats any non-zero value there as on.
        aobjParamDefault = {1, 1, 20, 1, 0}
        aobjParamMin = {0.1, 1, 0, 0, -1}
        aobjParamMax = {10, 3, 250, 20, 0}
        aobjParamInc = {0.1, 1, 0, 0, -1}
        aobjOptiMax = {10, 3, 250, 20, 0}
        aobjOptiInc = {1, 1, 20, 5, 1}
        abExclude = {False, False, False, False, False}
        abLog = {False, True, False, False, False}
        alngListBoxPriority = {0, 3, 0, 0, 0}
        ' The Unit row has three panes matching the three list box texts on the same row; the
        ' other rows keep three blanks so every row has the same length.
        aalngChartPane = New Integer(4)() {New Integer() {0, 0, 0}, _
                                           New Integer() {1, 2, 3}, _
                                           New Integer() {0, 0, 0}, _
                                           New Integer() {0, 0, 0}, _
                                           New Integer() {0, 0, 0}}
        aasListBoxText = New String(4)() {New String() {"", "", ""}, _
                                          New String() {"1 - Ticks Per Increment", "2 - Points Per Increment", "3 - Increments"}, _
                                          New String() {"", "", ""}, _
                                          New String() {"", "", ""}, _
                                          New String() {"", "", ""}}
        
        'Initialize these arrays above prior to their use in these subs
        Me.InitializeSystem(enuSystemClass.enuSystemClassOscillator)

        'Set the description and short name (< 10 Chars) for the System
        Me.InitializeDescription("Money Zone Reversal System", "MZ-R", sDescription)

        'The following are used for appearing on screen and
        '   the order of the plots passed into Plot Sub
        Me.InitializeDisplaySettings(asPlot.Length, asPlot, aclrLineColor, alngLineStyle, aintLineWidth)

        'The following are used for system parameters
        Me.InitializeParameters(asParamName.Length, asParamName, alngParamType, aobjParamDefault)

        'The following are used for parameter display
        '   the order of these parameters are the order
        '   that dpParameters.Item() holds the parameters
        Me.InitializeParameterDisplaySettings( _
            aobjParamMin, _
            aobjParamMax, _
            abLog, _
            alngListBoxPriority, _
            aalngChartPane, _
            aasListBoxText)

        'Initialization for Optimized Parameters and Continuation Charts
        '   These only need to be set if you are not using the default
        '   Initialization - be sure to update the Initialize() call with
        '   the new class name
        Me.InitializeOptimization(aobjParamInc, aobjOptiMax, aobjOptiInc, abExclude)

        '** IF YOU HAVE MULTIPLE SYSTEMS IN THIS LIBRARY COPY & PASTE all ABOVE RE-NAMING Sub New() AND CHANGING THE SYSTEM SPECIFIC VARIABLES
    End Sub

    'Returns the first valid record (bar # or tick #) to start processing
    'Parameter: afMaxParm() As Single -- set to of maximum size in parameter window for particular system
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' No warmup is needed here; RunSignals skips record 0 itself because each test reads the
        ' previous record.
        Return 0

    End Function

    'Fills the CSignals object with signals data
    Public Overrides Sub CreateSignals( _
     ByVal lStartRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase)
        ' Signals only: no plot object is passed and bPlot is False, so the bands are computed but
        ' not drawn.
        RunSignals(oDP, oIndicators, lStartRec, lEndRec, oSignals, Nothing, False)
    End Sub

    'Assigns values to the Plot in CSystemPlot
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase, _
                ByVal oPlot As CSystemPlotBase)
        ' Covers every record from 0 to NumRec - 1 and draws the bands as well as adding the
        ' signals.
        RunSignals(oDP, oIndicators, 0, oDP.NumRec - 1, oSignals, oPlot, True)
    End Sub

    ''' <summary>
    ''' Builds the money-zone indicator from this system's settings, reads its upper and lower bands
    ''' and adds crossing signals for nStartRec to nEndRec.
    ''' </summary>
    Private Sub RunSignals(ByVal oDP As CNSDPBase, _
                    ByVal oIndicators As CIndicatorLibBase, _
                    ByVal nStartRec As Integer, _
                    ByVal nEndRec As Integer, _
                    ByVal oSignals As CSignalsBase, _
                    ByVal oPlot As IOTSystemPlot, _
                    ByVal bPlot As Boolean)
        Dim afUpper() As Single, afLower() As Single, bSeparateArrays As Boolean
        Dim afClose() As Single
        Dim lRec As Integer
        Dim oInd As CIndicatorBase
        Dim lngLineCount As Integer, i As Integer

        ' An empty range returns before any indicator is built.
        If nEndRec < nStartRec Then Exit Sub

        'Add indicator(s)
        If Me.ParameterValue(4) <> 0 Then
            ' Developing on selects the developing variant, whose fifth parameter is left as it
            ' is.
            oInd = New CDevelopingMoneyZone
        Else
            ' The fixed zone gets its fifth parameter set to 100, since this system's own fifth
            ' parameter is the Developing flag and is not copied across.
            oInd = New CMoneyZone
            oInd.ParameterValue(4) = 100
        End If
        'Setting line attributes
        lngLineCount = Me.ArrLineStyle.Length - 1
        ' Copies this system's two band styles onto the indicator so the drawn bands look as set
        ' here; the indicator must have at least as many lines as this system.
        For i = 0 To lngLineCount
            oInd.ArrLineWidth(i) = Me.ArrLineWidth(i)
            oInd.ArrLineStyle(i) = Me.ArrLineStyle(i)
            oInd.ArrLineColor(i) = Me.ArrLineColor(i)
        Next
        'Set indicator parameters
        oInd.ParameterValue(0) = Me.ParameterValue(0)
        ' Parameters 0 to 3 (size, unit, both lookbacks) have the same order in the indicator, so
        ' they are copied by index.
        oInd.ParameterValue(1) = Me.ParameterValue(1)
        oInd.ParameterValue(2) = Me.ParameterValue(2)
        oInd.ParameterValue(3) = Me.ParameterValue(3)
        ' If the indicator yields no band data, no signals are added and nothing is drawn.
        If Not oInd.GetEntryFilterData(oDP, oIndicators, afUpper, afLower, bSeparateArrays) Then Exit Sub
        If bPlot Then oInd.Plot(oDP, oIndicators, CType(oPlot, CSystemPlotExBase), Nothing)
        oInd = Nothing

        afClose = oDP.ArrClose()
        ' Starts at record 1 at the earliest because each test compares with the previous record,
        ' so record 0 never gets a signal.
        For lRec = Math.Max(1, nStartRec) To nEndRec
            ' Strict comparisons, so a close exactly on the band never counts. With upper 100 and
            ' closes 101 then 99, a sell is added at 99.
            If afClose(lRec - 1) > afUpper(lRec - 1) And _
               afClose(lRec) < afUpper(lRec) Then
                oSignals.AddSignalToPlot( _
                enuSignals.enuSignalsShort, lRec, afClose(lRec), _
                enuPCDChartZone.enuChartZonePricePlot)
            ElseIf afClose(lRec - 1) < afLower(lRec - 1) And _
                   afClose(lRec) > afLower(lRec) Then
                ' Only reached when no sell fired on this record, so a record carries at most one
                ' signal.
                oSignals.AddSignalToPlot( _
                   enuSignals.enuSignalsLong, lRec, afClose(lRec), _
                   enuPCDChartZone.enuChartZonePricePlot)
            End If
        Next lRec
    End Sub
End Class
