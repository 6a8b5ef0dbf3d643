Imports System.Math
Imports EldeLin
Imports OSUtility
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports OSIndi.modIndicators

#Region " Class CRelativeVolatilityIndex "

''' <summary>
''' Relative volatility index study. Computes one line from closing prices with two periods, draws
''' it on an auto scale, and returns it as a shared entry-filter array.
''' </summary>
Public NotInheritable Class CRelativeVolatilityIndex

    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Relative Volatility Index", "RVI", "Relative volatility index of closing prices")
        Call InitializeDisplaySettings(1, New String() {"RVI"}, New Color() {Color.Blue})
        Call InitializeParameters(2, New String() {"Periods", "Standard Deviation Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {14, 10})
        Call InitializeParameterDisplaySettings(New Single() {2, 2}, New Single() {200, 100})
        Call InitializeOptimization(New Single() {2, 2}, New Single() {200, 100}, New Single() {1, 1}, New Boolean() {True, True})
    End Sub

#Region " Methods "

#Region " Public "

    ''' <summary>
    ''' Plot(Overrides) method for the RelativeVolatilityIndex class.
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

            ' No period or bar-count check runs before the call. Drawing depends only on
            ' indRelativeVolatilityIndex returning True.
            Dim afValues() As Single

            'Fill the array with the values by calling the indicator function.
            If oIndicators.indRelativeVolatilityIndex(0, _
                                               oDP.NumRec, _
                                               oDP.ArrClose, _
                                               mafParamValue(0), _
                                               mafParamValue(1), _
                                               afValues) Then

                'Call the indicator data plot with variable fill. 
                oPlot.PlotFullIndicator(0, _
                       oDP.NumRec - 1, _
                       afValues, _
                       manLineColor(0), _
                       manLineStyle(0), _
                       manLineWidth(0), _
                       afValues, _
                       afValues)

                'Call the auto scale plot.
                oPlot.PlotFullScaleAuto(afValues, afValues)

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' The plot stops after logging. Exceptions the filter rejects reach the caller.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' ValidParameters for CRVI.
    ''' </summary>
    ''' <param name="sErrorDescription">String containing text that is reported if a Validation Error occurs.</param>
    ''' <returns>Boolean value.</returns>
    ''' <remarks>
    ''' valid parameters is called by OptionsEngine to determine if the parameters entered
    ''' by the user are within the range of permissible values.  These acceptability rules
    ''' are defined here.  If a parameter is incorrect, the function should return False and return 
    ''' the error in error description.
    ''' </remarks>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try

            'Are the parameters for the Indicator Data Valid?
            'The parameters for the Indicator should be tested here.
            If mafParamValue(0) < 2 Then

                ' Parameter 0 is the period and parameter 1 the standard deviation period, as the
                ' messages name them. Both need at least 2, and both library calls in this class
                ' pass them in that order.
                sErrorDescription = "Periods cannot be less than two (2)."
                Return False

            End If

            If mafParamValue(1) < 2 Then

                sErrorDescription = "Standard Deviation Periods cannot be less than two (2)."
                Return False

            End If

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' Yields False after logging, leaving sErrorDescription unchanged.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' GetEntryFilterData for CRVI.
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
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                    ByVal oIndicators As CIndicatorLibBase, _
                                                    ByRef afLongIndicator() As Single, _
                                                    ByRef afShortIndicator() As Single, _
                                                    ByRef bSeperateArrays As Boolean) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            Dim bRet As Boolean

            'Fill the array with the values by calling the indicator function.
            bRet = oIndicators.indRelativeVolatilityIndex(0, _
                                        oDP.NumRec, _
                                            oDP.ArrClose, _
                                            mafParamValue(0), _
                                            mafParamValue(1), _
                                            afLongIndicator)

            If bRet Then
                ' Long and short become the same array reference, so they share storage.
                ' bSeperateArrays = False below reports this.
                afShortIndicator = afLongIndicator
            End If

            ' Reported as shared even when bRet is False.
            bSeperateArrays = False

            Return bRet

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' Yields False after logging.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

#End Region

#End Region

End Class

#End Region
