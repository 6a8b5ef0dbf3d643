' Computes relative momentum: how far the chart symbol's close has moved compared with a reference
' symbol over the same bars, in percentage points. A Periods value of zero selects a
' multi-timeframe blend, with separate daily and intraday formulas; any other value selects a
' single lookback. Plot and GetEntryFilterData both route through that choice, and both refuse
' periods that are neither daily nor time-based. Reference closes come from goDataArraysCache.
' GetFullScale supplies a divisor that keeps the blended values comparable across bar sizes.
#Region " Imports "

Option Explicit On
Option Strict On

Imports System.Drawing
Imports EldeLin

Imports OSUtility
#End Region

''' <summary>
''' The Relative Momentum Indicator is based on the work of John Sweeney, as published in his book “Street Smarts: High Probability Short-Term Trading Strategies” ISBN: 0-471-26037-5. 
''' </summary>
Public Class CIndRelativeMomentum
    Inherits CIndicatorBase

    ''' <summary>
    ''' Calculates the relative momentum single timeframe
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="oIndicators"></param>
    ''' <param name="Periods"></param>
    ''' <param name="Sym"></param>
    ''' <param name="afValues"></param>
    ''' <returns></returns>
    Public Function CalculateSingleTimeframe(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                             ByVal Periods As Integer, ByVal Sym As String, ByRef afValues() As Single) As Boolean

        ' Rejects negative lookbacks and histories shorter than the lookback; the caller then
        ' skips plotting or returns False as the filter result.
        If Periods < 0 OrElse oDP.NumRec < Periods Then Return False

        'Code
        Dim fFullScale As Single = GetFullScale(oDP.Period)

        Dim afSymbol() As Single = oDP.ArrClose
        Dim afSym() As Single = goDataArraysCache.GetData(oDP, Sym, oDP.Country, String.Empty, enuSymbolType.enuSymbolTypeStock, CCustomDataCache.enuField.enuFieldLast)

        ' ReDim zero-fills the output, so the first Periods bars, which have no base bar, stay at
        ' 0.
        ReDim afValues(oDP.NumRec - 1)

        For n As Integer = Periods To oDP.NumRec - 1
            If afSym(n - Periods) > 0 And afSymbol(n - Periods) > 0 Then
                ' This is the difference of the two growth ratios times 100. Example with Periods
                ' 10: a close of 110 against 100 ten bars ago and a reference of 105 against 100
                ' gives 100 * (1.10 - 1.05) = 5. Bars with a zero or negative base on either
                ' symbol read 0.
                afValues(n) = 100 * ((afSymbol(n) / afSymbol(n - Periods)) - (afSym(n) / afSym(n - Periods)))
            Else
                afValues(n) = 0
            End If

        Next

        Return True
    End Function

    Public Function CalculateMultiTimeframe(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                             ByVal Sym As String, ByRef afValues() As Single) As Boolean

        ' Only an empty history is rejected here; the daily loop needs at least 21 bars to produce
        ' anything but zeros.
        If Not (oDP.NumRec > 0) Then Return False

        'Code
        Dim fFullScale As Single = GetFullScale(oDP.Period)

        Dim afSymbol() As Single = oDP.ArrClose
        Dim afSym() As Single = goDataArraysCache.GetData(oDP, Sym, oDP.Country, String.Empty, enuSymbolType.enuSymbolTypeStock, CCustomDataCache.enuField.enuFieldLast)

        ReDim afValues(oDP.NumRec - 1)

        If Not oDP.Period.Intraday Then
            ' Starting at 20 keeps n - 20 in range for the longest lookback; earlier bars stay 0
            ' from ReDim.
            For n As Integer = 20 To oDP.NumRec - 1
                If afSymbol(n - 5) > 0 And afSym(n - 5) > 0 And afSymbol(n - 10) > 0 And afSym(n - 10) > 0 _
                   And afSymbol(n - 20) > 0 And afSym(n - 20) > 0 Then
                    ' Each term divides the 5, 10 or 20 bar ratio difference by a fixed weight
                    ' that grows with the lookback, so the same move counts for less over a longer
                    ' lookback.
                    Dim s5 As Single = CSng((afSymbol(n) / afSymbol(n - 5) - afSym(n) / afSym(n - 5)) / 2.24)
                    Dim s10 As Single = CSng((afSymbol(n) / afSymbol(n - 10) - afSym(n) / afSym(n - 10)) / 3.16)
                    Dim s20 As Single = CSng((afSymbol(n) / afSymbol(n - 20) - afSym(n) / afSym(n - 20)) / 4.47)

                    ' Example: if each lookback shows the symbol up 5 percent and the reference
                    ' flat, the terms are about 0.0223, 0.0158 and 0.0112. Daily bars get a full
                    ' scale of 10, so the value is 100 * 0.0493 / 10, about 0.49.
                    afValues(n) = 100 * (s5 + s10 + s20) / fFullScale
                Else
                    afValues(n) = 0
                End If

            Next
        Else
            'INTRADAY RM
            If Not afSymbol Is Nothing AndAlso afSymbol.Length > 0 AndAlso Not afSym Is Nothing AndAlso afSym.Length > 0 Then
                ' These bases hold the session's first close for each symbol. They are replaced at
                ' each new day, so the first session uses bar 0.
                Dim fFirstBarOpenPrice As Single = afSymbol(0)
                Dim fFirstBarOpenPriceSym As Single = afSym(0)
                Dim fSessionBarCounter As Single = 0
                ' Compression divided by 5 is part of the intraday divisor: 1 for 5 minute bars
                ' and 3 for 15 minute bars.
                Dim fHoursPerDay As Single = CSng(oDP.Compression / 5)
                Dim i As Integer
                For i = 1 To oDP.NumRec - 1 Step 1

                    ' Stops early if either close array is shorter than the history, instead of
                    ' indexing past its end.
                    If Not afSym.Length > i Then Exit For
                    If Not afSymbol.Length > i Then Exit For

                    Dim fD6 As Single = 0.0! 'deltas
                    Dim fD12 As Single = 0.0!
                    Dim fD24 As Single = 0.0!
                    Dim d1 As Single = 0.0!
                    Dim fBars6 As Single = 6.0!
                    Dim fBars12 As Single = 12.0!
                    Dim fBars24 As Single = 24.0!


                    ' A change of calendar day starts a new session. The bases move to this bar,
                    ' the bar counter restarts and the bar itself reads 0.
                    If oDP.ArrDate(i).DayOfYear <> oDP.ArrDate(i - 1).DayOfYear Then
                        fFirstBarOpenPrice = afSymbol(i)
                        fFirstBarOpenPriceSym = afSym(i)
                        fSessionBarCounter = 0
                        afValues(i) = 0.0!
                    Else

                        ' Once the session holds enough bars, the 6, 12 and 24 bar terms compare
                        ' against those bars. Until then each term falls back to the session's
                        ' first bar, so no lookback reaches into the previous day.
                        If fSessionBarCounter >= fBars6 Then
                            fD6 = CSng((afSymbol(i) / afSymbol(i - 6) - afSym(i) / afSym(i - 6)) / 2.45)
                        Else
                            fD6 = CSng((afSymbol(i) / fFirstBarOpenPrice - afSym(i) / fFirstBarOpenPriceSym) / 2.45)
                        End If
                        If fSessionBarCounter >= fBars12 Then
                            fD12 = CSng((afSymbol(i) / afSymbol(i - 12) - afSym(i) / afSym(i - 12)) / 3.46)
                        Else
                            fD12 = CSng((afSymbol(i) / fFirstBarOpenPrice - afSym(i) / fFirstBarOpenPriceSym) / 3.46)
                        End If
                        If fSessionBarCounter >= fBars24 Then
                            fD24 = CSng((afSymbol(i) / afSymbol(i - 24) - afSym(i) / afSym(i - 24)) / 4.9)
                        Else
                            fD24 = CSng((afSymbol(i) / fFirstBarOpenPrice - afSym(i) / fFirstBarOpenPriceSym) / 4.9)
                        End If
                        ' The session-to-date term uses a divisor that grows with the bar counter;
                        ' at counter 10 it is 0.0893 * 10 + 2.4137 = 3.3067.
                        d1 = CSng((afSymbol(i) / fFirstBarOpenPrice - afSym(i) / fFirstBarOpenPriceSym) / (0.0893 * fSessionBarCounter + 2.4137))

                        ' Example with 5 minute bars: the full scale is 2 and the hours factor is
                        ' 1, so the summed terms are multiplied by 100 / 2 = 50.
                        afValues(i) = 100 * (d1 + fD6 + fD12 + fD24) / (fHoursPerDay * fFullScale)
                    End If

                    ' The counter goes up after every bar, including the session-opening one, so
                    ' the next bar of the day sees a counter of 1.
                    fSessionBarCounter += 1
                Next

            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Range-based periods use their base periodicity and compression. Minute gives
    ''' 0.5 below compression 5 and 2 otherwise. Everything else gives 10.
    ''' </summary>
    Private Function GetFullScale(ByVal oPeriod As IPeriod) As Single

        Dim ePeriodicity As enuPeriodicity
        Dim iCompression As Short

        If oPeriod.TimeBased Then
            ePeriodicity = oPeriod.Periodicity
            iCompression = oPeriod.Compression
        Else
            ePeriodicity = oPeriod.BasePeriodicity
            iCompression = oPeriod.BaseCompression
        End If

        ' Only minute bars change the result, since the listed periodicities and Case Else both
        ' return 10; daily bars therefore get 10. Example: 1 minute bars give 0.5 and 15 minute
        ' bars give 2.
        Select Case ePeriodicity
            Case enuPeriodicity.enuPeriodMonthly, enuPeriodicity.enuPeriodTicks, enuPeriodicity.enuPeriodWeekly, enuPeriodicity.enuPeriodYearly
                Return 10
            Case enuPeriodicity.enuPeriodMinutes
                If iCompression < 5 Then
                    Return 0.5
                Else
                    Return 2
                End If

            Case Else
                Return 10
        End Select

    End Function

    Public Sub New()
        MyBase.New()
        Dim sDescription As String = "Relative Momentum Indicator"

        ' Identification
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        Call InitializeDescription("Relative Momentum", "RelMom", sDescription)
        Call InitializeDisplaySettings(1, New String() {"RelMom"}, New Color() {Color.Blue}, New enuLineStyle(0) {}, New Short() {1S})
        'Parameters
        Call InitializeParameters(2, New String() {"Periods", "Reference Symbol"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeString}, New Single(1) {})
        Call InitializeParametersString(1, New Integer() {1}, New String() {"SPY"})
        Call InitializeParameterDisplaySettings(New Single(1) {}, New Single(1) {100, 0})
        ' Only Periods is optimized, from 0 to 20 in steps of 1, so optimization also covers the
        ' multi-timeframe case.
        Call InitializeOptimization(New Single(1) {}, New Single(1) {20, 0}, New Single(1) {1, 0}, New Boolean() {True, False})
    End Sub

   ''' <summary>
   ''' Accepts every setting; a negative Periods is caught later, when CalculateSingleTimeframe
   ''' returns False.
   ''' </summary>
   Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
       Return True
    End Function

    ''' <summary>
    ''' Plot price. Sets the auto scale dominant/inset max/min and plots values, and text and line labels.
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="oPlot"></param>
    ''' <remarks></remarks>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)

        Dim afRelativeMomentum() As Single = Nothing

        Dim Periods As Integer = CInt(ParameterValue(0))
        Dim Sym As String = ParameterValueString(1)

        ' Draws nothing unless the chart is daily or time-based, so range-based charts other than
        ' daily show nothing.
        If Not (oDP.Periodicity = enuPeriodicity.enuPeriodDaily Or oDP.Period.TimeBased) Then Exit Sub
        Select Case Periods
            Case 0
                If CalculateMultiTimeframe(oDP, oIndicators, Sym, afRelativeMomentum) Then
                    oPlot.PlotFullScaleAuto(afRelativeMomentum, afRelativeMomentum)
                    oPlot.PlotFullIndicator(Periods, oDP.NumRec - 1, afRelativeMomentum, _
                                     ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), LineWidth(0), afRelativeMomentum, afRelativeMomentum)
                End If

            Case Else
                'Code
                If CalculateSingleTimeframe(oDP, oIndicators, Periods, Sym, afRelativeMomentum) Then
                    oPlot.PlotFullScaleAuto(afRelativeMomentum, afRelativeMomentum)
                    ' Starting the plot at bar Periods skips the leading bars that were left at 0.
                    oPlot.PlotFullIndicator(Periods, oDP.NumRec - 1, afRelativeMomentum, _
                                     ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), LineWidth(0), afRelativeMomentum, afRelativeMomentum)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Our trading system MUST use enough detail to generate buy and short signals. We share this same code with the SBM generation algorithms. Please return the values that 
    ''' exist on the chart. 
    ''' </summary>
    ''' <param name="oIndicators"></param>
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                            ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
      
        Dim afRelativeMomentum() As Single = Nothing
        'Is this studies based on daily data?
        Dim Periods As Integer = CInt(ParameterValue(0))
        Dim Sym As String = ParameterValueString(1)

        ' Applies the same gate as Plot, so the filter only produces data for charts that can
        ' display the indicator.
        If Not (oDP.Periodicity = enuPeriodicity.enuPeriodDaily Or oDP.Period.TimeBased) Then Return False

        Select Case Periods
            Case 0
                GetEntryFilterData = CalculateMultiTimeframe(oDP, oIndicators, Sym, afLongIndicator)
            Case Else
                GetEntryFilterData = CalculateSingleTimeframe(oDP, oIndicators, Periods, Sym, afLongIndicator)
        End Select

        'The indicator gets plotted on top of itself.
        afShortIndicator = afLongIndicator
    End Function

End Class
