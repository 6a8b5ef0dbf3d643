#Region " Imports "

'Please don't add any compiler warnings/messages at the project level.
'Users shouldn't see the warning level when running a backtest or optimzation
Option Strict On
Option Explicit On

#End Region

''' <summary>
''' Interia 
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class CInertia
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Inertia", "INERTIA", "Relative volatility index smoothed by a moving average")
        Call InitializeDisplaySettings(1, New String() {"Inertia"}, New Color() {Color.Blue})
        Call InitializeParameters(3, New String() {"RVI Periods", "Standard Deviation Periods", "MovingAverage Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {14, 10, 20})
        Call InitializeParameterDisplaySettings(New Single() {2, 2, 1}, New Single() {100, 100, 200})
        Call InitializeOptimization(New Single() {2, 2, 1}, New Single() {100, 100, 200}, New Single() {1, 1, 1}, New Boolean() {True, True, True})
    End Sub

    ''' <summary>
    ''' Called to validate any parameters that have been changed by the user.
    ''' </summary>
    ''' <param name="sErrorDescription"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' RVI periods must be at least 2, standard deviation periods at least 2, and MA periods at
        ' least 1. The first failing rule sets the message, and Exit Try skips Return True, so the
        ' result is False.
        Dim sNativeInfo As String = String.Empty

        Try

            If mafParamValue(0) < 2 Then
                sErrorDescription = "RVI Periods must be greater than one."
                Exit Try
            End If


            If mafParamValue(1) < 2 Then
                sErrorDescription = "Standard Deviation Periods must be greater than one."
                Exit Try
            End If

            If mafParamValue(2) < 1 Then
                sErrorDescription = "MovingAverage Periods must be greater than zero."
                Exit Try
            End If

            ' Equal periods pass. Only standard deviation periods strictly greater than RVI
            ' periods are rejected.
            If (mafParamValue(1) > mafParamValue(0)) Then
                sErrorDescription = "Standard Deviation Periods must be less than RVI periods."
                Exit Try
            End If

            Return True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Inertia based on the works of Donald Dorsey - STOCKS & COMMODITIES V. 14:3 (111-113) Digital Filters and Technical Analysis by Donald Dorsey
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="oIndicators"></param>
    ''' <param name="oPlot"></param>
    ''' <param name="oSignals"></param>
    ''' <remarks></remarks>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim sNativeInfo As String = String.Empty

        Dim afInertia() As Single

        Try
            ' afInertia is local, so the values are drawn and then discarded.
            Call PlotIndicator(oDP, afInertia, oIndicators, oPlot, True)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Our trading system MUST use enough detail to generate buy and short signals. We share this same code with the SBM generation algorithms. Please return the values that 
    ''' exist on the chart. 
    ''' </summary>
    ''' <param name="oIndicators"></param>
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
           ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            bSeperateArrays = False
            ' Passing Nothing for oPlot works because bShouldPlot False keeps PlotIndicator from
            ' touching it.
            If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then Return False
            ' The long and short filters are the same array, matching the single plotted line.
            afShortIndicator = afLongIndicator
            Return True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Since this method is called from multiple places we want to make sure we centralize the indicator code here
    ''' and leave the details of scaling and where the lines and text are visable only to the method calling this
    ''' private method.
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="afIndicator"></param>
    ''' <param name="oIndicators"></param>
    ''' <param name="oPlot"></param>
    ''' <param name="bShouldPlot"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function PlotIndicator(ByVal oDP As EldeLin.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                   ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

        'Test if the traind data is valid before plotting
        Dim maiRVIPeriods As Integer = CInt(mafParamValue(0))
        Dim maiStdDevPeriods As Integer = CInt(mafParamValue(1))
        Dim maiMAPeriods As Integer = CInt(mafParamValue(2))

        ' A value below 1 returns the default False without drawing. These checks accept 1 for RVI
        ' and standard deviation periods, which ValidParameters rejects.
        If maiRVIPeriods < 1 Then
            Exit Function
        End If

        If maiMAPeriods < 1 Then
            Exit Function
        End If

        If maiStdDevPeriods < 1 Then
            Exit Function
        End If

        With oDP
            If oIndicators.indInertia(0, .NumRec, .ArrHigh, .ArrLow, maiRVIPeriods, maiStdDevPeriods, maiMAPeriods, afIndicator) Then
                If bShouldPlot Then
                    'Plot the indicator
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afIndicator, _
                        manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                    ' The scale is set after drawing, with the inertia series as both bounds.
                    oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
                End If
                ' True only when indInertia succeeds. Otherwise the function falls through to its
                ' default of False.
                Return True
            End If
        End With
    End Function
#Region " Indicator Definition "

#End Region
End Class
