' Computes a moving-average envelope from two selectable price fields. It either draws the
' envelope as upper and lower price lines or returns the two bands as entry-filter arrays. Plot
' and GetEntryFilterData both go through the private PlotIndicator. PlotIndicator maps the field
' parameters to data-provider arrays, calls the library envelope routine and draws only when
' asked. All settings live in the base class parameter array and are read through the index
' constants, so their order must match the names given to InitializeParameters.
Imports EldeLin
Imports EldeLin.CIndicatorBase
Imports EldeLin.CSystemPlotExBase
Imports EldeLin.modOTError

Public NotInheritable Class CMovingAverageEnvelope
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)
        Call InitializeDescription("Moving Average Envelope", "MAENV", "Envelope a percentage above and below moving averages of two price fields")
        ' Two output lines: index 0 is Upper (red) and index 1 is Lower (green). PlotIndicator
        ' draws the long array with the index 0 line settings and the short array with the index 1
        ' settings.
        Call InitializeDisplaySettings(2, New String() {"Upper", "Lower"}, New Color() {Color.Red, Color.Green})
        ' Six parameters, in the order the mnPARAM_ constants index them. The defaults are fields
        ' 1 and 2 (High and Low in enuPriceField), 20 periods, 2.5 percent either way and no
        ' offset.
        Call InitializeParameters(6, New String() {"High Field", "Low Field", "Periods", "Percent Above", "Percent Below", "Offset"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}, New Single() {1, 2, 20, 2.5F, 2.5F, 0})
        ' Lower and upper bounds for each parameter, for example Periods from 2 to 200 and Offset
        ' from -22 to 22; the Offset limits match the checks in ValidParameters.
        Call InitializeParameterDisplaySettings(New Single() {0, 0, 2, 0, 0, -22}, New Single() {3, 3, 200, 20, 20, 22})
        ' Optimization reuses the same bounds; only the Periods entry of the Boolean array is
        ' True.
        Call InitializeOptimization(New Single() {0, 0, 2, 0, 0, -22}, New Single() {3, 3, 200, 20, 20, 22}, New Single() {1, 1, 1, 1, 1, 1}, New Boolean() {False, False, True, False, False, False})
    End Sub

    ''' <summary>
    ''' Numbering shared by both field parameters. PlotIndicator picks ArrOpen, ArrHigh, ArrLow or
    ''' ArrClose by these values, and ValidParameters rejects anything outside 0 to 3.
    ''' </summary>
    Public Enum enuPriceField As Integer
        Open = 0
        High = 1
        Low = 2
        Close = 3
    End Enum

    ''' <summary>
    ''' Positions in mafParamValue. They follow the name order passed to InitializeParameters, so
    ''' reordering one without the other reads the wrong setting.
    ''' </summary>
    Private Const mnPARAM_PRICEH As Integer = 0
    Private Const mnPARAM_PRICEL As Integer = 1
    Private Const mnPARAM_MA_PERIODS As Integer = 2
    Private Const mnPARAM_PCT_ABOVE As Integer = 3 ' Percentage Above
    Private Const mnPARAM_PCT_BELOW As Integer = 4
    Private Const mnPARAM_OFFSET As Integer = 5

    ''' <summary>
    ''' Each failing check sets sErrorDescription and leaves through Exit Try, so the function keeps
    ''' its default of False; True is reached only after every check passes.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROCEDURE_NAME As String = "CMovingAverageEnvelope.ValidParameters"

        Dim sNativeStackTrace As String = String.Empty

        Try

            ' The values are Single, so a field of 3.4 passes here and CInt later rounds it to 3,
            ' while 3.6 is rejected.
            If mafParamValue(mnPARAM_PRICEH) < 0 OrElse mafParamValue(mnPARAM_PRICEH) > 3 Then
                sErrorDescription = "High Field must be (0=Open, 1=High, 2=Low, 3=Close)"
                Exit Try
            End If

            If mafParamValue(mnPARAM_PRICEL) < 0 OrElse mafParamValue(mnPARAM_PRICEL) > 3 Then
                sErrorDescription = "Low Field must be (0=Open, 1=High, 2=Low, 3=Close)"
                Exit Try
            End If

            If mafParamValue(mnPARAM_MA_PERIODS) < 2 Then
                sErrorDescription = "Periods must be greater than one (1)"
                Exit Try
            End If

            ' Both limits are inclusive: -22 and 22 are accepted, while -23 or 22.5 are not.
            If mafParamValue(mnPARAM_OFFSET) < -22 Then
                sErrorDescription = "Offset must be greater than negative twenty two (-22)"
                Exit Try
            ElseIf mafParamValue(mnPARAM_OFFSET) > 22 Then
                sErrorDescription = "Offset must be less than twenty two (22)"
                Exit Try
            End If

            ValidParameters = True

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            ' Reached only when FilterNativeException in the When clause returned True. That
            ' filter runs before the stack unwinds and fills sNativeStackTrace, which is appended
            ' to the managed trace in the log.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Function
    ''' <summary>
    ''' Draws the envelope on the price chart. PlotIndicator fills the arrays, which are then
    ''' dropped, and a failed calculation simply draws nothing.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROCEDURE_NAME As String = "CMovingAverageEnvelope.Plot"

        Dim sNativeStackTrace As String = String.Empty

        Dim afLong() As Single
        Dim afShort() As Single

        Try

            Call PlotIndicator(oDP, afLong, afShort, oIndicators, oPlot, True)

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Sub

    ''' <summary>
    ''' Supplies the two bands as separate long and short filter arrays without drawing anything. A
    ''' negative offset returns False before any calculation, so only zero or forward offsets feed
    ''' entry filters, and a logged exception also leaves the result False.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE_NAME As String = "CMovingAverageEnvelope.GetEntryFilterData"

        Dim sNativeStackTrace As String = String.Empty

        Try

            If mafParamValue(mnPARAM_OFFSET) < 0 Then

                GetEntryFilterData = False

                Exit Try

            End If

            ' The upper and lower bands differ, so the caller must treat the two arrays
            ' separately.
            bSeperateArrays = True

            ' Passing Nothing for the plot works because bShouldPlot False keeps PlotIndicator
            ' from touching oPlot.
            GetEntryFilterData = PlotIndicator(oDP, afLongIndicator, afShortIndicator, oIndicators, Nothing, False)

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

            Exit Try

        End Try

    End Function
    ''' <summary> returns the indiciator value arrays (afLongIndicator,afShortIndicator) </summary>
    Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

        Dim bWorked As Boolean

        Dim afPricesH() As Single
        Dim afPricesL() As Single
        Dim nRec As Integer

        ' nRec is the last bar index drawn; with 100 bars it starts at 99.
        nRec = oDP.NumRec - 1

        ' Each early Exit Function returns the default False and leaves both output arrays as the
        ' caller passed them.
        If mafParamValue(mnPARAM_MA_PERIODS) < 2 Then

            Exit Function

        End If

        If oDP.NumRec < 1 Then

            Exit Function

        End If

        ' CInt rounds the Single parameter before it is matched against enuPriceField; any value
        ' outside 0 to 3 abandons the calculation.
        Select Case CInt(mafParamValue(mnPARAM_PRICEH))

            Case enuPriceField.Open

                afPricesH = oDP.ArrOpen()

            Case enuPriceField.High

                afPricesH = oDP.ArrHigh()

            Case enuPriceField.Low

                afPricesH = oDP.ArrLow()

            Case enuPriceField.Close

                afPricesH = oDP.ArrClose()

            Case Else

                Exit Function

        End Select  ' nPARAM_PRICEH

        Select Case CInt(mafParamValue(mnPARAM_PRICEL))

            Case enuPriceField.Open

                afPricesL = oDP.ArrOpen()

            Case enuPriceField.High

                afPricesL = oDP.ArrHigh()

            Case enuPriceField.Low

                afPricesL = oDP.ArrLow()

            Case enuPriceField.Close

                afPricesL = oDP.ArrClose()

            Case Else

                Exit Function

        End Select  ' nPARAM_PRICEL

        ' The library fills both output arrays starting at index 0 across NumRec bars, taking the
        ' periods, the offset and the two percentages in that order.
        bWorked = oIndicators.indMovingAverageEnvelope(0, oDP.NumRec, afPricesH, afPricesL,
                                                        CInt(mafParamValue(mnPARAM_MA_PERIODS)),
                                                        CInt(mafParamValue(mnPARAM_OFFSET)),
                                                        CSng(mafParamValue(mnPARAM_PCT_ABOVE)),
                                                        CSng(mafParamValue(mnPARAM_PCT_BELOW)),
                                                        afLongIndicator, afShortIndicator)

        ' Nothing is drawn in filter mode or when the library call fails.
        If bWorked And bShouldPlot Then
            ' use plot base to plot the results

            If Me.ParameterValue(5) < 0 Then

                ' A negative offset pulls the last drawn index back. With 100 bars and an offset
                ' of -5, nRec becomes 99 - 5 = 94, so the final five bars are not drawn.
                nRec += CInt(Me.ParameterValue(5))

            End If

            With oPlot

                ' The upper band uses line settings 0 and the lower band uses line settings 1.
                .PlotPriceIndicator(0, nRec, afLongIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
                .PlotPriceIndicator(0, nRec, afShortIndicator, manLineColor(1), manLineStyle(1), manLineWidth(1))

            End With

        End If

        Return bWorked

    End Function

End Class
