Imports EldeLin

''' <summary>
''' Session searches on intraday bars for sysCamBounce and indTimeAxis: a session is one trading
''' day of the bars' trade period. mnPrevOpenBar is shared state: callers reset it to -1 before a
''' pass and set it to each session's open as they advance, and GetRange reads the previous
''' session from it.
''' </summary>
Module SessionInfo

    Public mnPrevOpenBar As Integer = -1

    ''' <summary>
    ''' First bar of the session after the one holding nStartRec, or 0 when there is none (callers
    ''' read 0 as "no later session"). A start at or past the end returns the last index, and fewer
    ''' than two bars give 0.
    ''' </summary>
    Public Function FindSessionOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dOpen As Date
        Dim nPos As Integer

        If oDP.NumRec <= 1 Then Return 0
        If nStartRec < 0 Then nStartRec = 0
        If nStartRec >= oDP.NumRec Then Return oDP.NumRec - 1

        ' The session's close, then the first trading time after it.
        dOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(oDP.Date(nStartRec))
        dOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dOpen)
        nPos = oDP.FindRecordByDate(dOpen)
        If nPos < 0 OrElse oDP.Date(nPos) < dOpen Then
            ' Time after close so move to next bar; past the last bar there is no later session.
            If nPos = oDP.NumRec - 1 Then
                nPos = 0
            Else
                nPos = nPos + 1
            End If
        End If

        Return nPos
    End Function

    ''' <summary>
    ''' First bar of the session holding nStartRec. A start at or below 0, or fewer than two bars,
    ''' gives 0, and a start past the end is clamped to the last bar.
    ''' </summary>
    Public Function FindLastOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dOpen As Date
        Dim nPos As Integer

        If oDP.NumRec <= 1 Then Return 0
        If nStartRec <= 0 Then Return 0
        If nStartRec >= oDP.NumRec Then nStartRec = oDP.NumRec - 1

        dOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(oDP.Date(nStartRec))
        nPos = oDP.FindRecordByDate(dOpen)
        If nPos < 0 OrElse dOpen > oDP.Date(nPos) Then
            ' Time after close so move to next bar
            nPos = nPos + 1
        End If

        Return nPos
    End Function

    ''' <summary>
    ''' Last bar of the session that opens at nOpenBar: one bar before the next session opens, or
    ''' the last bar when there is no later session.
    ''' </summary>
    Public Function FindSessionEnd(ByVal oDP As CNSDPBase, ByVal nOpenBar As Integer) As Integer
        Dim nNextRec As Integer

        nNextRec = FindSessionOpen(oDP, nOpenBar)
        If nNextRec = 0 Then
            Return oDP.NumRec - 1
        Else
            Return nNextRec - 1
        End If
    End Function

    ''' <summary>
    ''' Close, highest high and lowest low of the previous session: bars mnPrevOpenBar through
    ''' nOpenBar - 1. False when there is no previous session.
    ''' </summary>
    Public Function GetRange(ByVal oDP As CNSDPBase, ByVal nOpenBar As Integer, _
                             ByRef fClose As Single, ByRef fHigh As Single, ByRef fLow As Single) As Boolean
        Dim nBar As Integer

        nOpenBar = nOpenBar - 1
        If nOpenBar < 0 Then Return False
        ' We dont have previous session data, so can't calculate.
        If mnPrevOpenBar < 0 OrElse mnPrevOpenBar > nOpenBar Then Return False

        fClose = oDP.Close(nOpenBar)
        fHigh = oDP.High(mnPrevOpenBar)
        fLow = oDP.Low(mnPrevOpenBar)
        For nBar = mnPrevOpenBar + 1 To nOpenBar
            fHigh = Math.Max(fHigh, oDP.High(nBar))
            fLow = Math.Min(fLow, oDP.Low(nBar))
        Next

        Return True
    End Function

End Module
