Option Strict Off
Option Explicit On

Imports EldeLin

''' <summary>
''' Split and dividend adjustment of price history. A split of ratio R (2 for two-for-one) divides the prices of the bars
''' before its date by R and multiplies their volume by R; a dividend ratio multiplies the prices before its date and
''' leaves the volume. bReverse takes an adjustment back out.
''' </summary>
Public Module modSplitUtils

    Private Sub AdjustQuote(ByRef tQuote As TypeQuote, ByVal fRatio As Single, ByVal bDividend As Boolean, ByVal bReverse As Boolean)
        Dim fPriceFactor As Single
        If bDividend Then
            fPriceFactor = CSng(IIf(bReverse, 1 / fRatio, fRatio))
        Else
            fPriceFactor = CSng(IIf(bReverse, fRatio, 1 / fRatio))
            tQuote.fVolume = CSng(IIf(bReverse, tQuote.fVolume / fRatio, tQuote.fVolume * fRatio))
        End If
        tQuote.fOpen *= fPriceFactor
        tQuote.fHigh *= fPriceFactor
        tQuote.fLow *= fPriceFactor
        tQuote.fClose *= fPriceFactor
    End Sub

    ''' <summary>Adjusts one quote (a correction's bar) by the ratio.</summary>
    Public Sub AdjustForSplit(ByRef tQuote As TypeQuote, ByVal fRatio As Single, ByVal bDividend As Boolean)
        If fRatio <= 0 Then Exit Sub
        AdjustQuote(tQuote, fRatio, bDividend, False)
    End Sub

    ''' <summary>
    ''' Adjusts the bars nStart..nStart+nNumBars-1 dated before dDate. Returns minus the number of bars adjusted (a
    ''' negative value when any was), else 0.
    ''' </summary>
    Public Function AdjustForSplit(ByVal atBars() As TypeBar, ByVal nStart As Integer, ByVal nNumBars As Integer, ByVal dDate As Date, _
                                   ByVal fRatio As Single, Optional ByVal bDividend As Boolean = False, Optional ByVal bReverse As Boolean = False, _
                                   Optional ByVal nType As enuSymbolType = enuSymbolType.enuSymbolTypeStock) As Integer
        Dim nAdjusted As Integer
        If fRatio <= 0 OrElse atBars Is Nothing Then Return 0
        For nIndex As Integer = nStart To Math.Min(nStart + nNumBars, atBars.Length) - 1
            If atBars(nIndex).dDate < dDate Then
                AdjustQuote(atBars(nIndex).tQuote, fRatio, bDividend, bReverse)
                nAdjusted += 1
            End If
        Next
        Return -nAdjusted
    End Function

    ''' <summary>As the bars overload, over parallel arrays.</summary>
    Public Function AdjustForSplit(ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, _
                                   ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nNumRec As Integer, ByVal dDate As Date, _
                                   ByVal fRatio As Single, Optional ByVal bDividend As Boolean = False, Optional ByVal bReverse As Boolean = False) As Integer
        Dim nAdjusted As Integer
        If fRatio <= 0 OrElse adDate Is Nothing Then Return 0
        For nIndex As Integer = 0 To Math.Min(nNumRec, adDate.Length) - 1
            If adDate(nIndex) < dDate Then
                Dim tQuote As TypeQuote
                tQuote.fOpen = afOpen(nIndex) : tQuote.fHigh = afHigh(nIndex) : tQuote.fLow = afLow(nIndex) : tQuote.fClose = afClose(nIndex)
                tQuote.fVolume = afVolume(nIndex)
                AdjustQuote(tQuote, fRatio, bDividend, bReverse)
                afOpen(nIndex) = tQuote.fOpen : afHigh(nIndex) = tQuote.fHigh : afLow(nIndex) = tQuote.fLow : afClose(nIndex) = tQuote.fClose
                afVolume(nIndex) = tQuote.fVolume
                nAdjusted += 1
            End If
        Next
        Return -nAdjusted
    End Function

    ''' <summary>
    ''' Looks for a split between consecutive bars: a close-to-open jump within fTolerance (relative) of a whole ratio
    ''' of 2 or more (a drop for a split; with bReverse a rise, for a reverse split). The first one found gives its date,
    ''' bar index and ratio.
    ''' </summary>
    Public Function ScanForSplit(ByVal atBars() As TypeBar, ByVal bReverse As Boolean, ByRef dSplitDate As Date, _
                                 ByRef nBarIndex As Integer, ByRef fSplitRatio As Single, ByVal fTolerance As Single) As Boolean
        If atBars Is Nothing Then Return False
        For nIndex As Integer = 1 To atBars.Length - 1
            Dim fPrev As Single = atBars(nIndex - 1).tQuote.fClose
            Dim fOpen As Single = atBars(nIndex).tQuote.fOpen
            If fPrev <= 0 OrElse fOpen <= 0 Then Continue For
            Dim fJump As Single = CSng(IIf(bReverse, fOpen / fPrev, fPrev / fOpen))
            Dim fWhole As Single = CSng(Math.Round(fJump))
            If fWhole >= 2 AndAlso Math.Abs(fJump - fWhole) <= fTolerance * fWhole Then
                dSplitDate = atBars(nIndex).dDate
                nBarIndex = nIndex
                fSplitRatio = CSng(IIf(bReverse, 1 / fWhole, fWhole))
                Return True
            End If
        Next
        Return False
    End Function

End Module
