Imports EldeLin
Imports OSUtility
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Collections.Generic

#Region "  NOTE ON IMPLEMENTATION OF INDICATOR VALIDPARAMETERS EVENTS!"

'*******************************************************************************************************
'*  This indicator's ValidParameters event cannot contain code to change user entered values           *
'*  in the mafParamValue array.  The reason is because the ValidParameters event could be fired while  *
'*  the user is in the process of entering values into the parameters dialog, and in the event that    *
'*  invalid values are entered the ValidParameters event will immediately force the last valid value    *
'*  into the parameters array.                                                                          *
'*                                                                                                      *
'*  If automatic parameter "fix-ups" are required (such as to swap values for a longer and shorter     *
'*  period where the current is higher than the longer period!) then the IndicatorInitialize event      *
'*  (or SessionInitialize event) MUST do the job.  In this instance the indicator initialize event is   *
'*  the best code to use since parameters have all been entered, the indicator library has changed      *
'*  but before the Plot or GetEntryFilterData events are ever called.                                   *
'*******************************************************************************************************

#End Region

'------------------------------------------------------------------------------------------------------------------------------------------
'--- CParabolicSAR implementation
Public NotInheritable Class CParabolicSAR
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Parabolic SAR", "SAR", "Parabolic stop and reverse")
        Call InitializeDisplaySettings(2, New String() {"Long SAR", "Short SAR"}, New Color() {Color.Green, Color.Red})
        Call InitializeParameters(2, New String() {"Step", "Maximum"}, New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, New Single() {0.02F, 0.2F})
        Call InitializeParameterDisplaySettings(New Single() {0.01F, 0.1F}, New Single() {0.1F, 1})
        Call InitializeOptimization(New Single() {0.01F, 0.1F}, New Single() {0.1F, 1}, New Single() {0.005F, 0.05F}, New Boolean() {False, False})
    End Sub

    '*** Indicator Specific Constants
    Private Const mnSAR_PARAM_STEP As Integer = 0
    ''' <summary>
    ''' The step is parameter 0 and the maximum is parameter 1 in mafParamValue.
    ''' </summary>
    Private Const mnSAR_PARAM_MAX As Integer = 1

    '*** IIndicatorBase ValidParameters Event
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sSaveErrDesc As String

        sSaveErrDesc = String.Empty

        ' The When filter runs before the stack unwinds, while GetExceptionPointers still
        ' describes the fault. If the filter returns False, the exception leaves this method.
        ' After logging, the result stays at its default of False.
        Try
            ' Only the step is checked here. The maximum at index 1 goes to the library as
            ' entered.
            If mafParamValue(0) <= 0.0F Then
                sErrorDescription = "Step must be greater than zero (0)."
                ' The result is still its default False, so leaving through ExitProc reports
                ' failure with the message in sErrorDescription.
                GoTo ExitProc

            End If

            ValidParameters = True

            Exit Function

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSaveErrDesc)

            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveErrDesc, False)

        End Try

ExitProc:
    End Function

    '*** System Event Methods Supported
    '1) Plot                        - Method invoked when the indicator should be plotted to the price chart.
    ': GetEntryFilterData          - Method invoked to retrieve a filter array that is used to determine the percentage of all vote line signals that fall within the filter threshold.

    '*** CIndicatorBase Plot Event
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sSaveErrDesc As String
        Dim afSARVals() As Single

        sSaveErrDesc = String.Empty

        Try
            ' Parameter 0 is the step. No bars, fewer bars than the step value, or a negative step
            ' leave the chart untouched.
            If (oDP.NumRec <= 0) Or (oDP.NumRec < mafParamValue(0)) Or (mafParamValue(0) < 0.0F) Then
                Exit Sub

            End If

            '*** Plot Stop and Reverse Lines
            With oDP
                ' afSARVals receives the SAR values by reference, and True asks PlotStopAndReverse
                ' to draw.
                PlotStopAndReverse(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, mafParamValue(mnSAR_PARAM_STEP), mafParamValue(mnSAR_PARAM_MAX), afSARVals, oPlot, oIndicators, True)

            End With

            Exit Sub

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSaveErrDesc)

            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveErrDesc, False)

        End Try
    End Sub

    '*** CIndicatorBase GetEntryFilterData Event
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sSaveErrDesc As String

        sSaveErrDesc = String.Empty

        Try
            With oDP
                GetEntryFilterData = oIndicators.indParabolicSAR(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, mafParamValue(mnSAR_PARAM_STEP), mafParamValue(mnSAR_PARAM_MAX), afLongIndicator)
                If GetEntryFilterData Then
                    ' Array assignment copies the reference, so the long and short outputs are one
                    ' array, matching bSeperateArrays = False below.
                    afShortIndicator = afLongIndicator

                End If

                ' This is set even when the calculation fails. The result is then False and
                ' afShortIndicator is left as passed.
                bSeperateArrays = False

            End With

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSaveErrDesc)

            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveErrDesc, False)

        End Try
    End Function

    '*** Draws Stop and Reverse Lines (Indication Trade Reversals)
    Private Function PlotStopAndReverse(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afArrClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single, ByRef afParabolicSAR() As Single, ByVal oPlot As CSystemPlotBase, ByVal oIndicators As CIndicatorLibBase, ByVal bShouldPlot As Boolean) As Boolean
        ' coSAR collects downtrend stretches and coBreak collects uptrend stretches, each stored
        ' as a two-element start and end bar array.
        Dim coSAR As New Collection
        Dim coBreak As New Collection
        Dim anTemp() As Integer
        Dim anItem() As Integer
        Dim nLastBreak As Integer, n As Integer, nCurrBarDir As Short
        Dim bRetrace As Boolean

        ' Drawing happens only when the library calculation succeeds and bShouldPlot is True. The
        ' calculation result is returned either way.
        PlotStopAndReverse = oIndicators.indParabolicSAR(nStartRec, nNumRec, afHigh, afLow, afArrClose, fSARStep, fSARMax, afParabolicSAR)
        If PlotStopAndReverse And bShouldPlot Then
            nCurrBarDir = 1

            ' Direction starts as up. A segment ends on the bar where price crosses the SAR, and
            ' the next one starts a bar later. Reversals at bars 10 and 25 give segments 1–10 and
            ' 11–25, plus a tail from 26 on.
            For n = nStartRec To (nStartRec + nNumRec - 1)
                If nCurrBarDir = 1 Then
                    '--- Uptrend
                    If afLow(n) < afParabolicSAR(n) Then
                        nCurrBarDir = -1

                        '--- Detect breaks in up/down plots
                        If Not bRetrace Then
                            ReDim anItem(1)
                            anItem(0) = nLastBreak + 1
                            anItem(1) = n
                            coBreak.Add(anItem)
                            nLastBreak = n

                        End If

                        bRetrace = False
                    End If
                Else
                    '--- Downtrend
                    If afHigh(n) > afParabolicSAR(n) Then
                        nCurrBarDir = 1

                        '--- Detect breaks in up/down plots
                        If Not bRetrace Then
                            ReDim anItem(1)
                            anItem(0) = nLastBreak + 1
                            anItem(1) = n
                            coSAR.Add(anItem)
                            nLastBreak = n

                        End If

                        bRetrace = False
                    End If
                End If
            Next

            ' The tail after the last reversal is drawn in the colour of the current direction,
            ' and only when it spans at least two bars. With 100 bars from 0 and a last reversal
            ' at 97, bars 98–99 are drawn; with the last reversal at 98, nothing is drawn.
            If ((nLastBreak + 1) < ((nStartRec + nNumRec) - 1)) Then
                If ((nStartRec + nNumRec - 1) - (nLastBreak + 1)) > 0 Then
                    If nCurrBarDir = 1 Then
                        oPlot.PlotPriceIndicator(nLastBreak + 1, nStartRec + nNumRec - 1, afParabolicSAR, manLineColor(0), manLineStyle(0), manLineWidth(0))

                    Else
                        oPlot.PlotPriceIndicator(nLastBreak + 1, nStartRec + nNumRec - 1, afParabolicSAR, manLineColor(1), manLineStyle(1), manLineWidth(1))

                    End If
                End If
            End If

            '*** DOWN BREAKS
            For Each anTemp In coBreak
                oPlot.PlotPriceIndicator(anTemp(0), anTemp(1), afParabolicSAR, manLineColor(0), manLineStyle(0), manLineWidth(0))
            Next

            '*** UP BREAKS
            For Each anTemp In coSAR
                oPlot.PlotPriceIndicator(anTemp(0), anTemp(1), afParabolicSAR, manLineColor(1), manLineStyle(1), manLineWidth(1))
            Next
        End If
    End Function

End Class

'------------------------------------------------------------------------------------------------------------------------------------------
'--- CPercVolOscillator implementation
Public NotInheritable Class CPercVolOscillator
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("Percentage Volume Oscillator", "PCTVOL", "Percentage difference of a short and a long volume average")
        Call InitializeDisplaySettings(1, New String() {"PCTVOL"}, New Color() {Color.Blue})
        Call InitializeParameters(2, New String() {"Short Periods", "Long Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {12, 26})
        Call InitializeParameterDisplaySettings(New Single() {1, 1}, New Single() {100, 200})
        Call InitializeOptimization(New Single() {1, 1}, New Single() {100, 200}, New Single() {1, 1}, New Boolean() {True, True})
    End Sub

    '*** System Event Methods Supported
    '1) Plot                        - Method invoked when the indicator should be plotted to the price chart.
    ': GetEntryFilterData          - Method invoked to retrieve a filter array that is used to determine the percentage of all vote line signals that fall within the filter threshold.

    '*** CIndicatorBase Plot Event
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sSaveErrDesc As String
        Dim afPercVolOscillator() As Single

        sSaveErrDesc = String.Empty

        Try
            With oDP
                If oIndicators.indPercentageVolumeOscillator(0, .NumRec, .ArrVolume, mafParamValue(0), mafParamValue(1), afPercVolOscillator) Then
                    oPlot.PlotFullIndicator(0, (.NumRec - 1), afPercVolOscillator, manLineColor(0), manLineStyle(0), manLineWidth(0), afPercVolOscillator, afPercVolOscillator)
                    oPlot.PlotFullScaleAuto(afPercVolOscillator, afPercVolOscillator)

                End If
            End With

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSaveErrDesc)

            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveErrDesc, False)

        End Try
    End Sub

    '*** IIndicatorBase ValidParameters Event
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sSaveErrDesc As String

        sSaveErrDesc = String.Empty

        Try
            ' Checks run in order and only the first failure is reported. Parameter 0 is the short
            ' period and parameter 1 is the long period.
            If mafParamValue(0) < 1.0F Then
                sErrorDescription = "Short Periods cannot be less than one (1)."
                GoTo ExitProc

            End If

            If mafParamValue(1) < 1.0F Then
                sErrorDescription = "Long Periods cannot be less than one (1)."
                GoTo ExitProc

            End If

            ' Equal or reversed periods, such as 26 and 12, are rejected here rather than swapped,
            ' since this event must not change mafParamValue.
            If mafParamValue(0) >= mafParamValue(1) Then
                sErrorDescription = "Short Periods cannot equal or be greater than Long Periods."
                GoTo ExitProc

            End If

            ValidParameters = True

            Exit Function

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSaveErrDesc)

            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveErrDesc, False)

        End Try

ExitProc:
    End Function

    '*** CIndicatorBase GetEntryFilterData Event
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sSaveErrDesc As String

        sSaveErrDesc = String.Empty

        Try
            With oDP
                GetEntryFilterData = oIndicators.indPercentageVolumeOscillator(0, .NumRec, .ArrVolume, mafParamValue(0), mafParamValue(1), afLongIndicator)
                If GetEntryFilterData Then
                    afShortIndicator = afLongIndicator

                End If

                bSeperateArrays = False

            End With

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSaveErrDesc)

            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveErrDesc, False)

        End Try
    End Function

End Class

'------------------------------------------------------------------------------------------------------------------------------------------
'--- CPivotPoints implementation
Public NotInheritable Class CPivotPoints
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Pivot Points", "PIVOTS", "Line through the price peaks and valleys")
        Call InitializeDisplaySettings(1, New String() {"Pivots"}, New Color() {Color.Blue})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {5})
        Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {100})
        Call InitializeOptimization(New Single() {1}, New Single() {100}, New Single() {1}, New Boolean() {True})
    End Sub

    '*** System Event Methods Supported
    '1) Plot                        - Method invoked when the indicator should be plotted to the price chart.
    ': GetEntryFilterData          - Method invoked to retrieve a filter array that is used to determine the percentage of all vote line signals that fall within the filter threshold.

    '*** CIndicatorBase Plot Event
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sSaveErrDesc As String
        Dim anPivotTimes() As Integer, afPivotPoints() As Single, nNumPoints As Integer

        sSaveErrDesc = String.Empty

        Try
            If Not GetPivotPoints(oDP, anPivotTimes, afPivotPoints, nNumPoints) Then
                Exit Sub

            End If

            ' CShort raises OverflowException when there are more than 32767 points.
            oPlot.PlotPricePolyLine(anPivotTimes, afPivotPoints, CShort(nNumPoints), manLineColor(0), manLineStyle(0), manLineWidth(0))
            Exit Sub

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSaveErrDesc)

            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveErrDesc, False)

        End Try
    End Sub

    '*** IIndicatorBase ValidParameters Event
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sSaveErrDesc As String

        sSaveErrDesc = String.Empty

        Try
            If (mafParamValue(0) <= 0.0F) Then
                sErrorDescription = "Invalid periods value: " & mafParamValue(0)
                ValidParameters = False
                GoTo ExitProc

            End If

            ValidParameters = True
            Exit Function

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSaveErrDesc)

            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveErrDesc, False)

        End Try

ExitProc:
    End Function

    '*** CIndicatorBase GetEntryFilterData Event
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sSaveErrDesc As String

        sSaveErrDesc = String.Empty

        Try
            ' Always returns False, so the host receives no filter array from this indicator.
            GetEntryFilterData = False

            Exit Function

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSaveErrDesc)

            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveErrDesc, False)

        End Try
    End Function

    '*** SupportsTimeframe:  This property is invoked when plotting a price chart.
    ' + RULE:  If the indicator does not support the current timeframe it will be disabled from the user.
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Dim sSaveErrDesc As String

            sSaveErrDesc = String.Empty

            Try
                SupportsTimeframe = False
                Exit Property

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSaveErrDesc)

                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveErrDesc, False)

            End Try
        End Get
    End Property

    '*** SupportsMarketVision:  This property is invoked on plugin start to determine whether or not the indicator supports the MarketVision system.
    ' + RULE:  An indicator must support the MarketVision system if it is to be used for signal generation by external systems.
    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Dim sSaveErrDesc As String

            sSaveErrDesc = String.Empty

            Try
                SupportsMarketVision = False
                Exit Property

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSaveErrDesc)

                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveErrDesc, False)

            End Try
        End Get
    End Property

    '*** SupportsHeatmap:  This property is invoked when plotting a price chart and also when an end-user attempts to enable an indicator on the script.
    ' + RULE:  If the indicator does not support plotting as a heatmap, disable the user UI from allowing an indicator to be disabled permanently and contained on the indicator script.
    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Dim sSaveErrDesc As String

            sSaveErrDesc = String.Empty

            Try
                SupportsHeatmap = False
                Exit Property

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSaveErrDesc)

                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveErrDesc, False)

            End Try
        End Get
    End Property

    '*** GetPivotPoints:  Returns two arrays 1) Indicates the price chart bar number; and 2) The actual value to place on the price bar!
    Private Function GetPivotPoints(ByVal oDP As COTDPBase, ByRef anX() As Integer, ByRef afY() As Single, ByRef nNumPoints As Integer) As Boolean
        Dim anPeaks() As Integer, nNumPeaks As Integer, anValleys() As Integer, nNumValleys As Integer
        Dim oCalc As CCalculationsBase
        ' The periods parameter reaches the peaks-and-valleys calculation as a one-element array.
        Dim afParams() As Single = {mafParamValue(0)}

        With oDP
            oCalc = .GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermShort, afParams)
            With oCalc
                ' Index 0 holds peak bar numbers and index 1 holds valley bar numbers, each with
                ' its own count.
                anPeaks = .ArrayIntegerData(0)
                nNumPeaks = .ArrayNumRec(0)
                anValleys = .ArrayIntegerData(1)
                nNumValleys = .ArrayNumRec(1)

                ' Returns False only when both lists are empty. A single empty list still goes on
                ' to scaling.
                If (nNumPeaks = 0) And (nNumValleys = 0) Then
                    Return False

                End If

                ' nNumValleys is the count that sizes the output arrays and sets the starting
                ' index of both lists.
                ScalePivotPoints(oDP, anPeaks, anValleys, nNumValleys, anX, afY, nNumPoints)

            End With
        End With

        Return (nNumPoints > 0)
    End Function

    Private Shared Sub ScalePivotPoints(ByVal oDP As CNSDPBase, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByVal nNumZZ As Integer, ByRef anX() As Integer, ByRef afY() As Single, ByRef nNumPoints As Long)
        Dim nLastPeakIndex As Integer, nLastValleyIndex As Integer
        Dim nPeakBar As Integer, nValleyBar As Integer
        Dim fPeakPrice As Single, fValleyPrice As Single
        Dim nPointBar As Integer
        Dim bLastPointPeak As Boolean

        nNumPoints = 0

        ' A zero count leaves anX and afY as the caller passed them and reports zero points.
        If nNumZZ = 0 Then
            GoTo ExitProc

        End If

        ReDim anX(0 To nNumZZ - 1)
        ReDim afY(0 To nNumZZ - 1)

        nLastPeakIndex = nNumZZ - 1
        nLastValleyIndex = nNumZZ - 1

        ' Both lists are read from index nNumZZ - 1 and walked backwards toward older bars. A
        ' negative bar number ends the walk for that list.
        nPeakBar = anPeaks(nLastValleyIndex)
        nValleyBar = anValleys(nLastPeakIndex)

        ' If both newest entries are negative, nothing is seeded and the main loop ends at once,
        ' giving zero points.
        If (nPeakBar >= 0) Or (nValleyBar >= 0) Then
            If (nPeakBar > nValleyBar) Then
                fPeakPrice = oDP.High(nPeakBar)
                ' Seeds the opposite price one unit below the first peak so the first comparison
                ' has a value. With a first peak high of 50.0 the seed is 49.0, and an older peak
                ' is drawn only if its high exceeds 49.0.
                fValleyPrice = (fPeakPrice - 1)
                nPointBar = nPeakBar

                ' CShort raises OverflowException for a bar number above 32767, even though anX
                ' holds Integer.
                anX(nNumPoints) = CShort(nPointBar)
                afY(nNumPoints) = fPeakPrice
                nNumPoints = nNumPoints + 1

                ' The same bar can appear more than once in a row, so the index steps back past
                ' every copy before the next distinct bar is read.
                Do
                    nLastPeakIndex = nLastPeakIndex - 1

                Loop While nPeakBar = anPeaks(nLastPeakIndex)

                nPeakBar = anPeaks(nLastPeakIndex)
                bLastPointPeak = True

            Else
                fValleyPrice = oDP.Low(nValleyBar)
                ' This mirrors the peak seed. With a first valley low of 20.0 the seeded peak
                ' price is 21.0.
                fPeakPrice = (fValleyPrice + 1)
                nPointBar = nValleyBar

                anX(nNumPoints) = CShort(nPointBar)
                afY(nNumPoints) = fValleyPrice
                nNumPoints = nNumPoints + 1

                Do
                    nLastValleyIndex = nLastValleyIndex - 1

                Loop While nValleyBar = anValleys(nLastValleyIndex)

                nValleyBar = anValleys(nLastValleyIndex)
                bLastPointPeak = False

            End If
        End If

        Do While (nPeakBar >= 0) Or (nValleyBar >= 0)
            ' When a peak and a valley share a bar, the peak is taken unless the last point was
            ' already a peak, so the line keeps alternating.
            If (nPeakBar > nValleyBar) Or ((nPeakBar = nValleyBar) And Not bLastPointPeak) Then
                fPeakPrice = oDP.High(nPeakBar)
                nPointBar = nPeakBar
                bLastPointPeak = True

                ' A peak is kept only if it rises above the last valley price, and the valley
                ' branch mirrors this, so every peak sits above the valley next to it.
                If fPeakPrice > fValleyPrice Then
                    anX(nNumPoints) = CShort(nPointBar)
                    afY(nNumPoints) = fPeakPrice
                    nNumPoints = nNumPoints + 1

                End If

                Do
                    nLastPeakIndex = nLastPeakIndex - 1

                Loop While nPeakBar = anPeaks(nLastPeakIndex)

                nPeakBar = anPeaks(nLastPeakIndex)

            Else
                fValleyPrice = oDP.Low(nValleyBar)
                nPointBar = nValleyBar
                bLastPointPeak = False

                If fValleyPrice < fPeakPrice Then
                    anX(nNumPoints) = CShort(nPointBar)
                    afY(nNumPoints) = fValleyPrice
                    nNumPoints = (nNumPoints + 1)

                End If

                Do
                    nLastValleyIndex = (nLastValleyIndex - 1)

                Loop While nValleyBar = anValleys(nLastValleyIndex)

                nValleyBar = anValleys(nLastValleyIndex)

            End If
        Loop

        If nNumPoints > 0 Then
            ReDim Preserve anX(0 To nNumPoints - 1)
            ReDim Preserve afY(0 To nNumPoints - 1)

            ' Points were gathered newest first. Reversing them puts them in ascending bar order
            ' for the polyline.
            Array.Reverse(anX)
            Array.Reverse(afY)

        Else
            ' With no points, both arrays become Nothing and nNumPoints stays 0, so GetPivotPoints
            ' returns False and Plot draws nothing.
            anX = Nothing
            afY = Nothing

        End If

ExitProc:
    End Sub
End Class
