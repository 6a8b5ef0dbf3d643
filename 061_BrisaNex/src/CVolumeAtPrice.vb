Option Strict On
Option Explicit On

Imports EldeLin
Imports EldeLin.modConstants

''' <summary>
''' Two plots: index 0 is the price line and index 1 is the volume histogram, whose style settings
''' are read in Plot.
''' </summary>
Public Class CVolumeAtPrice
    Inherits CIndicatorBase

    Public Sub New()
        Const STRNAME As String = "Volume At Price"
        Dim asPlot() As String
        Dim aclrLineColor() As System.Drawing.Color
        Dim alngLineStyle() As EldeLin.enuLineStyle
        Dim aintLineWidth() As Short
        Dim asParamName() As String
        Dim alngParamType() As EldeLin.enuParamType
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

        'DO NOT CHANGE THIS SECTION
        asPlot = {STRNAME, "Volume Histogram"}
        aclrLineColor = {System.Drawing.Color.Red, System.Drawing.Color.Blue}
        alngLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid}
        aintLineWidth = {1, 1}

        asParamName = {"Size", "Unit", "Lookback EOD (days)", "Lookback RT (days)", "Histograms to Plot"}
        alngParamType = {EldeLin.enuParamType.enuParamTypeFloat, _
                     EldeLin.enuParamType.enuParamTypeEnum, _
                     EldeLin.enuParamType.enuParamTypeFloat, _
                     EldeLin.enuParamType.enuParamTypeFloat, _
                     EldeLin.enuParamType.enuParamTypeFloat}
        ' Index 4 is the number of histograms, from 1 to 20, default 5.
        aobjParamDefault = {1, 1, 20, 1, 5}
        aobjParamMin = {0.1, 1, 1, 1, 1}
        aobjParamMax = {10, 3, 250, 20, 20}
        aobjParamInc = {0.1, 1, 1, 1, 1}
        aobjOptiMax = {10, 3, 250, 20, 20}
        aobjOptiInc = {1, 1, 20, 5, 1}
        abExclude = {False, False, False, False, False}
        abLog = {False, True, False, False, False}
        alngListBoxPriority = {0, 3, 0, 0, 0}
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
        Me.SeparateArrays = False
        ' SeparateArrays is set before InitializeIndicator so the base setup sees one combined
        ' array.
        Me.InitializeIndicator((enuIndicatorType.enuIndicatorTypePriceBased))

        'Set the description and short name (< 10 Chars) for the Indicator
        Me.InitializeDescription(STRNAME, "VAP", STRNAME)

        'The following are used for appearing on screen and
        '   the order of the plots passed into Plot Sub
        Me.InitializeDisplaySettings(asPlot.Length, asPlot, aclrLineColor, alngLineStyle, aintLineWidth)


        'The following are used for indicator parameters and ordered
        '   in the same sequence as passed into the constructor
        Me.InitializeParameters(asParamName.Length, asParamName, alngParamType, aobjParamDefault)

        'The following are used for parameter display,
        '   the order of these parameters are the order
        '   that dpParameters.Item() holds the parameters
        Me.InitializeParameterDisplaySettings( _
            aobjParamMin, _
            aobjParamMax, _
            abLog, _
            alngListBoxPriority, _
            aalngChartPane, _
            aasListBoxText)

        'The following are used for optimization only
        'Initialization for Optimized Parameters and Continuation Charts
        '   These only need to be set if you are not using the default
        '   Initialization - be sure to update the Initialize() call with
        '   the new class name
        Me.InitializeOptimization( _
           aobjParamInc, _
           aobjOptiMax, _
           aobjOptiInc, _
           abExclude)

    End Sub

    ''' <summary>
    ''' Only size and the two lookbacks are checked; zero is rejected. Unit and histogram count rely
    ''' on the min and max bounds above.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If Me.ParameterValue(0) <= 0 Then
            sErrorDescription = "Size must be positive."
            Return False

        ElseIf Me.ParameterValue(2) <= 0 _
               OrElse Me.ParameterValue(3) <= 0 Then
            sErrorDescription = "Lookback must be positive."
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Draws the price line, then the volume profile histograms over the lookback chosen for this
    ''' data periodicity.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        'Create the arrays that we will Plot with, notice how
        '   these arrays are dimensioned, do not use:
        '       Redim afArray( oDP.LastRec ), Redim does not change the sequence
        '       Dim afArray(-1) as Single, LastRec can be negative
        Dim afBuyUpper(oDP.NumRec - 1) As Single
        Dim afSellLower(oDP.NumRec - 1) As Single
        Dim bSeperateArrays As Boolean
        Dim lngSize As Single, elngUnit As enuMoneyZoneUnit
        Dim lngHistograms As Integer
        Dim lngLookbackDays As Integer

        'Call GetEntryFilterData to populate the arrays with values, you must pass
        '   these arrays in to your Plot call so that you will be plotting for
        '   the same logic parameters as used in the Back Tester, you should
        '   also use GetEntryFilterData as a base to populate signals for
        '   the Back Tester.
        'Add each of your plots to the chart X at a time where X is the same
        '   number of plots, starting from the left-most as found on screen

        lngSize = Me.ParameterValue(0)
        ' The Unit list box stores 1 to 3, which is converted straight to the enum value.
        elngUnit = CType(CInt(Me.ParameterValue(1)), enuMoneyZoneUnit)
        lngHistograms = CInt(ParameterValue(4))

        ' Data at or finer than one minute uses the RT lookback (index 3, default 1 day); coarser
        ' data uses the EOD lookback (index 2, default 20 days).
        If oDP.Periodicity <= enuPeriodicity.enuPeriodMinutes Then
            lngLookbackDays = CInt(ParameterValue(3))
        Else
            lngLookbackDays = CInt(ParameterValue(2))
        End If

        ' The line is always drawn, even when no histograms are requested.
        RunVolumeAtPriceIndicator(oDP, oIndicators, oPlot, True, _
                                  afBuyUpper, afSellLower, bSeperateArrays, _
                                  mafParamValue, manLineColor, manLineStyle, _
                                  manLineWidth, False)

        ' A count of zero or less skips the profile.
        If lngHistograms <= 0 Then Exit Sub

        ' The histograms take the second plot's colour, style and width, and no zone boundaries
        ' are drawn with them.
        PlotVolumeProfile(oDP, _
                          oPlot, _
                          oIndicators, _
                          lngSize, _
                          elngUnit, _
                          lngLookbackDays, _
                          lngHistograms, _
                          Me.ArrLineColor(1), _
                          Me.ArrLineStyle(1), _
                          Me.ArrLineWidth(1), _
                          False, _
                          enuMoneyZoneBoundaries.enuDefault)


    End Sub
    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, _
            ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' Computes the line data only, with no drawing and no histograms.
        Return RunVolumeAtPriceIndicator(oDP, oIndicators, Nothing, False, _
                    afLongIndicator, afShortIndicator, bSeperateArrays, _
                    mafParamValue, manLineColor, manLineStyle, manLineWidth, False)
    End Function
End Class
