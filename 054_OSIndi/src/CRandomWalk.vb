Imports System.Math
Imports EldeLin
Imports OSUtility
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports OSIndi.modIndicators

#Region " Class CIndRandomWalk "

''' <summary>
''' Random Walk 
''' </summary>
''' <remarks>
''' Returns the Random Walk Index values
''' </remarks>   

Public NotInheritable Class CRandomWalk

    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("Random Walk Index", "RWI", "Random walk index of highs and lows")
        Call InitializeDisplaySettings(2, New String() {"RWI High", "RWI Low"}, New Color() {Color.Green, Color.Red})
        Call InitializeParameters(2, New String() {"Min Periods", "Max Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {2, 14})
        Call InitializeParameterDisplaySettings(New Single() {2, 2}, New Single() {50, 200})
        Call InitializeOptimization(New Single() {2, 2}, New Single() {50, 200}, New Single() {1, 1}, New Boolean() {True, True})
    End Sub

#Region "Constants"

    'Parameter enumerations.
    Private Const mnPARAM_MIN_PERIODS As Integer = 0
    ''' <summary>
    ''' Positions in mafParamValue: 0 holds the minimum period and 1 the maximum. ValidParameters
    ''' and PlotIndicator both read through these, so renumbering changes which user setting each
    ''' one uses.
    ''' </summary>
    Private Const mnPARAM_MAX_PERIODS As Integer = 1

#End Region

#Region " Methods "

#Region " Public "

    ''' <summary>
    ''' ValidParameters for CRandomWalk.
    ''' </summary>
    ''' <param name="sErrorDescription">String containing text that is reported if a Validation Error occurs.</param>
    ''' <returns>Boolean value.</returns>
    ''' <remarks>
    ''' Are the parameters for the Indicator Data Valid?
    ''' </remarks>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try

            'The parameters for the Indicator should be tested here.
            If mafParamValue(mnPARAM_MIN_PERIODS) < 2 Then

                ' Both periods need at least 2. PlotIndicator repeats these checks, so a caller
                ' that skips validation still gets False instead of a computation.
                sErrorDescription = "Min Periods must be greater than one (1)."
                Return False

            End If

            If mafParamValue(mnPARAM_MAX_PERIODS) < 2 Then
                sErrorDescription = "Max Periods must be greater than one (1)."
                Return False
            End If

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try


    End Function

    ''' <summary>
    ''' Plot(Overrides) method for the CRandomWalk class.
    ''' </summary>
    ''' <param name="oDP">Data Provider</param>
    ''' <param name="oIndicators">Indicator Library</param>
    ''' <param name="oPlot">System Ex Plot</param>
    ''' <param name="oSignals">Vote Line</param>
    ''' <remarks>
    ''' Plot() is the standard method for the creation and the plotting an indicator to a 
    ''' system or symbol chart.  It requires the declaration and setting of two arrays of floats
    ''' one containing the actual indicator values along the bars and the second containing the 
    ''' actual values of any bands to be plotted.  The definition and setting of these values are done
    ''' by the user inside Plot according to the function of the indicator.  The number of bands is
    ''' determined by the presence of MPBandsAllowed or MPBandsFixed in MultiPurposeFlags.  If MPBandsAllowed
    ''' is set, then the Band() property determines the number of bands (0 defaults to 3) and an appropriate
    ''' plotting function must be used.  If MPBandsFixed is set, then the number of bands is fixed
    ''' according to .FixedBands and the same code is used despite the value of Bands().  Note the above
    ''' order of precedence.  If MPBandsAllowed is set (whether or not MPBandsFixed is set, 
    '''  MPBandsFixed is ignored.
    ''' </remarks>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotExBase, _
                              ByVal oSignals As CVoteLineBase)

        Dim sNativeInfo As String = String.Empty

        Try
            'the public Plot as well as GetEntryFilterData both call PlotIndicator.  With it, you have 
            'optional plotting of the arrays and you return two seperate arrays.
            Dim afRWIHigh() As Single, afRWILow() As Single
            ' The Boolean result is ignored. When PlotIndicator fails, nothing is drawn and
            ' nothing is logged.
            PlotIndicator(oDP, afRWIHigh, afRWILow, oIndicators, oPlot, True)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' GetEntryFilterData for CRandomWalk.
    ''' </summary>
    ''' <param name="oDP">Data Provider</param>
    ''' <param name="oIndicators">Indicator Library</param>
    ''' <param name="afLongIndicator">Filter Data array for Long Signals</param>
    ''' <param name="afShortIndicator">Filter Data array for Short Signals</param>
    ''' <param name="bSeperateArrays">Indicates that Symmetric Filter data should share array</param>
    ''' <returns>Boolean value</returns>
    ''' <remarks>
    ''' Entry Filter data returns the data for filtering and confirming long_entry and short entry signals.
    ''' The method is not called by the CIndicatorBase, but by the other system objects.  Therefore,
    ''' it is not necessary to implement it for a standard indicator.  Currently, however, if
    ''' implemented, the returned information can be used with the Plot and PlotLabel methods 
    ''' of the CVoteLine.  Currently, it is used with experimental object oIndicator, created
    ''' by the constant service.
    ''' </remarks>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase,
                                                 ByVal oIndicators As CIndicatorLibBase,
                                                 ByRef afLongIndicator() As Single,
                                                 ByRef afShortIndicator() As Single,
                                                 ByRef bSeperateArrays As Boolean) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try

            ' Set before the call, so the caller is told the arrays are separate even when
            ' PlotIndicator returns False.
            bSeperateArrays = True
            ' Passing Nothing for the plot works only because bShouldPlot is False, which keeps
            ' PlotIndicator from reaching oPlot.
            Return PlotIndicator(oDP, afLongIndicator, afShortIndicator, oIndicators, Nothing, False)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

#End Region

#Region " Private "

    ''' <summary>
    ''' PlotIndicator for CIndRandomWalk.
    ''' </summary>
    ''' <param name="oDP">Data Provider</param>
    ''' <param name="afRWIHigh">Random Walk High values</param>
    ''' <param name="afRWILow">Random Walk Low values</param>
    ''' <param name="oIndicators">Indicator Library</param>
    ''' <param name="oPlot">Plot object</param>
    ''' <param name="bShouldPlot">Bool indicating plotting</param>
    ''' <returns>Boolean value.</returns>
    Private Function PlotIndicator(ByVal oDP As CNSDPBase, _
                                   ByRef afRWIHigh() As Single, _
                                   ByRef afRWILow() As Single, _
                                   ByVal oIndicators As CIndicatorLibBase, _
                                   ByVal oPlot As CSystemPlotBase, _
                                   ByVal bShouldPlot As Boolean) As Boolean

        ' An empty series passes this test but fails the bar check below. With NumRec of 0 the
        ' limit is -1, and every period that gets that far is at least 2.
        If oDP.NumRec < 0 Then
            Return False
        ElseIf mafParamValue(mnPARAM_MIN_PERIODS) < 2 Then
            Return False
        ElseIf mafParamValue(mnPARAM_MAX_PERIODS) < 2 Then
            Return False
        End If

        ' Only the larger period is compared, and it must not exceed NumRec - 1. With 20 bars,
        ' periods up to 19 are accepted and 20 is rejected.
        If Math.Max(mafParamValue(mnPARAM_MIN_PERIODS), mafParamValue(mnPARAM_MAX_PERIODS)) > oDP.NumRec - 1 Then
            Return False
        End If

        Dim bRandomWalk As Boolean

        'Fill the arrays with the indication's values by calling the indicator function.
        Dim afRandomWalk() As Single
        bRandomWalk = oIndicators.indRandomWalk(0, _
                                   oDP.NumRec, _
                                   oDP.ArrHigh, _
                                   oDP.ArrLow, _
                                   oDP.ArrClose, _
                                   mafParamValue(mnPARAM_MIN_PERIODS), _
                                   mafParamValue(mnPARAM_MAX_PERIODS), _
                                   afRWIHigh, _
                                   afRWILow, _
                                   afRandomWalk)

        ' Both operands are Booleans already computed, so oPlot is touched only after a successful
        ' computation with plotting requested. Both lines get the same low and high fill bounds,
        ' so they share one scale.
        If bRandomWalk And bShouldPlot Then

            'Call the indicator data plot with variable fill. 
            'Plot High line
            oPlot.PlotFullIndicator(0, _
                   oDP.NumRec - 1, _
                  afRWIHigh, _
                  manLineColor(0), _
                  manLineStyle(0), _
                  manLineWidth(0), _
                  afRWILow, _
                  afRWIHigh)

            'Plot Low line
            oPlot.PlotFullIndicator(0, _
                   oDP.NumRec - 1, _
                  afRWILow, _
                  manLineColor(1), _
                  manLineStyle(1), _
                  manLineWidth(1), _
                  afRWILow, _
                 afRWIHigh)

            'Call the auto scale plot.
            oPlot.PlotFullScaleAuto(afRWILow, afRWIHigh)

        End If

        ' The library's result is returned whether or not anything was drawn.
        Return bRandomWalk

    End Function

#End Region

#End Region

End Class

#End Region
