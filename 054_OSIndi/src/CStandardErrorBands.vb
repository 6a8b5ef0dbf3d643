' Computes standard error bands, a top, middle and bottom line around a linear regression of a
' chosen price field, for the price chart or as entry-filter data. The constructor registers four
' integer parameters, indexed by the mnPARAM constants, and three lines coloured red, blue and
' green. Plot and GetEntryFilterData both delegate to PlotIndicator. PlotIndicator repeats the
' period checks, picks the price array and asks the indicator library for the three bands. When
' asked to, it draws each band from its first usable bar, found by GetStartIndex.
Option Strict Off
Option Explicit On
Imports OSUtility

Public NotInheritable Class CStandardErrorBands
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)
        Call InitializeDescription("Standard Error Bands", "SEB", "Standard error bands around a linear regression")
        Call InitializeDisplaySettings(3, New String() {"Top", "Mid", "Bottom"}, New Color() {Color.Red, Color.Blue, Color.Green})
        ' Defaults are Close (3), 21 regression periods, 3 smoothing periods and no displacement.
        ' The ranges on the next lines allow 0 to 3, 2 to 200, 2 to 50 and 0 to 20. Only the two
        ' period parameters are flagged for optimization.
        Call InitializeParameters(4, New String() {"Price Field", "Regression Periods", "Smoothing Periods", "Displacement"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {3, 21, 3, 0})
        Call InitializeParameterDisplaySettings(New Single() {0, 2, 2, 0}, New Single() {3, 200, 50, 20})
        Call InitializeOptimization(New Single() {0, 2, 2, 0}, New Single() {3, 200, 50, 20}, New Single() {1, 1, 1, 1}, New Boolean() {False, True, True, False})
    End Sub

    ''' <summary>
    ''' Values match the Price Field parameter, so the Select Case in PlotIndicator compares the
    ''' stored Single directly against these members.
    ''' </summary>
    Enum enuPriceField
        Open = 0
        High = 1
        Low = 2
        Close = 3
    End Enum

    Private Const mnPARAM_PRICEFIELD As Integer = 0
    Private Const mnPARAM_LR_PERIOD As Integer = 1
    Private Const mnPARAM_SMOOTHING_PERIODS As Integer = 2
    Private Const mnPARAM_DISPLACEMENT As Integer = 3

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sProcName As String = String.Empty

        Try
            With Me
                ' Checks run in order, and the first failure sets the message and exits with the
                ' result still False. A fractional field such as 2.5 passes this range test but
                ' matches no case in PlotIndicator, which then returns False.
                If .mafParamValue(mnPARAM_PRICEFIELD) < 0 Or .mafParamValue(mnPARAM_PRICEFIELD) > 3 Then
                    ' Price Field must Open(0), High(1), Low(2) or Close(3)
                    sErrorDescription = "Price Field must be (0=Open, 1=High, 2=Low, 3=Close)"
                    Exit Function
                End If

                If .mafParamValue(mnPARAM_LR_PERIOD) < 2 Then
                    ' Regression Periods must be larger than 1
                    sErrorDescription = "Regression Periods must be greater than one (1)"
                    Exit Function
                End If

                If .mafParamValue(mnPARAM_SMOOTHING_PERIODS) < 2 Then
                    ' Smoothing Period must be larger than 1
                    sErrorDescription = "Smoothing Periods must be greater than one (1)"
                    Exit Function
                End If

                ' Zero is accepted, so no displacement is the smallest allowed value.
                If .mafParamValue(mnPARAM_DISPLACEMENT) < 0 Then
                    ' Displacement can not be a negative
                    sErrorDescription = "Displacement must be positive"
                    Exit Function
                End If
            End With

            ValidParameters = True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                              ByVal oPlot As EldeLin.CSystemPlotExBase, _
                              ByVal oSignals As EldeLin.CVoteLineBase)

        Dim sProcName As String = String.Empty
        Dim afUpperBand() As Single, afLowerBand() As Single

        Try
            ' The band arrays are filled only for drawing and are discarded when Plot returns.
            PlotIndicator(oDP, afUpperBand, afLowerBand, oIndicators, oPlot, True)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sProcName As String = String.Empty

        Try
            ' The top band goes to the long side and the bottom band to the short side. Passing
            ' Nothing and False means nothing is drawn.
            bSeperateArrays = True
            GetEntryFilterData = PlotIndicator(oDP, afLongIndicator, afShortIndicator, oIndicators, Nothing, False)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    Private Function PlotIndicator(ByVal oDP As EldeLin.CNSDPBase, ByRef afTopIndicator() As Single, ByRef afBottomIndicator() As Single, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

        Dim afPrice() As Single
        Dim nEndIndex As Integer, nStartIndex As Integer
        Dim afMidLine() As Single

        ' The period checks are repeated because this routine does not rely on ValidParameters
        ' having run. Any early exit returns False.
        If mafParamValue(mnPARAM_LR_PERIOD) < 2 Then Exit Function
        If mafParamValue(mnPARAM_SMOOTHING_PERIODS) < 2 Then Exit Function
        With oDP

            If .NumRec < 1 Then Exit Function
            ' The longer of the two periods must fit in the data: with 15 bars and 21 regression
            ' periods, nothing is computed.
            If System.Math.Max(mafParamValue(mnPARAM_LR_PERIOD), mafParamValue(mnPARAM_SMOOTHING_PERIODS)) > .NumRec Then Exit Function

            Select Case mafParamValue(mnPARAM_PRICEFIELD)
                Case enuPriceField.Close
                    afPrice = .ArrClose
                Case enuPriceField.Open
                    afPrice = .ArrOpen
                Case enuPriceField.High
                    afPrice = .ArrHigh
                Case enuPriceField.Low
                    afPrice = .ArrLow
                Case Else : Exit Function
            End Select

            nEndIndex = (.NumRec - 1)


            ' The library takes the bands in bottom, mid, top argument order, while style slots 0,
            ' 1 and 2 below are used for top, mid and bottom.
            PlotIndicator = oIndicators.indStandardErrorBands(0, .NumRec, afPrice, CInt(mafParamValue(mnPARAM_LR_PERIOD)), CInt(mafParamValue(mnPARAM_SMOOTHING_PERIODS)), CInt(mafParamValue(mnPARAM_DISPLACEMENT)), afBottomIndicator, afMidLine, afTopIndicator)

            If PlotIndicator And bShouldPlot Then
                ' Top Line
                nStartIndex = GetStartIndex(afTopIndicator)
                oPlot.PlotPriceIndicator(nStartIndex, nEndIndex, afTopIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))

                'Mid Line
                nStartIndex = GetStartIndex(afMidLine)
                oPlot.PlotPriceIndicator(nStartIndex, nEndIndex, afMidLine, manLineColor(1), manLineStyle(1), manLineWidth(1))

                ' Bottom Line
                nStartIndex = GetStartIndex(afBottomIndicator)
                oPlot.PlotPriceIndicator(nStartIndex, nEndIndex, afBottomIndicator, manLineColor(2), manLineStyle(2), manLineWidth(2))
            End If

        End With
    End Function

    ''' <summary>
    ''' Returns the index of the first value above 0 and below 10^20. For {0, 0, 5.2, 5.3} it
    ''' returns 2. If no value qualifies, the loop leaves nPos at Length, which is clamped to the
    ''' last index, so four zeros give 3. An empty array gives -1.
    ''' </summary>
    Private Shared Function GetStartIndex(ByVal afData() As Single) As Integer
        Dim nPos As Integer

        For nPos = 0 To afData.Length - 1
            If afData(nPos) > 0 And afData(nPos) < System.Math.Pow(10, 20) Then Exit For
        Next

        If nPos > afData.Length - 1 Then nPos = afData.Length - 1

        Return nPos
    End Function
End Class
