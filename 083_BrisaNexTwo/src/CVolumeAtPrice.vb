Imports System.Math
Imports EldeLin


''' <summary>
'''  Implements a VolumeAtPrice trend signal.
''' </summary>
Public Class CVolumeAtPrice
    Inherits EldeLin.CIndicatorBase

    Public Sub New()


        ' Used as the main line name, the indicator name and the description alike.
        Const sINDICATOR_DESC As String = "Volume At Price"

        ' Index 0 is the main line and index 1 the histogram. Plot draws the histograms with the
        ' index 1 color, style and width.
        Dim asLINE_NAMES() As String = {sINDICATOR_DESC, "Volume Histogram"}
        Dim aclrINDICATOR_COLORS() As System.Drawing.Color = {Drawing.Color.Red, Drawing.Color.Blue}
        Dim aenuLINE_STYLES() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim aiLINE_WIDTHS() As Int16 = {1, 1}

        '================================================================
        ' Add code here to specify the parameter names
        '===============================================================
        Dim asPARAM_NAMES() As String = {"Size", "Unit", "Lookback EOD (days)", "Lookback RT (days)", "Boundary", "Histograms to Plot"}

        '===============================================================
        'Add code here to specify the parameter types
        '    e.g. Integer, decimal, percentage
        '
        '   type list:
        '       enuReal_PT =   0 -- not exposed to user
        '       enuInteger_PT =   1 -- not exposed to user
        '       enuBoolean_PT =   2 -- not exposed to user
        '       enuListText_PT =   3
        '       enuListNumber_PT =   4 (must be followed by number indicating number of items in list)
        '       enuOptimize_PT =   5 The user cannot change this value but it can be optimized
        '===============================================================
        Dim aeParamTypes() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeEnum, EldeLin.enuParamType.enuParamTypeInteger, _
                                                     EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeEnum, EldeLin.enuParamType.enuParamTypeInteger}


        '==========================================================================
        'Add code here to specify the default values for the parameters
        '==========================================================================
        Dim afDefaultValues() As Single = {1, 1, 20, 1, 0, 5}

        '==========================================================================
        'Add code here to specify the increment values for the parameters.
        'Parameters of type enuOptimize_PT will be optimized using these values
        '========================================================================== 
        Dim afIncValues() As Single = {0.1, 1, 1, 1, 0, 1}

        '==========================================================================
        'Add code here to specify the max values for the parameters
        '========================================================================== 
        Dim afMaxValues() As Single = {10, 3, 250, 20, 3, 20}


        '==========================================================================
        'Add code here to specify the min values for the parameters
        '========================================================================== 
        Dim afMinValues() As Single = {1, 1, 20, 1, 0, 1}

        '==========================================================================
        'Add code here to specify whether the parameters should be optimized
        '===========================================================================
        Dim abOptFlags() As Boolean = {False, False, False, False, False, _
                                            False}

        '==========================================================================
        'Add code here to specify whether the parameters should be displayed in the UI
        '===========================================================================
        Dim abDispFlags() As Boolean = {False, True, False, False, False, False}

        '==========================================================================
        'Add code here to specify lists for parameters
        'Lists consist of indicator parameters and are sometimes extended with "special
        'settings" such as "Default" or "Auto"
        'Each list should be an array of strings
        'The LIST_OPTIONS array should contain one element for each parameter
        'LISTS_USED holds the number of list entries used by each parameter
        '==========================================================================
        Dim LISTS_USED() As Integer = New Integer() {0, 3, 0, 0, 4, 0}

        '==========================================================================
        ' Each list item should have a user description and a corresponding name
        '==========================================================================
        Dim LIST_OPTIONS()() As Integer = {New Integer() {0, 0, 0}, New Integer() {1, 2, 3}, New Integer() {0, 0, 0}, New Integer() {0, 0, 0}, New Integer() {0, 1, 2, 3}, New Integer() {0, 0, 0}}
        '==========================================================================
        ' Each list option has 3 values - Description - Mnemonic - Parameter string - these values are handled
        ' automatically by the optimizer
        '==========================================================================
        Dim LIST_EXTENSIONS()() As String = {New String() {"", "", ""}, _
        New String() {"1 - Ticks Per Increment", "2 - Points Per Increment", "3 - Increments"}, _
        New String() {"", "", ""}, _
        New String() {"", "", ""}, _
        New String() {"0- Default", "1 - Weekly", "2 - Monthly", "3 - Quarterly"}, _
        New String() {"", "", ""}}

        'Add code here to specify the indicator's name, abbreviation, and description
        SeparateArrays = False
        InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        InitializeDescription(sINDICATOR_DESC, "VAP", sINDICATOR_DESC)
        InitializeDisplaySettings(asLINE_NAMES.Length, asLINE_NAMES, aclrINDICATOR_COLORS, aenuLINE_STYLES, aiLINE_WIDTHS)
        ' Parameters are read by position. Plot reads Histograms to Plot as NumParameters - 1, so
        ' it has to stay last.
        InitializeParameters(asPARAM_NAMES.Length, asPARAM_NAMES, aeParamTypes, afDefaultValues)
        InitializeParameterDisplaySettings(afIncValues, afMaxValues, abDispFlags, LISTS_USED, LIST_OPTIONS, LIST_EXTENSIONS)
        InitializeOptimization(afIncValues, afMaxValues, afMinValues, abOptFlags)

    End Sub

    ''' <summary>
    ''' Only Size and the two lookbacks are checked, and only for being zero or negative. A failure
    ''' sets sErrorDescription and returns False.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If ParameterValue(0) <= 0 Then
            sErrorDescription = "Size must be positive."
            Return False
        ElseIf ParameterValue(2) <= 0 Or ParameterValue(3) <= 0 Then
            sErrorDescription = "Lookback must be positive."
            Return False
        End If

        Return True

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        ' Scratch arrays sized to the record count; their contents are not used afterwards. With
        ' no records the arrays are simply empty.
        Dim afDummy1(oDP.NumRec - 1) As Single, afDummy2(oDP.NumRec - 1) As Single, bDummy As Boolean
        Dim fSize As Single = ParameterValue(0)
        ' The Unit list values 1 to 3 are cast straight to enuMoneyZoneUnit, so the enum and the
        ' list must keep the same numbers.
        Dim enuUnit As enuMoneyZoneUnit = CType(CInt(ParameterValue(1)), enuMoneyZoneUnit)
        Dim iLookbackDays As Integer
        ' Read from the last parameter position rather than index 5. This stays correct only while
        ' Histograms to Plot is the last parameter.
        Dim iHistograms As Integer = CInt(ParameterValue(Me.NumParameters - 1))

        ' A periodicity of 1 or less uses Lookback RT (days). Anything higher uses Lookback EOD
        ' (days).
        If oDP.Periodicity <= 1 Then
            iLookbackDays = CInt(ParameterValue(3))
        Else
            iLookbackDays = CInt(ParameterValue(2))
        End If

        ' The main line is always drawn first, whatever the histogram count.
        RunVolumeAtPriceIndicator(oDP, oIndicators, oPlot, True, afDummy1, afDummy2, bDummy, mafParamValue, _
                                manLineColor, manLineStyle, manLineWidth, True)

        ' A count of zero or less skips the histograms.
        If iHistograms <= 0 Then Exit Sub

        ' Uses the index 1 line styling and casts Boundary (parameter 4) to
        ' enuMoneyZoneBoundaries. Size, Unit and the lookback come from the values read above.
        PlotVolumeProfile(oDP, oPlot, oIndicators, fSize, enuUnit, iLookbackDays, iHistograms, _
                                    ArrLineColor(1), ArrLineStyle(1), ArrLineWidth(1), False, _
                                    CType(CInt(mafParamValue(4)), enuMoneyZoneBoundaries))


    End Sub
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, _
      ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, _
      ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' Same routine with no plot object and drawing off. Its success flag is returned
        ' unchanged, so a False reaches the caller.
        Return RunVolumeAtPriceIndicator(oDP, oIndicators, Nothing, False, afLongIndicator, _
                                                     afShortIndicator, bSeperateArrays, mafParamValue, manLineColor, _
                                                     manLineStyle, manLineWidth, True)

    End Function

End Class
