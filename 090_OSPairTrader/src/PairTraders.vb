' Three chart indicators for pair-trading data sources, each driven through the base class's Plot
' and GetEntryFilterData entry points, which either draw onto a chart or hand back arrays for
' entry filtering. CPairCorrelation asks the indicator library for a rolling correlation, plain or
' normalized, between the closes of the two legs. CPairTrader pulls both legs' values over the
' main series' date range, scales the second leg by the pair ratio, and draws both against a
' shared scale with symbol labels. CPairTraderRatio hands out the data source's ratio array
' unchanged. Each entry point gives up early when the data source is not a pair trader, and each
' constructor registers line names and colors whose indexes the drawing code reads back.
Imports EldeLin
Imports OSUtility
Imports System.Diagnostics
Imports System.Drawing

Public NotInheritable Class CPairCorrelation
    Inherits CIndicatorBase

    ''' <summary>
    ''' Only the period is checked and the Normalized flag is accepted as is. On failure the message
    ''' is set and the function returns its default value, False.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If Me.ParameterValue(0) < 2 Then
            sErrorDescription = "Period must be greater than one (1)."
        Else
            ValidParameters = True
        End If
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afIndicator() As Single

        ' afIndicator starts as Nothing and PlotIndicator fills it through its ByRef argument. The
        ' success flag is ignored here because nothing is drawn when it fails.
        Call PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim bSuccess As Boolean

        bSeperateArrays = False
        ' Passing Nothing with bShouldPlot False means only the correlation array is computed.
        bSuccess = PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False)
        If bSuccess = False Then Return False

        ' Long and short share one array reference, and bSeperateArrays = False tells the caller
        ' the two sides are the same.
        afShortIndicator = afLongIndicator
        Return True
    End Function

    ''' <summary>
    ''' iFormat starts at zero and is handed to the library call. The padding loop and the plot
    ''' range below are both offset by it.
    ''' </summary>
    Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
        Dim iFormat As Integer
        Dim i As Integer
        Dim iPeriods As Integer
        Dim iNumRecs As Integer
        Dim afMaxConstant() As Single
        Dim afMinConstant() As Single
        Dim bSucess As Boolean
        Dim dtEndDate As Date
        Dim dtStartDate As Date

        If oDP.IsPairTrader = False Then Return False
        If oDP.NumRec <= 0 Then Return False
        iPeriods = CInt(Me.ParameterValue(0))
        ' The window must fit inside the series. A 14-period setting needs at least 15 records,
        ' and a period below 2 is refused even if ValidParameters was skipped.
        If iPeriods >= oDP.NumRec OrElse iPeriods < 2 Then Return False

        iNumRecs = oDP.NumRec
        dtStartDate = oDP.Date(0)
        dtEndDate = oDP.Date(iNumRecs - 1)

        If oDP.PairDP1.NumRec = 0 OrElse oDP.PairDP2.NumRec = 0 Then Return False
        ' Any nonzero value of the Boolean parameter selects the normalized variant. The default
        ' of 0 gives plain correlation.
        If Me.ParameterValue(1) <> 0 Then
            bSucess = oIndicators.indCorrelationNormalized(iFormat, iNumRecs, oDP.PairDP1.ArrClose, oDP.PairDP2.ArrClose, _
                                                           iPeriods, afIndicator)
        Else
            bSucess = oIndicators.indCorrelation(iFormat, iNumRecs, oDP.PairDP1.ArrClose, oDP.PairDP2.ArrClose, _
                                                 iPeriods, afIndicator)
        End If

        If bSucess = False Then Return False

        ' Grows a short result to the main series length and keeps the existing values. Slots from
        ' iFormat + iNumRecs onward get Single.MinValue, except the final slot, which copies the
        ' value before it.
        If afIndicator.Length < oDP.NumRec Then
            ReDim Preserve afIndicator(oDP.NumRec - 1)
            For i = iFormat + iNumRecs To oDP.NumRec - 1
                afIndicator(i) = Single.MinValue
                If i > 0 AndAlso i + 1 = oDP.NumRec Then
                    afIndicator(i) = afIndicator(i - 1)
                End If
            Next i
        End If

        If bShouldPlot = True And Not (oPlot Is Nothing) Then

            ' Constant bands of -1 and 1 pin the scale to the full range of a correlation,
            ' whatever the computed values are.
            ReDim afMinConstant(oDP.NumRec - 1)
            ReDim afMaxConstant(oDP.NumRec - 1)
            For i = 0 To oDP.NumRec - 1
                afMinConstant(i) = -1
                afMaxConstant(i) = 1
            Next i

            ' Drawing starts at iFormat + iPeriods, which skips the records before a full window
            ' exists. With 14 periods and iFormat 0, the first plotted index is 14.
            Call oPlot.PlotFullIndicator(iFormat + iPeriods, iNumRecs + iFormat - 1, afIndicator, _
                                         Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), _
                                         afMinConstant, afMaxConstant)
            Call oPlot.PlotFullScaleAuto(afMinConstant, afMaxConstant)
        End If

        Return bSucess
    End Function

    Public Sub New()
        Dim abOptimize() As Boolean
        Dim afDisplayMax() As Single
        Dim afDisplayMin() As Single
        Dim afDefaults() As Single
        Dim afOptStep() As Single
        Dim afOptMax() As Single
        Dim afOptMin() As Single
        Dim aoLineColors() As Color
        Dim aeParamTypes() As enuParamType
        Dim asLineNames() As String
        Dim asParamNames() As String

        ' These parallel arrays are indexed by parameter: slot 0 is Periods, read as
        ' ParameterValue(0), and slot 1 is Normalized, read as ParameterValue(1). Their order has
        ' to stay aligned.
        asParamNames = {"Periods", "Normalized"}
        aeParamTypes = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeBoolean}
        afDefaults = {14, 0}
        afOptMin = {2, -1}
        afOptMax = {250, 0}
        afOptStep = {10, 1}
        abOptimize = {False, False}
        afDisplayMin = {2, -1}
        afDisplayMax = {250, 0}
        asLineNames = {"Correlation"}
        aoLineColors = {Color.Green}

        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call Me.InitializeDescription("Pair Correlation", "PT-CORR", "Calculate correlation between pair symbols")
        Call Me.InitializeDisplaySettings(asLineNames.Length, asLineNames, aoLineColors)
        Call Me.InitializeParameters(asParamNames.Length, asParamNames, aeParamTypes, afDefaults)
        Call Me.InitializeParameterDisplaySettings(afDisplayMin, afDisplayMax)
        Call Me.InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptimize)
    End Sub
End Class

Public Class CPairTrader
    Inherits CIndicatorBase

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' Clearing both arrays first means a Calculate call that exits early leaves Nothing, so
        ' the check below reports failure.
        afLongIndicator = Nothing
        afShortIndicator = Nothing
        Call Me.Calculate(oDP, oIndicators, Nothing, afLongIndicator, afShortIndicator)
        bSeperateArrays = True
        ' Success needs both legs present, non-empty and of equal length. The long side gets the
        ' first leg and the short side gets the ratio-scaled second leg.
        Return afLongIndicator IsNot Nothing AndAlso afShortIndicator IsNot Nothing AndAlso afLongIndicator.Length > 0 _
               AndAlso afLongIndicator.Length = afShortIndicator.Length
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim afStock1() As Single
        Dim afStock2() As Single

        Call Me.Calculate(oDP, oIndicators, oPlot, afStock1, afStock2)
    End Sub

    ''' <summary>
    ''' Shared by Plot and GetEntryFilterData. With oPlot Nothing it only fills afStock1 and
    ''' afStock2, and the early exits can leave them unfilled.
    ''' </summary>
    Public Sub Calculate(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                         ByVal oPlot As CSystemPlotExBase, ByRef afStock1() As Single, ByRef afStock2() As Single)
        Dim afMax() As Single
        Dim afMin() As Single
        Dim bIntraDayPairTraderV1 As Boolean
        Dim dtTime As Date
        Dim dtPDP1 As Date
        Dim dtPDP2 As Date
        Dim dtEndDate As Date
        Dim dtStartDate As Date
        Dim fMax As Single
        Dim fMin As Single
        Dim fOffset As Single
        Dim iNumRecs As Integer
        Dim oPic As IOTPicture

        If oDP.IsPairTrader = False Then Exit Sub
        ' oPic is assigned only when drawing. It is used only after the oPlot Is Nothing exit
        ' further down.
        If oPlot IsNot Nothing Then oPic = oPlot.GraphManager

        If oDP.PairDP1.NumRec = 0 OrElse oDP.PairDP2.NumRec = 0 Then Exit Sub
        iNumRecs = oDP.NumRec
        dtStartDate = oDP.Date(0)
        dtEndDate = oDP.Date(iNumRecs - 1)
        ' Intraday handling applies only to stock-spread symbols whose periodicity is neither
        ' daily nor invalid.
        bIntraDayPairTraderV1 = (oDP.SymbolType = enuSymbolType.enuSymbolTypeStockSpread AndAlso oDP.Periodicity <> enuPeriodicity.enuPeriodDaily AndAlso _
                                 oDP.Periodicity <> enuPeriodicity.enuPeriodInvalid)

        If bIntraDayPairTraderV1 Then
            dtPDP1 = oDP.PairDP1.Date(0)
            dtPDP2 = oDP.PairDP2.Date(0)
            ' Takes the first record of whichever leg starts later in the day. The range then
            ' keeps the main series' calendar days but uses that time: if the legs open at 09:30
            ' and 09:35, both bounds use 09:35.
            dtTime = TIIf(dtPDP1.TimeOfDay > dtPDP2.TimeOfDay, oDP.PairDP1.Date(0), oDP.PairDP2.Date(0))
            dtStartDate = New Date(dtStartDate.Year, dtStartDate.Month, dtStartDate.Day, _
                                   dtTime.Hour, dtTime.Minute, dtTime.Second)
            dtEndDate = New Date(dtEndDate.Year, dtEndDate.Month, dtEndDate.Day, _
                                 dtTime.Hour, dtTime.Minute, dtTime.Second)
        End If

        Call CUtility.GetDataSetByDateRange(oDP.PairDP1, dtStartDate, dtEndDate, afStock1)
        Call CUtility.GetDataSetByDateRange(oDP.PairDP2, dtStartDate, dtEndDate, afStock2)
        ' The generic line names are replaced with the leg symbols, so the two lines carry their
        ' tickers.
        masLineName(0) = oDP.PairDP1.Symbol
        masLineName(1) = oDP.PairDP2.Symbol

        ' Legs that cover the range unequally stop the calculation. Debug builds also raise an
        ' assertion here.
        If afStock1.Length <> afStock2.Length Then
            Debug.Assert(False)
            Exit Sub
        End If

        iNumRecs = afStock1.Length
        ' Clamped to the shorter of the extracted legs and the main series.
        If oDP.NumRec < iNumRecs Then iNumRecs = oDP.NumRec
        If iNumRecs <= 0 Then Exit Sub

        Dim j As Integer
        Dim i As Integer
        Dim afPriceRatio() As Single

        j = 0
        ' j advances only on records inside the range, so the ratio index follows the in-range
        ' records of the second leg. The intraday branch compares calendar dates only, while the
        ' other branch compares full date-times. Math.Abs keeps a negative ratio from flipping the
        ' leg's sign.
        afPriceRatio = oDP.ArrPairRatio()
        If afPriceRatio IsNot Nothing Then

            If bIntraDayPairTraderV1 Then
                For i = 0 To iNumRecs - 1
                    dtPDP2 = oDP.PairDP2.Date(i)
                    If dtPDP2.Date >= dtStartDate.Date AndAlso oDP.PairDP2.Date(i).Date <= dtEndDate.Date Then
                        afStock2(i) *= Math.Abs(afPriceRatio(j))
                        j += 1
                    End If
                Next i
            Else
                For i = 0 To iNumRecs - 1
                    If oDP.PairDP2.Date(i) >= dtStartDate AndAlso oDP.PairDP2.Date(i) <= dtEndDate Then
                        afStock2(i) *= Math.Abs(afPriceRatio(j))
                        j += 1
                    End If
                Next i
            End If
        End If

        ' Per-record minimum and maximum of the two legs form a shared band. The overall minimum
        ' fMin becomes the baseline for the symbol labels.
        afMin = oIndicators.indMinArray(0, iNumRecs, afStock1, afStock2)
        afMax = oIndicators.indMaxArray(0, iNumRecs, afStock1, afStock2)
        fMin = oIndicators.indMin(0, iNumRecs, afMin)
        fMax = oIndicators.indMax(0, iNumRecs, afMax)

        If oPlot Is Nothing Then Exit Sub
        With oPlot
            Call .PlotFullIndicator(0, iNumRecs - 1, afStock1, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), afMin, afMax)
            Call .PlotFullIndicator(0, iNumRecs - 1, afStock2, Me.manLineColor(1), Me.manLineStyle(1), Me.manLineWidth(1), afMin, afMax)
            Call .PlotFullScaleAuto(afMin, afMax)
            Call .PlotFullText(1, fMin, "-" & oDP.PairDP1.Symbol, afMin, afMax, oPic.TextWidth("-" & oDP.PairDP1.Symbol), _
                               oPic.TextHeight("-" & oDP.PairDP1.Symbol), Me.manLineColor(0), Nothing, enuTextFormat.enuTextFormatBottom)
            ' The first label's device width is used directly as a record offset for the second
            ' label when it fits. Otherwise the width is converted to chart units through
            ' XDevToUser, and the second label is dropped if it would start past the last record.
            If CInt(1 + oPic.TextWidth("-" & oDP.PairDP1.Symbol)) < iNumRecs - 1 Then
                Call .PlotFullText(CInt(1 + oPic.TextWidth("-" & oDP.PairDP1.Symbol)), fMin, "-" & oDP.PairDP2.Symbol, _
                                   afMin, afMax, oPic.TextWidth("-" & oDP.PairDP2.Symbol), _
                                   oPic.TextHeight("-" & oDP.PairDP2.Symbol), Me.manLineColor(1), Nothing, enuTextFormat.enuTextFormatBottom)
            Else
                fOffset = oPic.XDevToUser(oPic.TextWidth("-" & oDP.PairDP1.Symbol), oPic.GetScale(enuPCDChartZone.enuChartZonePricePlot)) - _
                          oPic.XDevToUser(1, oPic.GetScale(enuPCDChartZone.enuChartZonePricePlot)) + 1
                If CInt(1 + fOffset) > iNumRecs - 1 Then Exit Sub
                Call .PlotFullText(CInt(1 + fOffset), fMin, "-" & oDP.PairDP2.Symbol, _
                                   afMin, afMax, oPic.TextWidth("-" & oDP.PairDP2.Symbol), _
                                   oPic.TextHeight("-" & oDP.PairDP2.Symbol), Me.manLineColor(1), Nothing, enuTextFormat.enuTextFormatBottom)
            End If
        End With
    End Sub

    Public Sub New()
        Dim aoLineColors() As Color
        Dim asLineNames() As String

        asLineNames = {"Stock1", "Stock2"}
        aoLineColors = {Color.Green, Color.Red}

        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call Me.InitializeDescription("Pairs", "Pairs", "")
        ' Two lines are registered, and Calculate reads index 0 for the first leg and index 1 for
        ' the second.
        Call Me.InitializeDisplaySettings(2, asLineNames, aoLineColors)
    End Sub
End Class

Public Class CPairTraderRatio
    Inherits CIndicatorBase

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afPriceRatio() As Single

        If oDP.IsPairTrader = False Then Return False

        afPriceRatio = oDP.ArrPairRatio()
        If afPriceRatio Is Nothing OrElse afPriceRatio.Length = 0 Then Return False

        ' The data source's own ratio array is returned for both sides without copying.
        afLongIndicator = afPriceRatio
        afShortIndicator = afPriceRatio
        bSeperateArrays = False
        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afPriceRatio() As Single
        Dim bSeperateArrays As Boolean

        ' The same variable is passed for both ByRef outputs, so it ends up holding the ratio
        ' array.
        If GetEntryFilterData(oDP, oIndicators, afPriceRatio, afPriceRatio, bSeperateArrays) = False Then Exit Sub
        Call Me.PlotRatio(afPriceRatio, oIndicators, oPlot)
    End Sub

    Public Sub PlotRatio(ByVal afRatio() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
        Dim i As Integer
        Dim afMax() As Single
        Dim afMin() As Single

        If afRatio Is Nothing Then Exit Sub
        ReDim afMin(afRatio.Length - 1)
        ReDim afMax(afRatio.Length - 1)
        For i = 0 To afRatio.Length - 1
            ' Builds a near-flat band around each value. For a ratio of 2.0, afMin holds 2.00002
            ' and afMax holds 1.99998. They are passed as afMax, afMin, so for positive ratios the
            ' smaller value goes in the first band argument.
            afMin(i) = CSng(afRatio(i) * 1.00001)
            afMax(i) = CSng(afRatio(i) * 0.99999)
        Next i

        With oPlot
            Call .PlotFullIndicator(0, afRatio.Length - 1, afRatio, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), afMax, afMin)
            Call .PlotFullScaleAuto(afMax, afMin)
        End With
    End Sub

    Public Sub New()
        Dim aoLineColors() As Color
        Dim asLineNames() As String

        asLineNames = {"Price Ratio"}
        aoLineColors = {Color.Green}

        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call Me.InitializeDescription("Price Ratio", "Price Ratio", "")
        ' A single line is registered, and PlotRatio reads its color, style and width at index 0.
        Call Me.InitializeDisplaySettings(1, asLineNames, aoLineColors)
    End Sub
End Class
