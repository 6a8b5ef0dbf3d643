Option Strict Off
Option Explicit On

Imports EldeLin
Imports System.Drawing

''' <summary>This class implements the moving average of the relative strength index (RSI) indicator.</summary>
''' <remarks>
'''      Both the MA and RSI indicators will calculate the initial average values
''' by using an initial simple moving average for p bars. On the other hand, when
''' smoothing an indicator with another indicator (the MA of the RSI) does p values
''' need to be dropped at the beginning of the smoothing indicator? Or can we
''' simply begin smoothing as soon as we have p values of the RSI to work with?
''' How we decide to handle this will impact any results/signals we produce with
''' the MA of the RSI. However, we haven't seen any information on how TS handles
''' this, and we haven't been able to figure it out. So we've decided to go with
''' the ‘keep it simple’ method of handling the smoothing of indicators by themselves
''' only, which we have already implemented.
''' </remarks>
Public Class CIndMovingAverageOfRSIIndicator
    Inherits CIndicatorBase

    ''' <summary>
    ''' Shared helper whose indRelativeStrengthIndexMovingAverage builds the values this indicator
    ''' plots and filters on.
    ''' </summary>
    Private oIndicators2 As New CIndicators2Lib


    '-------------------------------- Indicator Parameters ------------------------------
    Private Const mnPARAM_RS_PERIODS As Integer = 0
    Private Const mnPARAM_MA_PERIODS As Integer = 1
    '--------------------------------------------------------------------------------------

    Public Sub New()

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        InitializeDescription("Relative Strength Index MA", "RSI-MA", "")
        InitializeDisplaySettings(1, Nothing, _
                                  New Color() {Color.CadetBlue}, _
                                  New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, _
                                  Nothing)
        ' Parameter order must match the mnPARAM constants: index 0 is the RSI periods (default
        ' 14), index 1 the MA periods (default 20).
        InitializeParameters(2, _
                             New String() {"Relative Strength Periods", "Moving Average Periods"}, _
                             New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
                             New Single() {14, 20})

        'Set database parameters display format
        InitializeParameterDisplaySettings(New Single() {1, 1}, New Single() {100, 100}, Nothing, Nothing, Nothing, Nothing)


        InitializeOptimization(New Single() {3, 3}, _
                               New Single() {22, 22}, _
                               New Single() {4, 4}, _
                               New Boolean() {True, True})

    End Sub

    ''' <summary>
    ''' The MA periods are checked first, so when both are below 3 only the MA message is returned.
    ''' Any failure returns False with sErrorDescription set.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If mafParamValue(mnPARAM_MA_PERIODS) < 3 Then
            sErrorDescription = "Moving Average Periods must be greater than two (2)."
        ElseIf mafParamValue(mnPARAM_RS_PERIODS) < 3 Then
            sErrorDescription = "Relative Strength Indicator Periods must be greater than two (2)."
        Else
            Return True
        End If

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        'Create the indicator
        PlotIndicator(oDP, Nothing, oIndicators, oPlot, True)

    End Sub

    ''' <summary>
    ''' The short array is a clone of the long array, so both sides filter on the same values but
    ''' each can be changed without touching the other.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        'Create the indicator
        GetEntryFilterData = PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False)

        'Set other information
        If GetEntryFilterData Then afShortIndicator = afLongIndicator.Clone
        ' Set even when building the indicator failed, so callers always get a defined value.
        bSeperateArrays = False

    End Function

#Region "Private Utility Routines"
    ''' <summary>
    ''' Returns False and leaves afIndicator untouched when RS plus MA periods exceed NumRec or
    ''' either is below 1. With the defaults, 14 + 20 = 34 records are needed.
    ''' </summary>
    Private Function PlotIndicator(ByVal oDP As CNSDPBase, _
                                   ByRef afIndicator() As Single, _
                                   ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, _
                                   ByVal bShouldPlot As Boolean) As Boolean

        Dim bResult As Boolean

        'Check parameters
        If mafParamValue(mnPARAM_RS_PERIODS) + mafParamValue(mnPARAM_MA_PERIODS) > oDP.NumRec Then Exit Function
        If mafParamValue(mnPARAM_RS_PERIODS) < 1 Then Exit Function
        If mafParamValue(mnPARAM_MA_PERIODS) < 1 Then Exit Function


        'Create the data based on the selected indicator
        bResult = oIndicators2.indRelativeStrengthIndexMovingAverage(0, oDP.NumRec, oDP.ArrClose, mafParamValue(mnPARAM_RS_PERIODS), mafParamValue(mnPARAM_MA_PERIODS), afIndicator, oIndicators)
        If bResult = False Then
            Return (False)
        End If

        ' oPlot is Nothing when called from GetEntryFilterData, so it may only be used when
        ' bShouldPlot is True.
        If bShouldPlot Then
            With oPlot
                ' Plotting starts at RS + MA periods (34 with the defaults) to skip the warm-up
                ' bars. The line's own values also serve as the min and max scale arrays.
                .PlotFullIndicator(CInt(mafParamValue(mnPARAM_RS_PERIODS)) + CInt(mafParamValue(mnPARAM_MA_PERIODS)), oDP.NumRec - 1, _
                      afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), _
                      afIndicator, afIndicator)
                .PlotFullScaleAuto(afIndicator, afIndicator)
            End With
        End If

        Return (True)

    End Function
#End Region

End Class
