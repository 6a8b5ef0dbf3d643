Imports System.Math
Imports EldeLin
Imports OSUtility
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports OSIndi.modIndicators

#Region " Class CRelStrengthIndex "

''' <summary>
''' Relative strength index study. Plots the RSI from closing prices with bands at 70, 50 and 30,
''' gives the same values to both sides of the entry filter, and supplies a fixed custom scale.
''' </summary>
Public NotInheritable Class CRelStrengthIndex

    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Relative Strength Index", "RSI", "Relative strength index of closing prices")
        Call InitializeDisplaySettings(1, New String() {"RSI"}, New Color() {Color.Blue})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

#Region " Methods "

#Region " Public "

    ''' <summary>
    ''' Plot(Overrides) method for the CRelStrengthIndex class.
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

        ' Declared before Try so both the When filter and the Catch body can reach it. The filter
        ' runs before the stack unwinds, which is why Marshal.GetExceptionPointers still describes
        ' the failing call there.
        Dim sNativeInfo As String = String.Empty
        Dim afIndicator() As Single

        Try

            ' Values and labels are parallel arrays, so entry i of one names entry i of the other.
            ' Both hold three entries, matching the count of 3 passed to PlotFullScaleCustom. Add
            ' or remove bands in all three places together.
            Dim asBandValue(2) As Single
            Dim aszBandLineName(2) As String

            asBandValue(0) = 70
            asBandValue(1) = 50
            asBandValue(2) = 30

            aszBandLineName(0) = "70"
            aszBandLineName(1) = "50"
            aszBandLineName(2) = "30"

            If ParameterValue(0) <= 0 Or ParameterValue(0) > oDP.NumRec Then    ' why would we allow a period greater than the bar count?
                Return
            End If

            ' Keeps the NumRec - 1 array sizes below from being used for an empty series.
            If Not (oDP.NumRec > 0) Then
                Return
            End If

            'Fill the array with the values by calling the indicator function.
            Dim i As Integer

            If oIndicators.indRelStrengthIndex(0, _
                            oDP.NumRec, _
                            oDP.ArrClose, _
                            mafParamValue(0), _
                            afIndicator) Then

                'Copy to line 1
                'First get the max values for RSI and the lower bound.
                Dim afLineLow(oDP.NumRec - 1) As Single
                ' afLineLow, declared just above, is never assigned, so the lower fill bound is
                ' the default 0 on every bar.
                Dim afLineHigh(oDP.NumRec - 1) As Single

                'to get the max values we have to get the max of afIndicator and an array of 100
                'initialize high array to 100
                For i = 0 To oDP.NumRec - 1
                    ' Each bar starts at 100 so the upper bound reaches the top of the RSI range
                    ' before the indicator values are merged in.
                    afLineHigh(i) = 100
                Next

                ' afLineHigh is rebound to the returned array. Both plot calls below use this
                ' result, not the array filled with 100.
                afLineHigh = oIndicators.indMaxArray(0, oDP.NumRec, afLineHigh, afIndicator)

                'now Call the indicator data plot with variable fill. 
                oPlot.PlotFullIndicator(0, _
                       oDP.NumRec - 1, _
                       afIndicator, _
                       manLineColor(0), _
                       manLineStyle(0), _
                       manLineWidth(0), _
                       afLineLow, _
                       afLineHigh)

                'Call the custom scale plot.
                oPlot.PlotFullScaleCustom(3, _
                        asBandValue, _
                        aszBandLineName, _
                        afLineLow, _
                        afLineHigh, False, _
                        oPlot.Palette(enuPCDPalette.enuPalSigShort))

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' A caught exception is logged and the plot just stops. Exceptions the filter rejects
            ' propagate to the caller.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' ValidParameters for CRelStrengthIndex.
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

                sErrorDescription = "Periods cannot be less than two (2)."
                Return False

            End If

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' There is no Return after logging, so the Function ends and yields False, leaving
            ' sErrorDescription as the caller passed it.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' GetEntryFilterData for Relative Strength Index.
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
    ''' by the constant service.  The constant service object allows the building of indicator's
    ''' entry or exit filters based on RSI without recalculating the RSI.
    ''' </remarks>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase,
                                                 ByVal oIndicators As CIndicatorLibBase,
                                                 ByRef afLongIndicator() As Single,
                                                 ByRef afShortIndicator() As Single,
                                                 ByRef bSeperateArrays As Boolean) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            Dim bRet As Boolean

            'Are the parameters for the Indicator Data Valid?
            'The parameters for the Indicator should be tested here.
            If ParameterValue(0) <= 0 Or ParameterValue(0) > oDP.NumRec Then    ' why would we allow a period greater than the bar count?
                ' Returns before anything is computed, so both output arrays and bSeperateArrays
                ' keep the values the caller passed.
                Return False
            End If

            If Not (oDP.NumRec > 0) Then
                Return False
            End If

            'Fill the array with the values by calling the indicator function.
            bRet = oIndicators.indRelStrengthIndex(0,
                                                   oDP.NumRec,
                                                   oDP.ArrClose,
                                                   mafParamValue(0),
                                                   afLongIndicator)

            If bRet Then
                ' Arrays are reference types, so long and short now share one storage. A write
                ' through either is seen through both, which bSeperateArrays = False reports.
                afShortIndicator = afLongIndicator
            End If

            ' Reported as shared even when the computation failed.
            bSeperateArrays = False

            Return bRet

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' Falls out of Try without a Return, so the caller gets False.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Returns the minimum and/or the maximum value containing boundary for custom scale.
    ''' </summary>
    ''' <param name="oDP">Not currently used.</param>
    ''' <param name="oIndicators">Not currently used.</param>
    ''' <param name="afMin">Ordered array of values.</param>
    ''' <param name="afMax">Ordered array of values.</param>
    ''' <returns>Boolean value</returns>
    ''' <remarks>
    ''' This property is used when the MultiPurposeFlags.UseCunstomScale flag is set so that
    ''' user defined computed values can be used as boundaries for custom scaling.
    ''' </remarks>
    Public Overrides Function GetCustomScale(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                             ByRef afMin() As Single, ByRef afMax() As Single) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try

            'Calculate what you need to and define the arrays
            ReDim afMin(oDP.NumRec - 1)
            ' ReDim leaves afMin at 0 on every bar, so the custom scale always spans 0 to 100
            ' regardless of the prices. With NumRec of 0 both arrays become empty and the loop
            ' does not run.
            ReDim afMax(oDP.NumRec - 1)

            For i As Integer = 0 To oDP.NumRec - 1
                afMax(i) = 100
            Next

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' Yields False after logging.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try


    End Function

#End Region


#End Region

End Class

#End Region
