' Wraps the library's indR2VRatio as a zero-based indicator with one integer Periods parameter
' that defaults to 60. GetEntryFilterData fills the long array from the library and points the
' short array at that same array. Plot draws that series and scales the plot to its own values.
Imports System.Drawing

Imports EldeLin

Public Class CR2VRatio
    Inherits CIndicatorBase

    'Constructor
    Public Sub New()
        Dim sDescription As String = ""
        Dim arrDisplayNames() As String = {"Indicator"}

        Dim arrLineColors() As Color = {Color.Blue}
        Dim arrLineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim arrLineWidth() As Int16 = {3}

        Dim arrParameterNames() As String = {"Periods"}
        Dim arrParameterType() As enuParamType = {enuParamType.enuParamTypeInteger}
        Dim arrParameterStart() As Single = {60.0}
        Dim arrParameterStep() As Single = {1.0}
        Dim arrParameterEnd() As Single = {250.0}
        Dim arrOptimizeStart() As Single = {1}
        Dim arrOptimizeEnd() As Single = {250}
        Dim arrOptimizeStep() As Single = {1}
        Dim arrOptimized() As Boolean = {False}
        Dim arrDefaultOptimized() As Boolean = {False}

        Me.MakeProperietary()
        ' This matches GetEntryFilterData, which always returns one array shared by long and
        ' short.
        MyBase.SeparateArrays = False
        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        MyBase.InitializeDescription("R2V Ratio", "R2V", sDescription)
        MyBase.InitializeDisplaySettings(1, arrDisplayNames, arrLineColors, arrLineStyles, arrLineWidth)
        MyBase.InitializeParameters(1, arrParameterNames, arrParameterType, arrParameterStart)
        MyBase.InitializeParameterDisplaySettings(arrParameterStep, arrParameterEnd, arrDefaultOptimized)
        MyBase.InitializeOptimization(arrOptimizeStart, arrOptimizeEnd, arrOptimizeStep, arrOptimized)
    End Sub

    'Valid Parameters
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Periods must be at least 2. A setting of 1 returns False with the message below.
        If MyBase.ParameterValue(0) >= 2.0 Then
            Return True
        Else
            sErrorDescription = "Periods cannot be less than two."
            Return False
        End If
    End Function

    'Plot
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afData(oDP.NumRec - 1), afIndicator(oDP.NumRec - 1) As Single
        Dim bSeperateArrays As Boolean

        If GetEntryFilterData(oDP, oIndicators, afData, afIndicator, bSeperateArrays) = False Then Return
        ' afData is passed as both bound series, so the plotted range follows the data itself.
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afData, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afData, afData)

        oPlot.PlotFullScaleAuto(afData, afData)
    End Sub 'Plot

    'Optimized Entry Signal
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' ParameterValue is a Single, and CInt rounds it to the nearest integer, so 60.0 gives 60.
        If oIndicators.indR2VRatio(oDP, CInt(MyBase.ParameterValue(0)), afLongIndicator) = False Then Return False
        ' This assignment shares one array reference, so a change made through either name shows
        ' in both.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return True
    End Function   'GetEntryFilterData

End Class
