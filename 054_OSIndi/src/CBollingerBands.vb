' Builds the Bollinger Bands indicator: the constructor registers its type, its three lines
' (Upper, Middle, Lower) and its two parameters with the base class, and everything after works
' from those settings. Plot and GetEntryFilterData both call PlotBOL, which has the indicator
' library compute the bands from closing prices. Plot asks it to draw the three lines, while
' GetEntryFilterData asks only for the arrays and returns the upper band as the long series and
' the lower band as the short series. ValidParameters rejects a period count below two.
Imports EldeLin
Imports OSUtility
Imports System.Windows.Forms

Public NotInheritable Class CBollingerBands
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        ' Registering it as a price envelope fits how PlotBOL draws its lines, through
        ' PlotPriceIndicator over the price range, not in a separate pane.
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)
        Call InitializeDescription("Bollinger Bands", "BOL", "Bollinger bands: moving average with bands at a number of standard deviations")
        Call InitializeDisplaySettings(3, New String() {"Upper", "Middle", "Lower"}, New Color() {Color.Red, Color.Blue, Color.Green})
        ' The order of names here fixes the indexes into mafParamValue, so Periods is slot 0
        ' (default 20) and Std. Dev. is slot 1 (default 1.96), matching the constants below.
        Call InitializeParameters(2, New String() {"Periods", "Std. Dev."}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, New Single() {20, 1.96F})
        Call InitializeParameterDisplaySettings(New Single() {2, 0.5F}, New Single() {200, 5})
        ' Each array holds one value per parameter in the same order as InitializeParameters, so
        ' Periods gets 2, 200, 1 and True, and Std. Dev. gets 0.5, 5, 0.25 and False.
        Call InitializeOptimization(New Single() {2, 0.5F}, New Single() {200, 5}, New Single() {1, 0.25F}, New Boolean() {True, False})
    End Sub

    '-------------------------------------------------------------------------------
    'Bollinger Bands
    'Input Parameters:
    'Close()
    '
    '
    'Closing Prices to be considered
    'Standard Deviation  (I.E. 1.96, 1.65, etc)
    'Total Periods
    '
    'typ
    'Dev
    'Periods
    'Output Parameters:
    'Bands       ' returns bollinger band values
    'User Interface:
    '
    'Int1|1|Periods|2||20|False
    'Double1|1|Std. Dev.|0||1.96|False
    '
    'Signal Interface:
    'Signal1|1|Price Crosses Mid-Band
    'Signal2|1|Price Crosses Upper-Band
    'Signal3|1|Price Crosses Lower-Band
    'Trigger1|Long Activated
    'Trigger2|Short Activated
    '-----------------------------------------------------------------------------
    Private Const mnPARAM_PERIODS As Integer = 0
    ''' <summary>
    ''' Both constants must stay in step with the parameter order given in the constructor.
    ''' </summary>
    Private Const mnPARAM_DEVIATIONS As Integer = 1
    '''<summary>Determines if the current paramter settings will allow the indicator to be plotted.</summary>
    '''<remarks>This function is called automatically before the Plot function call.</remarks>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Const sPROCEDURE As String = "ValidParameters"
        Dim sNATIVE_EXCEPTION_INFO As String = String.Empty
        Try
            ' Only Periods is checked, so 1 fails and 2 passes, while any Std. Dev. value is
            ' accepted here.
            If mafParamValue(mnPARAM_PERIODS) < 2 Then
                sErrorDescription = "Periods cannot be less than two (2)."
                ' Exit Function leaves the Boolean result at its default of False, which is how
                ' the failure reaches the caller along with sErrorDescription.
                Exit Function
            End If
            Return True
        Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_EXCEPTION_INFO)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATIVE_EXCEPTION_INFO, False)
        End Try
    End Function
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)

        Const sPROCEDURE As String = "Plot"
        Dim sNATIVE_EXCEPTION_INFO As String = String.Empty
        Try
            Dim afLongIndicator() As Single
            Dim afShortIndicator() As Single

            ' The two arrays are passed empty and filled ByRef by PlotBOL; here they are needed
            ' only as targets, because drawing happens inside PlotBOL.
            PlotBOL(oDP, afLongIndicator, afShortIndicator, oIndicators, oPlot, True)
        Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_EXCEPTION_INFO)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATIVE_EXCEPTION_INFO, False)
        End Try

    End Sub
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE As String = "GetEntryFilterData"
        Dim sNATIVE_EXCEPTION_INFO As String = String.Empty
        Try
            ' The upper and lower bands are different series, so the caller is told to use the two
            ' arrays separately.
            bSeperateArrays = True
            ' Passing Nothing with bShouldPlot False makes PlotBOL compute the bands without
            ' drawing, and its success flag becomes this function's result.
            Return PlotBOL(oDP, afLongIndicator, afShortIndicator, oIndicators, Nothing, False)
        Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_EXCEPTION_INFO)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATIVE_EXCEPTION_INFO, False)
        End Try

    End Function
    Private Function PlotBOL(ByVal oDP As EldeLin.CNSDPBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
        Dim afIndicator() As Single
        Dim afXBand As Single()
        Dim bRetVal As Boolean

        With oDP
            ' Among the outputs, afLongIndicator is drawn as the upper band, afXBand as the middle
            ' band and afShortIndicator as the lower band.
            bRetVal = oIndicators.indBollingerBands(0, .NumRec, .ArrClose, mafParamValue(mnPARAM_PERIODS), mafParamValue(mnPARAM_DEVIATIONS), afLongIndicator, afIndicator, afXBand, afShortIndicator)

            ' VB's And evaluates every operand, so the Nothing check guards only the drawing
            ' calls. The lines are drawn only when the library call succeeded and a plot object
            ' was supplied.
            If bRetVal And bShouldPlot And Not IsNothing(oPlot) Then
                ' The index range is inclusive, so with NumRec = 100 each line covers bars 0
                ' through 99. Style index 0, 1 and 2 follows the Upper, Middle and Lower order set
                ' in the constructor.
                oPlot.PlotPriceIndicator(0, .NumRec - 1, afLongIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
                oPlot.PlotPriceIndicator(0, .NumRec - 1, afXBand, manLineColor(1), manLineStyle(1), manLineWidth(1))
                oPlot.PlotPriceIndicator(0, .NumRec - 1, afShortIndicator, manLineColor(2), manLineStyle(2), manLineWidth(2))
            End If
        End With

        ' The library's success flag is returned whether or not anything was drawn.
        Return bRetVal
    End Function
End Class
