Imports System.Drawing
Imports System.Math
Imports EldeLin

''' <summary>
''' The system provides focal point entry based on the money zone indicator.
''' </summary>
Public Class CSystemMZReversal2
    Inherits CSystemBase
    '/***************************************************************************
    ' Name:        New
    ' Inputs:      none.
    ' Returns:     Nothing.
    ' Description: Class constuctor. Sets the member variables of the
    '              name description and instances of the associated
    '              plot, parameter and optimization settings classes
    '****************************************************************************/
    Public Sub New()
        ' Text passed as the long description to InitializeDescription below, next to the system
        ' name and its abbreviation.
        Const sSystemDesc As String = "This system fires reversal signals based on the " & _
        "money zone indicator."


        ' Index 0 is the upper zone and index 1 the lower zone. RunSignals pairs color 1 with the
        ' short signals and color 0 with the long signals. It also copies each style, width and
        ' color by index into the money zone indicator, so that indicator must have at least as
        ' many lines as these arrays hold.
        Dim sSETUP_LINES() As String = New String() {"Upper Money Zone", "Lower Money Zone"}
        ' The color, style and width arrays run parallel to the line names above and need one
        ' entry per line.
        Dim aSETUP_LINE_COLORS() As Color = New Color() {Color.Blue, Color.Blue}
        Dim aSETUP_LINE_STYLES() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim aSETUP_LINE_WIDTHS() As Int16 = New Int16() {1, 1}

        '================================================================
        'Add code here to specify the parameter names
        '===============================================================
        Dim sPARAM_LIST() As String = New String() { _
                                                "Size", _
                                                "Unit", _
                                                "Lookback EOD (days)", _
                                                "Lookback RT (days)", _
                                                "Boundary", _
                                                "Anchor Size (ATRs)", _
                                                "Lookback (bars)", _
                                                "ARM Level (ATRs)", _
                                                "Cushion (ATRs)", _
                                                "Trigger Distance (ATRs)", _
                                                "TriggerTime (bars)", _
                                                "ATR Periods"}
        '===============================================================
        'Add code here to specify the parameter types
        '    e.g. Integer, decimal, percentage
        '
        '   type list:
        '       enuParamType.enuParamTypeFloat                  =   0 -- not exposed to user
        '       enuParamType.enuParamTypeInteger               =   1 -- not exposed to user
        '       enuParamType.kBoolean_PT               =   2 -- not exposed to user
        '       enuParamType.kListText_PT              =   3
        '       enuParamType.enuParamTypeEnum            =   4 (must be followed by number indicating number of items in list)
        '       enuParamType.kOptimize_PT              =   5 The user cannot change this value but it can be optimized
        '===============================================================
        Dim aePARAM_TYPES() As enuParamType = New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, _
                                                     enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}


        '==========================================================================
        'Add code here to specify the max values for the parameters
        '========================================================================== 
        Dim afMAX_VALUES() As Single = New Single() {10, _
                                                        3, _
                                                        250, _
                                                        20, _
                                                        3, _
                                                        10, _
                                                        20, _
                                                        10, _
                                                        10, _
                                                        10, _
                                                        20, _
                                                        200}

        '==========================================================================
        'Add code here to specify the increment values for the parameters.
        'Parameters of type enuOptimize_PT will be optimized using these values
        '========================================================================== 
        Dim afINCREMENT_VALUES() As Single = New Single() {0.1, _
                                                            1, _
                                                            0, _
                                                            0, _
                                                            0, _
                                                            0.1, _
                                                            1, _
                                                            0.1, _
                                                            0.1, _
                                                            0.1, _
                                                           1, _
                                                            1}

        '==========================================================================
        'Add code here to specify the min values for the parameters
        '========================================================================== 
        Dim afMIN_VALUES() As Single = New Single() {1, _
                                                       1, _
                                                       20, _
                                                       1, _
                                                       0, _
                                                       0.1, _
                                                       1, _
                                                       0.1, _
                                                       0.1, _
                                                       0.1, _
                                                       1, _
                                                       1}


        '==========================================================================
        ' Add code here to specify the default values for the parameters
        '===========================================================================
        Dim afDEFAULT_VALUES() As Single = New Single() {1, _
                                                           1, _
                                                           20, _
                                                           1, _
                                                           0, _
                                                           3, _
                                                           10, _
                                                           1, _
                                                           1, _
                                                           2, _
                                                            20, _
                                                            10}


        '==========================================================================
        'Add code here to specify whether the parameters should be optimized
        '===========================================================================
        Dim abOPTIMIZE_FLAGS() As Boolean = New Boolean() {False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                             False, _
                                                             False, _
                                                             False}


        '==========================================================================
        'Add code here to specify whether the parameters should be displayed in the UI
        '===========================================================================
        Dim abDISPLAY_FLAGS() As Boolean = New Boolean() {False, _
                                                       True, _
                                                       False, _
                                                       False, _
                                                       False, _
                                                       False, _
                                                       False, _
                                                       False, _
                                                       False, _
                                                       False, _
                                                       False, _
                                                        True}

        '==========================================================================
        'Add code here to specify the number of list entries used by each parameter
        '==========================================================================
        Dim anLISTS_USED() As Integer = New Integer() {0, 3, 0, 0, 4, 0, 0, 0, 0, 0, 0, 0}

        '==========================================================================
        'Add code here to specify lists for parameters
        'Lists consist of indicator parameters and are sometimes extended with "special
        'settings" such as "Default" or "Auto"
        'Each list should be an array of strings
        'The LIST_OPTIONS array should contain one element for each parameter
        '==========================================================================
        Dim aanLIST_OPTIONS()() As Integer = New Integer()() {New Integer() {0, 0, 0}, New Integer() {1, 2, 3}, _
                                                           New Integer() {0, 0, 0}, New Integer() {0, 0, 0}, _
                                                           New Integer() {0, 1, 2, 3}, New Integer() {0, 0, 0}, _
                                                           New Integer() {0, 0, 0}, New Integer() {0, 0, 0}, _
                                                            New Integer() {0, 0, 0}, New Integer() {0, 0, 0}, _
                                                             New Integer() {0, 0, 0}, New Integer() {0, 0, 0}}

        '==========================================================================
        ' Each list item should have a user description and a corresponding name
        '==========================================================================
        Dim asLIST_ENTRIES()() As String = New String()() {New String() {"", "", ""}, _
        New String() {"1 - Ticks Per Increment", "2 - Points Per Increment", "3 - Increments"}, _
        New String() {"", "", ""}, New String() {"", "", ""}, New String() {"0- Default", "1 - Weekly", "2 - Monthly", "3 - Quarterly"}, New String() {"", "", ""}, New String() {"", "", ""}, New String() {"", "", ""}, _
         New String() {"", "", ""}, New String() {"", "", ""}, New String() {"", "", ""}, New String() {"", "", ""}}


        '==========================================================================
        'Call any of the initialize functions as necessary
        '=========================================================================== 
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Money Zone 2 Reversal System", "MZ2-R", sSystemDesc)
        InitializeDisplaySettings(sSETUP_LINES.Length, sSETUP_LINES, _
                                                    aSETUP_LINE_COLORS, aSETUP_LINE_STYLES, _
                                                    aSETUP_LINE_WIDTHS)
        ' The parameter count comes from sPARAM_LIST, so every parallel array (types, defaults,
        ' ranges, flags, lists) is read at the same position. RunSignals also reads parameters by
        ' fixed index: 0 to 4 go to the money zone and 5 to 11 go to RunSystemSignal. Inserting or
        ' reordering a name therefore shifts every later value.
        InitializeParameters(sPARAM_LIST.Length, sPARAM_LIST, aePARAM_TYPES, afDEFAULT_VALUES)
        ' Only parameters 1 and 4 (Unit and Boundary) carry list entries, three and four of them,
        ' matching anLISTS_USED.
        InitializeParameterDisplaySettings(afINCREMENT_VALUES, afMAX_VALUES, abDISPLAY_FLAGS, _
                                                          anLISTS_USED, aanLIST_OPTIONS, asLIST_ENTRIES)
        ' The same increment and maximum arrays feed both the UI settings above and the optimizer
        ' here, so a change to one affects both. Every optimize flag is False, so by default the
        ' optimizer steps no parameter.
        InitializeOptimization(afINCREMENT_VALUES, afMAX_VALUES, afMIN_VALUES, abOPTIMIZE_FLAGS)

    End Sub
    ''' <summary>
    ''' Returns zero whatever afMaxParm holds, so the system asks for no warm-up bars.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return 0
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
        ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        ' Signals only: no plot object and plotting off, so the money zone is not drawn. Only the
        ' requested record range is processed.
        RunSignals(oDP, oIndicators, lStartRec, lEndRec, oSignals, Nothing, False)
    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' Plotting always covers every record from 0 to NumRec - 1. With no records the end is -1,
        ' which RunSignals rejects before doing any work.
        RunSignals(oDP, oIndicators, 0, oDP.NumRec - 1, oSignals, oPlot, True)
    End Sub
    '/***************************************************************************
    ' Name:        RunSignals
    ' Inputs:      CNSDP oDP As Object
    '              - data object
    '               Integer lStartRec 
    '              - First record to be processed by RunSignals
    '              Integer lEndRec As Object
    '              - Last record to be processed by RunSignals
    '              CSignals oSignals As Object,
    '              - signals object to receive the system signals
    '	Returns:     Nothing.
    ' Description: Runs the system logic for each record between the start and end
    '              record. If the signals object has been provided, paints the
    '              signals onto it.
    '****************************************************************************/
    Private Sub RunSignals(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStartRec As Integer, _
         ByVal nEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)

        ' An empty or reversed range does nothing: no indicator is built and no signals are
        ' written.
        If nEndRec < nStartRec Then Exit Sub

        ' The two arrays and the flag are filled ByRef by GetEntryFilterData below.
        Dim afLongIndicator() As Single, afShortIndicator() As Single, bSeparateArrays As Boolean
        Dim iPnt As Integer
        Dim oMoneyZone As CIndicatorBase

        ' A new instance per run, so its settings come only from its defaults and the assignments
        ' that follow, never from an earlier run.
        oMoneyZone = New CMoneyZone

        ' The money zone's last parameter is fixed at 100 on every run. It is set before
        ' parameters 0 to 4 are copied, so if the money zone had five or fewer parameters one of
        ' those copies would overwrite it.
        oMoneyZone.ParameterValue(oMoneyZone.NumParameters - 1) = 100

        ' Copies this system's line styling onto the money zone index by index, so the plotted
        ' zone lines use the system's settings. The loop bound is this system's line count.
        For iPnt = 0 To ArrLineStyle.Length - 1
            oMoneyZone.ArrLineWidth(iPnt) = Me.ArrLineWidth(iPnt)
            oMoneyZone.ArrLineStyle(iPnt) = Me.ArrLineStyle(iPnt)
            oMoneyZone.ArrLineColor(iPnt) = Me.ArrLineColor(iPnt)
        Next


        ' Parameters 0 to 4 (Size, Unit, Lookback EOD, Lookback RT, Boundary) are passed through
        ' by position, so both classes must keep these five in the same order.
        oMoneyZone.ParameterValue(0) = Me.ParameterValue(0)
        oMoneyZone.ParameterValue(1) = Me.ParameterValue(1)
        oMoneyZone.ParameterValue(2) = Me.ParameterValue(2)
        oMoneyZone.ParameterValue(3) = Me.ParameterValue(3)
        oMoneyZone.ParameterValue(4) = mafParamValue(4)

        ' If the money zone returns False, the run stops here: nothing is plotted and no signals
        ' are generated for either side.
        If oMoneyZone.GetEntryFilterData(oDP, oIndicators, afLongIndicator, _
                                                 afShortIndicator, bSeparateArrays) = False Then
            Exit Sub
        End If

        'plot money zone indicator
        If bPlot = True Then oMoneyZone.Plot(oDP, oIndicators, oPlot, Nothing)

        ' Drops the indicator reference. The long and short arrays it filled stay in use below.
        oMoneyZone = Nothing

        ' Short side first: the short array, True as the first argument and the lower-zone color
        ' (index 1). The values follow RunSystemSignal's argument order, not the parameter list: 8
        ' Cushion, 9 Trigger Distance, 5 Anchor Size, 6 Lookback bars, 10 TriggerTime, 11 ATR
        ' Periods, then 7 ARM Level. The three bar counts are converted to Integer with CInt.
        RunSystemSignal(True, afShortIndicator, oDP, oSignals, oPlot, bPlot, _
            mafParamValue(8), mafParamValue(9), _
            mafParamValue(5), CInt(mafParamValue(6)), _
            CInt(mafParamValue(10)), CInt(mafParamValue(11)), _
            ArrLineColor(1), False, mafParamValue(7), True)


        ' Long side: the same parameter mapping as the short call, but with the long array, False
        ' as the first argument and the upper-zone color (index 0).
        RunSystemSignal(False, afLongIndicator, oDP, oSignals, oPlot, bPlot, _
            mafParamValue(8), mafParamValue(9), _
            mafParamValue(5), CInt(mafParamValue(6)), _
            CInt(mafParamValue(10)), CInt(mafParamValue(11)), _
            ArrLineColor(0), False, mafParamValue(7), True)

    End Sub
End Class
