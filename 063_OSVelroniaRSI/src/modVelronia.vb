''' <summary>
''' Builds a composite oscillator from three terms per record, each on a 0 to 100 scale, and
''' averages them. The first term is a base oscillator of the close. The second is the same
''' oscillator applied to a signed streak of up or down closes. The third is a percentile rank of
''' the one-record percentage change. The enuVelroniaIndicator value picks the base oscillator,
''' which is used for both the first and second terms. Results land in afVelronia, with one slot per
''' record.
''' </summary>
Module modVelronia
    Friend Enum enuVelroniaIndicator
        enuRSI = 0
        enuStochastics
        enuWilliams
    End Enum

    ''' <summary>
    ''' Averages three terms into afVelronia, one value per record. Returns False as soon as an
    ''' indicator call fails.
    ''' </summary>
    Friend Function CalculateVelronia(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal nPeriods As Integer, ByVal nLongPeriods As Integer, _
                                     ByVal nStreakPeriods As Integer, ByVal nPercentilePeriods As Integer, ByVal nVelroniaType As enuVelroniaIndicator, _
                                     ByRef oPlot As EldeLin.CSystemPlotExBase, ByRef afVelronia() As Single) As Boolean

        Dim afClose() As Single = oDP.ArrClose
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim afChgBase() As Single
        Dim afTmpRSIOverShortStreakSer() As Single
        Dim afTmpPercRSI() As Single
        Dim afStochastic() As Single
        Dim afStreak() As Single

        Dim alVol As Single() = oDP.ArrVolume
        ' ReDim without Preserve gives fresh zero-filled arrays, so every unwritten slot reads 0
        ' and afVelronia is replaced rather than reused.
        ReDim afStochastic(oDP.NumRec - 1)
        ReDim afStreak(oDP.NumRec - 1)
        ReDim afTmpRSIOverShortStreakSer(oDP.NumRec - 1)
        ReDim afChgBase(oDP.NumRec - 1)
        ReDim afTmpPercRSI(oDP.NumRec - 1)
        ReDim afVelronia(oDP.NumRec - 1)

        ' First term: base oscillator of the close over nPeriods; only the stochastic branch uses
        ' nLongPeriods.
        Select Case nVelroniaType
            Case enuVelroniaIndicator.enuRSI
                If Not oIndicators.indRelStrengthIndex(0, oDP.NumRec, afClose, nPeriods, afStochastic) Then Return False
            Case enuVelroniaIndicator.enuStochastics
                If Not oIndicators.indStochastic(0, oDP.NumRec, afHigh, afLow, afClose, nPeriods, nLongPeriods, 1, afStochastic, Nothing) Then Return False
            Case enuVelroniaIndicator.enuWilliams
                If Not oIndicators.indWillR(0, oDP.NumRec, afHigh, afLow, afClose, nPeriods, afStochastic) Then Return False
        End Select

        ' Fills afChgBase with the fractional change from the previous close, left 0 when that
        ' close is 0. Fills afStreak with a signed run length: positive for consecutive rises,
        ' negative for falls, 0 on an unchanged close. Closes 10, 11, 12, 11, 11 give streaks 0,
        ' 1, 2, -1, 0.
        For zc = 1 To oDP.NumRec - 1   '' 1st record can't be calculated
            If afClose(zc - 1) <> 0 Then
                afChgBase(zc) = (afClose(zc) - afClose(zc - 1)) / afClose(zc - 1)
            End If
            ' A rise extends a positive streak, while a fall restarts it at -1.
            If afStreak(zc - 1) > 0 Then
                If afClose(zc) > afClose(zc - 1) Then
                    afStreak(zc) = afStreak(zc - 1) + 1
                ElseIf afClose(zc) < afClose(zc - 1) Then
                    afStreak(zc) = -1
                Else
                    afStreak(zc) = 0
                End If
            ElseIf afStreak(zc - 1) < 0 Then
                ' A fall extends a negative streak, while a rise restarts it at 1.
                If afClose(zc) < afClose(zc - 1) Then
                    afStreak(zc) = afStreak(zc - 1) - 1
                ElseIf afClose(zc) > afClose(zc - 1) Then
                    afStreak(zc) = 1
                Else
                    afStreak(zc) = 0
                End If
            Else
                If afClose(zc) > afClose(zc - 1) Then
                    afStreak(zc) = 1
                ElseIf afClose(zc) < afClose(zc - 1) Then
                    afStreak(zc) = -1
                Else
                    afStreak(zc) = 0
                End If
            End If
        Next
        ' Second term: the same oscillator over the streak series, which is passed as high, low
        ' and close because it is a single series.
        Select Case nVelroniaType
            Case enuVelroniaIndicator.enuRSI
                If Not oIndicators.indRelStrengthIndex(0, oDP.NumRec, afStreak, nStreakPeriods, afTmpRSIOverShortStreakSer) Then Return False
            Case enuVelroniaIndicator.enuStochastics
                If Not oIndicators.indStochastic(0, oDP.NumRec, afStreak, afStreak, afStreak, nStreakPeriods, nLongPeriods, 1, afTmpRSIOverShortStreakSer, Nothing) Then Return False
            Case enuVelroniaIndicator.enuWilliams
                If Not oIndicators.indWillR(0, oDP.NumRec, afStreak, afStreak, afStreak, nStreakPeriods, afTmpRSIOverShortStreakSer) Then Return False
        End Select

        ' Records below nPercentilePeriods keep afVelronia at 0.
        For zc = nPercentilePeriods To oDP.NumRec - 1
            Dim nSum As Integer = 0
            ' Counts how many of the prior nPercentilePeriods changes are strictly below the
            ' current change. With a window of 4, changes 0.01, -0.02, 0.03, 0 and a current
            ' change of 0.015, three are lower.
            For zr = Math.Max(0, zc - nPercentilePeriods) To zc - 1
                If afChgBase(zr) < afChgBase(zc) Then nSum += 1
            Next
            ' The / operator divides in floating point even on an Integer nSum, so 3 / 4 * 100
            ' gives 75, not 0.
            afTmpPercRSI(zc) = nSum / nPercentilePeriods * 100
            If nVelroniaType = enuVelroniaIndicator.enuWilliams Then
                ' Williams %R runs from -100 to 0, so 100 is added to both Williams terms to match
                ' the 0 to 100 percentile scale before averaging.
                afVelronia(zc) = (afStochastic(zc) + 100 + (afTmpRSIOverShortStreakSer(zc) + 100) + afTmpPercRSI(zc)) / 3
            Else
                afVelronia(zc) = (afStochastic(zc) + afTmpRSIOverShortStreakSer(zc) + afTmpPercRSI(zc)) / 3
            End If
        Next

        Return True
    End Function

End Module
