' Exposes the SmoothD calculation of the CACT2IndicatorLib as a zero-based indicator driven by
' three integer periods and the closing prices. The constructor registers the three parameters and
' two plot lines, the SmoothD series and its trigger line. ValidParameters checks the periods in a
' fixed order before use. Plot computes both series and draws them against a zero level.
' GetEntryFilterData makes the same call but keeps only the SmoothD series, returning it as both
' the long and short filter.
Imports System.Drawing
Imports EldeLin

Public NotInheritable Class CSmoothD : Inherits CIndicatorBase


    '* Description: Constructor
    Sub New()

        Dim asParamDescription() As String
        Dim aColors() As System.Drawing.Color
        Dim aStyles() As enuLineStyle
        Dim aWidths() As Short
        Dim abShowInFilterList() As Boolean
        Dim aenuTypes() As enuParamType
        Dim aDefaultVal(), aMinVal(), aMaxVal(), aStepVal() As Single
        Dim aDisplayMin(), aDisplayMax() As Single

        ReDim asParamDescription(2)                     ' Redimension Array (two indicator)
        ReDim aColors(1)                                ' Colors of Components

        '                                               ' Line Width and Style of Components
        '-----------------------------------------------------------------------------
        aColors(0) = Color.Blue
        aColors(1) = Color.Red
        ReDim aStyles(1)
        aStyles(0) = enuLineStyle.enuLineStyleSolid
        aStyles(1) = enuLineStyle.enuLineStyleDash
        ' Both lines are one unit wide; the widths are passed explicitly to
        ' InitializeDisplaySettings along with the colours and styles.
        ReDim aWidths(1)
        aWidths(0) = 1
        aWidths(1) = 1

        '                                               ' System Parameters
        '------------------------------------------------------------------------------
        ReDim asParamDescription(2)                     ' Redimension arrays
        ReDim aenuTypes(2)
        ReDim aDefaultVal(2)
        ReDim aMinVal(2)
        ReDim aMaxVal(2)
        ReDim aStepVal(2)
        ReDim abShowInFilterList(2)
        ReDim aDisplayMin(2)
        ReDim aDisplayMax(2)

        ' Index 0 is the short period (default 12), index 1 the longer period (default 26) and
        ' index 2 the trigger (default 9). Plot and GetEntryFilterData pass them to indSmoothD in
        ' this order.
        asParamDescription(0) = "Short Periods"
        aenuTypes(0) = enuParamType.enuParamTypeInteger
        aDefaultVal(0) = 12
        aMinVal(0) = 2
        aMaxVal(0) = 100
        aStepVal(0) = 1
        abShowInFilterList(0) = False
        aDisplayMin(0) = 2
        aDisplayMax(0) = 100

        asParamDescription(1) = "Max Periods"
        aenuTypes(1) = enuParamType.enuParamTypeInteger
        aDefaultVal(1) = 26
        aMinVal(1) = 3
        aMaxVal(1) = 100
        aStepVal(1) = 1
        abShowInFilterList(1) = False
        aDisplayMin(1) = 3
        aDisplayMax(1) = 100

        asParamDescription(2) = "Trigger Periods"
        aenuTypes(2) = enuParamType.enuParamTypeInteger
        aDefaultVal(2) = 9
        aMinVal(2) = 2
        aMaxVal(2) = 100
        aStepVal(2) = 1
        abShowInFilterList(2) = False
        aDisplayMin(2) = 2
        aDisplayMax(2) = 100

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        InitializeDescription("SmoothD", "SmoothD", "SmoothD")
        InitializeDisplaySettings(2, New String() {"SmoothD", "Trigger Line"}, aColors, aStyles, aWidths)
        InitializeParameters(asParamDescription.Length, asParamDescription, aenuTypes, aDefaultVal)
        InitializeParameterDisplaySettings(aDisplayMin, aDisplayMax)
        InitializeOptimization(aMinVal, aMaxVal, aStepVal, abShowInFilterList)

    End Sub


    '* Description: Plots up to 2 indicators
    Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Dim oIndicatorLib As New CACT2IndicatorLib
        Dim afSmoothD() As Single, afTrigger() As Single               ' Smoothing parameters
        Dim aLevel(0) As Single
        Dim aLabel(0) As String

        With oDP
            ' The three periods are converted to Integer and both output arrays are filled from
            ' record 0 over all NumRec closes; if the call fails, nothing is drawn.
            If Not oIndicatorLib.indSmoothD(0, .NumRec, CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), .ArrClose(), afSmoothD, afTrigger) Then Exit Sub

            ' Both lines start where SmoothD stops being FLT_FLOOR (Single.MinValue), as in the
            ' SmoothD system.
            oPlot.PlotFullIndicator(GetStartIndex(afSmoothD), .NumRec - 1, afSmoothD, manLineColor(0), manLineStyle(0), manLineWidth(0), afSmoothD, afSmoothD)
            ' The trigger line takes its scale bounds from the SmoothD array, so both lines share
            ' one vertical scale.
            oPlot.PlotFullIndicator(GetStartIndex(afSmoothD), .NumRec - 1, afTrigger, manLineColor(1), manLineStyle(1), manLineWidth(1), afSmoothD, afSmoothD)
            aLevel(0) = 0
            aLabel(0) = "0"
            ' One custom level at 0, scaled to the SmoothD values, marks the zero line of this
            ' zero-based indicator.
            oPlot.PlotFullScaleCustom(1, aLevel, aLabel, afSmoothD, afSmoothD, False, oPlot.Palette(enuPCDPalette.enuPalScale))
        End With

        oIndicatorLib = Nothing

    End Sub


    '* Description: Returns False if the parameters will be incompatible
    '*              with the system because no trades can be generated.
    Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Checks run in order and stop at the first failure. With the defaults 12, 26, 9 all pass.
        ' With 30 and 26, the first two checks pass and the third rejects the pair because 26 is
        ' not greater than 30.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Short Periods cannot be less than two (2)."
            Return False
        ElseIf mafParamValue(1) < 3 Then
            sErrorDescription = "Long Periods cannot be less than three (3)."
            Return False
        ElseIf mafParamValue(1) <= mafParamValue(0) Then
            sErrorDescription = "Long Periods must be greater than Short Periods."
            Return False
        ElseIf mafParamValue(2) < 2 Then
            sErrorDescription = "Trigger Periods cannot be less than two (2)."
            Return False

        End If

        Return True

    End Function


    '* Description: Create the indicator code here
    Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim oIndicatorLib As New CACT2IndicatorLib
        ' Receives the trigger series, which the entry filter does not use.
        Dim afDummy() As Single
        ' Starts False, so if the guarded block is skipped the function reports failure and leaves
        ' the output arrays untouched.
        Dim bReturnCode As Boolean

        With oDP

            ' A first period at or below 0 skips the calculation, and bSeperateArrays then keeps
            ' whatever value the caller passed in.
            If mafParamValue(0) > 0 Then
                bReturnCode = oIndicatorLib.indSmoothD(0, .NumRec, CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), .ArrClose(), afLongIndicator, afDummy)
                ' The short filter gets the same array reference only on success, so both sides
                ' then read identical values.
                If bReturnCode Then afShortIndicator = afLongIndicator
                bSeperateArrays = False
            End If

        End With

        oIndicatorLib = Nothing

        Return bReturnCode

    End Function

End Class
