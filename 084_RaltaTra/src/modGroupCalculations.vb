Option Strict Off
Option Explicit On

Imports EldeLin

''' <summary>
''' Group statistics of a member against its group (correlation, beta, relative strength) over closes aligned by date,
''' and the composite price series of a group built from its members.
''' </summary>
Public Module modGroupCalculations

    ''' <summary>The closes of the dates both series have, oldest first. False when they share none.</summary>
    Public Function GetClose(ByVal atChildBars() As TypeBar, ByVal atParentBars() As TypeBar, ByRef afChildClose() As Single, ByRef afParentClose() As Single) As Boolean
        Dim colParent As New Dictionary(Of Date, Single)
        For Each tBar As TypeBar In atParentBars
            colParent(tBar.dDate) = tBar.tQuote.fClose
        Next
        Dim lstChild As New List(Of Single), lstParent As New List(Of Single)
        For Each tBar As TypeBar In atChildBars
            Dim fParent As Single
            If colParent.TryGetValue(tBar.dDate, fParent) Then
                lstChild.Add(tBar.tQuote.fClose)
                lstParent.Add(fParent)
            End If
        Next
        afChildClose = lstChild.ToArray()
        afParentClose = lstParent.ToArray()
        Return afChildClose.Length > 0
    End Function

    ''' <summary>Returns over nStep bars: close(i) / close(i - nStep) - 1, from bar nStep on.</summary>
    Private Function Returns(ByVal afClose() As Single, ByVal nStep As Integer) As Double()
        nStep = Math.Max(nStep, 1)
        Dim adReturns(Math.Max(afClose.Length - nStep, 0) - 1) As Double
        For i As Integer = nStep To afClose.Length - 1
            adReturns(i - nStep) = If(afClose(i - nStep) <> 0, afClose(i) / afClose(i - nStep) - 1, 0)
        Next
        Return adReturns
    End Function

    ''' <summary>Pearson correlation of the two series over nCount values ending at nEnd (0 when undefined).</summary>
    Private Function Pearson(ByVal adX() As Double, ByVal adY() As Double, ByVal nEnd As Integer, ByVal nCount As Integer) As Double
        Dim dSumX, dSumY, dSumXX, dSumYY, dSumXY As Double
        For i As Integer = nEnd - nCount + 1 To nEnd
            dSumX += adX(i) : dSumY += adY(i)
            dSumXX += adX(i) * adX(i) : dSumYY += adY(i) * adY(i) : dSumXY += adX(i) * adY(i)
        Next
        Dim dCov As Double = dSumXY - dSumX * dSumY / nCount
        Dim dVar As Double = (dSumXX - dSumX * dSumX / nCount) * (dSumYY - dSumY * dSumY / nCount)
        If dVar <= 0 Then Return 0
        Return dCov / Math.Sqrt(dVar)
    End Function

    ''' <summary>
    ''' The correlation of the member's and the group's returns over nSecantPeriods bars, taken over nCorrPeriods
    ''' returns at each bar and smoothed by an exponential average of nEMAPeriods; its last value.
    ''' </summary>
    Public Function Correlation(ByVal afChildClose() As Single, ByVal afParentClose() As Single, ByVal nCorrPeriods As Integer, ByVal nEMAPeriods As Integer, ByVal nSecantPeriods As Integer) As Single
        Dim adChild() As Double = Returns(afChildClose, nSecantPeriods)
        Dim adParent() As Double = Returns(afParentClose, nSecantPeriods)
        If nCorrPeriods < 2 OrElse adChild.Length < nCorrPeriods Then Return 0
        Dim dAlpha As Double = 2.0 / (Math.Max(nEMAPeriods, 1) + 1)
        Dim dEMA As Double = Pearson(adChild, adParent, nCorrPeriods - 1, nCorrPeriods)
        For i As Integer = nCorrPeriods To adChild.Length - 1
            dEMA += dAlpha * (Pearson(adChild, adParent, i, nCorrPeriods) - dEMA)
        Next
        Return CSng(dEMA)
    End Function

    ''' <summary>Beta of the member to its group: covariance of their daily returns over the last nPeriods, over the group's variance.</summary>
    Public Function GroupBeta(ByVal afChildClose() As Single, ByVal afParentClose() As Single, ByVal nPeriods As Integer) As Single
        Dim adChild() As Double = Returns(afChildClose, 1)
        Dim adParent() As Double = Returns(afParentClose, 1)
        Dim nCount As Integer = Math.Min(nPeriods, adChild.Length)
        If nCount < 2 Then Return 0
        Dim nStart As Integer = adChild.Length - nCount
        Dim dMeanX, dMeanY As Double
        For i As Integer = nStart To adChild.Length - 1
            dMeanX += adChild(i) : dMeanY += adParent(i)
        Next
        dMeanX /= nCount : dMeanY /= nCount
        Dim dCov, dVar As Double
        For i As Integer = nStart To adChild.Length - 1
            dCov += (adChild(i) - dMeanX) * (adParent(i) - dMeanY)
            dVar += (adParent(i) - dMeanY) ^ 2
        Next
        If dVar = 0 Then Return 0
        Return CSng(dCov / dVar)
    End Function

    ''' <summary>Relative strength of the member to its group over nPeriods bars: its price change ratio over the group's.</summary>
    Public Function GroupRelativeStrength(ByVal afChildClose() As Single, ByVal afParentClose() As Single, ByVal nPeriods As Integer) As Single
        Dim nLast As Integer = afChildClose.Length - 1
        Dim nFirst As Integer = nLast - nPeriods
        If nPeriods < 1 OrElse nFirst < 0 OrElse afChildClose(nFirst) = 0 OrElse afParentClose(nFirst) = 0 OrElse afParentClose(nLast) = 0 Then Return 0
        Return CSng((afChildClose(nLast) / afChildClose(nFirst)) / (afParentClose(nLast) / afParentClose(nFirst)))
    End Function

    ''' <summary>
    ''' The group's composite bars: on each date any member has, the members' prices weighted by their shares
    ''' outstanding (all equal when none are given) and their summed volume. Returns the number of bars.
    ''' </summary>
    Public Function CalculateGroupComposite(ByVal tGroup As TypeSymbol, ByVal nNumMembers As Integer, ByVal atSymbols() As TypeSymbol, _
                                            ByVal aadDates()() As Date, ByVal aafOpen()() As Single, ByVal aafHigh()() As Single, ByVal aafLow()() As Single, _
                                            ByVal aafClose()() As Single, ByVal aafVolume()() As Single, ByVal aafOpenInt()() As Single, ByVal anNumRec() As Integer, _
                                            ByVal adSharesOut() As Double, ByVal oProgress As Object, ByRef atBars() As TypeBar) As Integer
        Dim colDays As New SortedDictionary(Of Date, Double())
        For m As Integer = 0 To nNumMembers - 1
            Dim dWeight As Double = 1
            If adSharesOut IsNot Nothing AndAlso m < adSharesOut.Length AndAlso adSharesOut(m) > 0 Then dWeight = adSharesOut(m)
            For i As Integer = 0 To anNumRec(m) - 1
                Dim adSum() As Double = Nothing
                If Not colDays.TryGetValue(aadDates(m)(i), adSum) Then
                    adSum = New Double(5) {}
                    colDays(aadDates(m)(i)) = adSum
                End If
                adSum(0) += dWeight * aafOpen(m)(i)
                adSum(1) += dWeight * aafHigh(m)(i)
                adSum(2) += dWeight * aafLow(m)(i)
                adSum(3) += dWeight * aafClose(m)(i)
                adSum(4) += aafVolume(m)(i)
                adSum(5) += dWeight
            Next
        Next
        ReDim atBars(colDays.Count - 1)
        Dim nBar As Integer = 0
        For Each oDay As KeyValuePair(Of Date, Double()) In colDays
            Dim adSum() As Double = oDay.Value
            atBars(nBar).dDate = oDay.Key
            atBars(nBar).tQuote.SetQuote(CSng(adSum(0) / adSum(5)), CSng(adSum(1) / adSum(5)), CSng(adSum(2) / adSum(5)), CSng(adSum(3) / adSum(5)), CSng(adSum(4)))
            nBar += 1
        Next
        Return nBar
    End Function

End Module
