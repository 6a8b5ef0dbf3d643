' Wraps the OptiSmooth calculation of the CACT2IndicatorLib as a price-based indicator with one
' integer period. The constructor registers that parameter and one plot line with the base class.
' Plot and GetEntryFilterData both route through PlotBOL, which computes the series over every
' record of closes. Plot draws the series and keeps no array, while GetEntryFilterData returns one
' array as both the long and short filter.
Imports System.Drawing
Imports EldeLin

Public NotInheritable Class COptiSmooth : Inherits CIndicatorBase


    '* Description: Constructor
    Sub New()

        Dim asParamDescription() As String
        Dim aColors() As System.Drawing.Color
        Dim aStyles() As enuLineStyle
        Dim abShowInFilterList() As Boolean
        Dim aenuTypes() As enuParamType
        Dim aDefaultVal(), aMinVal(), aMaxVal(), aStepVal() As Single
        Dim aDisplayMin(), aDisplayMax() As Single

        ReDim asParamDescription(0)                     ' Redimension Array (one indicator)
        ReDim aColors(0)                                ' Colors of Components

        '                                               ' Line Width and Style of Components
        '-----------------------------------------------------------------------------
        aColors(0) = Color.Blue
        ReDim aStyles(0)
        aStyles(0) = enuLineStyle.enuLineStyleSolid

        '                                               ' System Parameters
        '------------------------------------------------------------------------------
        ReDim asParamDescription(0)                     ' Redimension arrays
        ReDim aenuTypes(0)
        ReDim aDefaultVal(0)
        ReDim aMinVal(0)
        ReDim aMaxVal(0)
        ReDim aStepVal(0)
        ReDim abShowInFilterList(0)
        ReDim aDisplayMin(0)
        ReDim aDisplayMax(0)

        asParamDescription(0) = "Periods"
        aenuTypes(0) = enuParamType.enuParamTypeInteger
        ' Default 10 and optimization range 2 to 100 in steps of 1; ValidParameters enforces the
        ' same lower bound of 2.
        aDefaultVal(0) = 10
        aMinVal(0) = 2
        aMaxVal(0) = 100
        aStepVal(0) = 1
        abShowInFilterList(0) = False
        aDisplayMin(0) = 2
        aDisplayMax(0) = 100

        MyBase.SeparateArrays = True
        InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        InitializeDescription("OptiSmooth Filter", "OSF", "OptiSmooth Filter")
        InitializeDisplaySettings(1, New String() {"OptiSmooth"}, aColors, aStyles)
        InitializeParameters(asParamDescription.Length, asParamDescription, aenuTypes, aDefaultVal)
        InitializeParameterDisplaySettings(aDisplayMin, aDisplayMax)
        InitializeOptimization(aMinVal, aMaxVal, aStepVal, abShowInFilterList)

    End Sub


    '* Description: Returns False if the parameters will be incompatible
    '*              with the system because no trades can be generated.
    Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' The period is held as Single, so a value such as 1 is rejected here before any
        ' calculation runs.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Min Periods cannot be less than two (2)."
            Return False
        Else
            Return True
        End If

    End Function


    '* Description: Plots up to 2 indicators
    Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        ' Nothing stands in for the output array, so the computed series is used only for drawing;
        ' True requests the plot.
        PlotBOL(oDP, Nothing, oIndicators, oPlot, True)

    End Sub


    '* Description: Create the indicator code here
    Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' Long and short read a single series, so the caller is told the arrays are not separate.
        bSeperateArrays = False

        If Not PlotBOL(oDP, afLongIndicator, oIndicators, Nothing, False) Then
            Return False
        End If

        ' Array assignment copies the reference, so both names point at one array and a change
        ' through either is seen by both.
        afShortIndicator = afLongIndicator

        Return True

    End Function


    '* Description: Put your plot call here
    Private Overloads Function PlotBOL(ByVal oDP As CNSDPBase, ByRef afIndi() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

        Dim oIndicatorLib As New CACT2IndicatorLib

        With oDP
            ' Starts at record 0 over all NumRec closes with the period converted to Integer; on
            ' failure it returns False, so callers neither plot nor use the array.
            If Not oIndicatorLib.indOptiSmooth(0, .NumRec, CInt(mafParamValue(0)), oDP.ArrClose(), afIndi) Then Return False
            oIndicatorLib = Nothing
            ' GetEntryFilterData passes Nothing and False, so only Plot ever draws.
            If bShouldPlot And Not IsNothing(oPlot) Then oPlot.PlotPriceIndicator(0, .NumRec - 1, afIndi, manLineColor(0), manLineStyle(0), manLineWidth(0))
        End With

        Return True

    End Function


End Class
