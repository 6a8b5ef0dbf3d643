' Defines the Adaptive RSI oscillator. The constructor registers its names, one orange plot line
' and two integer parameters, the minimum and maximum cycle period. ValidParameters checks that
' this pair is usable. Plot and GetEntryFilterData both compute the same series with
' CAdaptiveIndicatorLib.indAdaptRelStrengthIndex over every record of the provider's close prices.
' Plot draws it in a sub-window with ticks at 70, 50 and 30, while GetEntryFilterData returns it
' as the filter for both long and short entries.
Option Strict On
Option Explicit On
Imports EldeLin
Imports System.Drawing
Imports System.Math

Public NotInheritable Class CAdaptRelStrengthIndex
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()

        'Set classification
        InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)

        'Provide intitial values
        Dim sShortName As String = "ARSI"
        Dim sLongName As String = "Adaptive RSI"
        Dim sDescription As String = ""
        InitializeDescription(sLongName, sShortName, sDescription)

        'Provide intitial values
        Dim nNumPlotLines As Integer = 1
        Dim asPlotLineLabels() As String = {"Adaptive RSI"}
        Dim anPlotLineColor() As Color = {Color.Orange}
        InitializeDisplaySettings(nNumPlotLines, asPlotLineLabels, anPlotLineColor)

        'Provide intitial values
        Dim nNumParams As Integer = 2
        Dim asParamNames() As String = {"Min Periods", "Max Periods"}
        Dim aenuParamType() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}
        ' The defaults of 6 and 50 satisfy ValidParameters, which needs Min of at least 2, Max of
        ' at least 3 and Max strictly above Min.
        Dim afParamDefault() As Single = {6, 50}
        Dim afOptimizeStart() As Single = {2, 6}
        Dim afOptimizeStep() As Single = {22, 100}
        Dim afOptimizeStop() As Single = {4, 8}
        Dim abDefaultOptimize() As Boolean = {False, False}
        InitializeParameters(nNumParams, asParamNames, aenuParamType, afParamDefault)

        'Define the external format of parameters
        Dim afParamReference() As Single = {2, 3}
        Dim afParamMultiplier() As Single = {100, 100}
        InitializeParameterDisplaySettings(afParamReference, afParamMultiplier, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afOptimizeStart, afOptimizeStep, afOptimizeStop, abDefaultOptimize)
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afIndicator() As Single, nIdx As Integer

        Dim afSubPlotTicks() As Single = {70, 50, 30}
        Dim asSubPlotTickLabels() As String = {"70", "50", "30"}
        ' Each period must lie between 1 and the record count, or nothing is drawn. The library
        ' also returns False for fewer than seven records, so the If below then plots nothing.
        If ParameterValue(0) <= 0 Or ParameterValue(0) > oDP.NumRec Then Exit Sub
        If ParameterValue(1) <= 0 Or ParameterValue(1) > oDP.NumRec Then Exit Sub
        If oDP.NumRec <= 0 Then Exit Sub

        Dim oAdaptiveIndicatorLib As New CAdaptiveIndicatorLib
        With oDP
            ' CInt rounds the stored Single parameter values to whole periods before they reach
            ' the library.
            If oAdaptiveIndicatorLib.indAdaptRelStrengthIndex(0, .NumRec, CInt(mafParamValue(0)), CInt(mafParamValue(1)), .ArrClose, afIndicator) Then
                Dim dZero() As Single, dUpper() As Single
                ' dZero keeps its default of all zeros and is the lower scale bound. dUpper starts
                ' as a constant 100 and is replaced by what indMaxArray returns for itself and the
                ' indicator, becoming the upper bound for both plotting calls.
                ReDim dZero(.NumRec - 1), dUpper(.NumRec - 1)
                For nIdx = 0 To .NumRec - 1
                    dUpper(nIdx) = 100
                Next nIdx
                dUpper = oIndicators.indMaxArray(0, .NumRec, dUpper, afIndicator)
                oPlot.PlotFullIndicator(0, .NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), dZero, dUpper)
                ' The count 3 matches the three tick values and labels declared at the top of
                ' Plot.
                oPlot.PlotFullScaleCustom(3, afSubPlotTicks, asSubPlotTickLabels, dZero, dUpper, False, oPlot.Palette(enuPCDPalette.enuPalScale))

            End If
        End With
    End Sub

    'Provides status for the parameters
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Checks run in order and only the first failure is reported; for example, Min 6 and Max 6
        ' pass the first two tests and fail the third.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Min Periods cannot be less than two (2)."
        ElseIf mafParamValue(1) < 3 Then
            sErrorDescription = "Max Periods cannot be less than three (3)."
        ElseIf mafParamValue(1) <= mafParamValue(0) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
        Else
            Return True
        End If

        Return False
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        If Me.ParameterValue(0) <= 0 Or Me.ParameterValue(0) > oDP.NumRec Then Return False
        If Me.ParameterValue(1) <= 0 Or Me.ParameterValue(1) > oDP.NumRec Then Return False
        If oDP.NumRec <= 0 Then Return False

        Dim bResult As Boolean
        Dim oAdaptiveIndicatorLib As New CAdaptiveIndicatorLib
        With oDP
            bResult = oAdaptiveIndicatorLib.indAdaptRelStrengthIndex(0, .NumRec, CInt(mafParamValue(0)), CInt(mafParamValue(1)), .ArrClose, afLongIndicator)
            ' Assigning the array makes long and short share one array object, so a caller
            ' changing one changes the other. bSeperateArrays is set False because one series
            ' serves both sides.
            If bResult Then afShortIndicator = afLongIndicator
            bSeperateArrays = False
        End With
        Return bResult

    End Function


End Class
