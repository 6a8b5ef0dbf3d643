' Builds a zero-based chart indicator that holds, on each record, the net profit of the most
' recent completed short breakout trade. The constructor registers one display line and four
' parameters, in the same order as the arguments of indLastTrade. Plot and GetEntryFilterData each
' allocate a fresh array of NumRec records and run indLastTrade over every record on the short
' side. Plot then draws the result between constant maximum and minimum lines, and
' GetEntryFilterData returns the same series as the entry filter.
Imports System.Drawing
Imports EldeLin

'-------------------------------------------------------------------------------
'
'   Implements the net profit of the last completed Turtle Trade
'-------------------------------------------------------------------------------


Public Class CShortTurtleInd : Inherits CIndicatorBase

    Public Sub New()

        Dim sDescription As String

        '-------------------------------------------------------------------------------
        '   Define Default Display Settings
        '-------------------------------------------------------------------------------
        sDescription = "Detemines whether the last short turtle trade was profitable"

        Dim sName() As String = {"Short Turtle Profit"}            'Name of line being displayed
        Dim anColor() As Color = {Color.Red}                               'RGB color of line
        Dim aeStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}                   'Solid or Dotted(series of dashes)
        Dim anWidth() As Int16 = {1}                                     'Width of line


        '-------------------------------------------------------------------------------
        '   Define Default Parameter Settings
        '-------------------------------------------------------------------------------
        Dim sParamName() As String = {"Entry Periods",
                                      "Exit Periods",
                                      "Stop Level",
                                      "ATR Periods"}
        ' All four parameter arrays share one order. ParameterValue(0) to ParameterValue(3) reach
        ' indLastTrade as entry periods, exit periods, stop multiple and ATR periods, so
        ' reordering entries here changes what each argument means.
        Dim aeParamType() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger,
                                             enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}
        ' With the defaults, entry uses a 20-record low, exit uses a 10-record high, the stop sits
        ' 2 ATRs above the entry close and the ATR spans 14 records.
        Dim afDefaultValue() As Single = {20, 10, 2, 14}

        '-------------------------------------------------------------------------------
        '   Define Parameter Display Settings
        '-------------------------------------------------------------------------------
        Dim afParamPlaces() As Single = {2, 2, 0, 2}
        Dim afParamMax() As Single = {100, 100, 10, 250}

        '-------------------------------------------------------------------------------
        '   Define Range Settings
        '-------------------------------------------------------------------------------
        Dim afParamStart() As Single = {2, 2, 0, 2}
        Dim afParamEnd() As Single = {100, 100, 10, 250}
        Dim afParamStep() As Single = {1, 1, 1, 1}
        ' Each integer 0 converts to False, so no parameter is fixed and none carries the flag.
        Dim abIsFixed() As Boolean = {0, 0, 0, 0}
        Dim abParamFlag() As Boolean = {0, 0, 0, 0}

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        InitializeDescription("Turtle Trade Short Indicator", "TT-Short",
                               sDescription)
        InitializeDisplaySettings(1, sName, anColor, aeStyle, anWidth)
        InitializeParameters(4, sParamName, aeParamType, afDefaultValue)
        InitializeParameterDisplaySettings(afParamPlaces, afParamMax, abParamFlag)
        InitializeOptimization(afParamStart, afParamEnd, afParamStep, abIsFixed)


    End Sub

    ''' <summary>
    ''' Draws the profit series between an upper line at its largest value and a lower line at its
    ''' smallest, and draws nothing when indLastTrade reports failure.
    ''' </summary>
    Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)

        Dim afUpper(0 To oDP.NumRec - 1) As Single
        Dim afLower(0 To oDP.NumRec - 1) As Single
        Dim afProfit(0 To oDP.NumRec - 1) As Single
        ' Both extremes start at 0, so the upper line is never below zero and the lower line never
        ' above it. Profits {0, 5, -3} give lines at 5 and -3, and all-zero profits put both lines
        ' at 0.
        Dim fMaxProfit As Single = 0, fMinProfit As Single = 0

        ' bLong is False, so the short branch runs. Records before the warm-up stay 0 because
        ' afProfit was just allocated.
        If (indLastTrade(oIndicators, 0, oDP.NumRec,
                         ParameterValue(0), ParameterValue(1), ParameterValue(2),
                         ParameterValue(3), oDP, afProfit, False) = True) Then

            For i As Integer = 0 To oDP.NumRec - 1
                fMaxProfit = Math.Max(afProfit(i), fMaxProfit)
                fMinProfit = Math.Min(afProfit(i), fMinProfit)
            Next

            ' Copying the extremes to every record makes the bounds passed to PlotFullIndicator
            ' flat lines.
            For i As Integer = 0 To oDP.NumRec - 1
                afUpper(i) = fMaxProfit
                afLower(i) = fMinProfit

            Next
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afProfit, ArrLineColor(0), ArrLineStyle(0),
                                ArrLineWidth(0), afUpper, afLower)

        Else
            Exit Sub
        End If

    End Sub

    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ReDim afLongIndicator(0 To oDP.NumRec - 1)
        If (indLastTrade(oIndicators, 0, oDP.NumRec,
             ParameterValue(0), ParameterValue(1), ParameterValue(2),
             ParameterValue(3), oDP, afLongIndicator, False)) Then

            ' Assigning an array copies only the reference, so both ByRef arguments now name one
            ' array and a write through either changes both.
            afShortIndicator = afLongIndicator
            bSeperateArrays = False
            Return True
        Else
            ' Exit Function leaves the Boolean result at its default, so the caller gets False
            ' when indLastTrade fails.
            Exit Function
        End If

    End Function
    ''' <summary>
    ''' Writes, for records lStartRec + lStart through lStartRec + lNumRec - 1, the profit of the
    ''' last closed trade on the chosen side, and returns False when the range or any indicator call
    ''' fails. Entries and exits compare the close with the previous record's channel value at i -
    ''' 1.
    ''' </summary>
    Friend Shared Function indLastTrade(ByVal oIndicators As CIndicatorLibBase, _
                                           ByVal lStartRec As Integer, _
                                           ByVal lNumRec As Integer, _
                                           ByVal nEntryPeriods As Integer, _
                                           ByVal nExitPeriods As Integer, _
                                           ByVal fExitSize As Single, _
                                           ByVal nATRPeriods As Integer, _
                                           ByRef oDP As CNSDPBase, _
                                           ByRef afIndicator() As Single, _
                                           ByVal bLong As Boolean) As Boolean

        '--------------------------------------------------------------------------------
        'stores, for each record, the net profit of the last completed
        'long or short turtle breakout trade
        Dim afHighest(0 To oDP.NumRec - 1) As Single
        Dim afNLowest(0 To oDP.NumRec - 1) As Single
        Dim afExitHigh(0 To oDP.NumRec - 1) As Single
        Dim afExitLow(0 To oDP.NumRec - 1) As Single
        Dim afClose(0 To oDP.NumRec - 1) As Single
        Dim afATR(0 To oDP.NumRec - 1) As Single
        ' lStart is the longest of the three lookbacks, so the trade loop begins only after every
        ' channel and the ATR have had a full window. With the defaults 20, 10 and 14 it is 20.
        Dim lStart As Integer = System.Math.Max(System.Math.Max(nATRPeriods, nEntryPeriods), nExitPeriods)
        ' sLastExitPrice holds the entry close of the open trade, fListExitPrice its stop and
        ' sNetProfit its running profit. fLastProfit holds the profit of the most recent closed
        ' trade, and only fLastProfit is written out.
        Dim sLastExitPrice As Single, fLastProfit As Single, fListExitPrice As Single, sNetProfit As Single
        Dim bIsInTrade As Boolean, i As Integer

        'First, check the input parameters
        If (lStartRec < 0 Or lNumRec <= 0) Then
            ' A negative start, or a count of zero or less, fails before any indicator is
            ' computed.
            Return False
        End If
        If (lStartRec + lNumRec - 1 < 0) Then
            Return False
        End If
        If (lStartRec + lNumRec - 1 > oDP.NumRec) Then
            Return False
        End If
        ' Four channel calls produce the entry-period high and low and the exit-period high and
        ' low. The short branch reads afNLowest for entry and afExitHigh for exit, and the long
        ' branch reads afHighest and afExitLow.
        If (oIndicators.indHighestHigh(lStartRec, lNumRec, oDP.ArrHigh,
                                       nEntryPeriods, afHighest) = False) Then
            Return False
        End If

        If (oIndicators.indHighestHigh(lStartRec, lNumRec, oDP.ArrHigh,
                                       nExitPeriods, afExitHigh) = False) Then
            Return False
        End If

        If (oIndicators.indLowestLow(lStartRec, lNumRec, oDP.ArrLow,
                                      nEntryPeriods, afNLowest) = False) Then
            Return False
        End If

        If (oIndicators.indLowestLow(lStartRec, lNumRec, oDP.ArrLow,
                                       nExitPeriods, afExitLow) = False) Then
            Return False
        End If
        ' From here afClose holds the data provider's close series, which both the ATR call and
        ' the trade loop read.
        afClose = oDP.ArrClose
        If (oIndicators.indWildersVolatility(lStartRec, lNumRec, oDP.ArrHigh,
                                              oDP.ArrLow, afClose, nATRPeriods, afATR) = False) Then
            Return False
        End If
        ' Both callers in this class pass False.
        If (bLong = True) Then
            For i = lStartRec + lStart To lStartRec + lNumRec - 1

                If (bIsInTrade = False And
                    afClose(i) > afHighest(i - 1)) Then

                    bIsInTrade = True
                    sLastExitPrice = afClose(i)
                    ' The long side mirrors the short one: the stop sits fExitSize ATRs below the
                    ' entry close, and the exit uses the exit-period lowest low.
                    fListExitPrice = sLastExitPrice - (fExitSize * afATR(i))

                ElseIf (bIsInTrade = True) Then
                    sNetProfit = afClose(i) - sLastExitPrice
                    If (afClose(i) < afExitLow(i - 1) Or afClose(i) <= fListExitPrice) Then

                        bIsInTrade = False
                        fLastProfit = sNetProfit
                    End If
                End If
                afIndicator(i) = fLastProfit
            Next
        Else

            ' Only one trade is open at a time, tracked by bIsInTrade. The exit test sits in the
            ' ElseIf, so the entry record itself is never tested for exit.
            For i = lStartRec + lStart To lStartRec + lNumRec - 1

                If (bIsInTrade = False And
                    afClose(i) < afNLowest(i - 1)) Then

                    bIsInTrade = True
                    sLastExitPrice = afClose(i)
                    ' For example, an entry close of 100 with an ATR of 2 and a stop level of 2
                    ' puts the stop at 104.
                    fListExitPrice = sLastExitPrice + (fExitSize * afATR(i))

                ElseIf (bIsInTrade = True) Then
                    ' The short profit is entry minus close. It is refreshed on every open record
                    ' but reaches fLastProfit only at the exit.
                    sNetProfit = sLastExitPrice - afClose(i)
                    ' Continuing the example, a close of 95 against a prior 10-record high of 94
                    ' exits and records a profit of 100 - 95 = 5.
                    If (afClose(i) > afExitHigh(i - 1) Or afClose(i) >= fListExitPrice) Then

                        ' Because the exit happens in the ElseIf, a new entry can be taken no
                        ' earlier than the next record.
                        bIsInTrade = False
                        fLastProfit = sNetProfit
                    End If
                End If
                ' The series steps only on exit records and holds 0 until the first trade closes.
                afIndicator(i) = fLastProfit
            Next
        End If


        Return True

    End Function


End Class
