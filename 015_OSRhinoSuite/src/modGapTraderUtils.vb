' Looks up daily prices for any bar, reading daily data directly and mapping intraday bars to
' their trading day through the daily trade period; 0 is returned for any record that cannot be
' found.
Option Explicit On 

Imports EldeLin 

Module modGapTraderUtils

    ' Finds the previous day's close 
    Friend Function PrevClose(ByVal oDP As CNSDPBase, nRec As Integer) As Single
        If (nRec < 0 Or nRec >= oDP.NumRec) Then
            Return 0.0
        End If
        If (oDP.Periodicity = enuPeriodicity.eDaily) Then
            If (nRec < 1) Then
                Return 0.0
            End If
            ' On daily data the previous bar's close is used, so the first bar has none.
            Return oDP.Close(nRec - 1)
        End If
        Dim oTP As INSTradePeriodPC = oDP.TradePeriod(enuPeriodicity.eDaily, 1)
        ' The previous trade date is turned into its close date and looked up as a record; a date
        ' not present gives 0.
        Dim dtPrev As DateTime = oTP.MakeCloseDate(oTP.PrevTradeDate(oDP.Date(nRec)))
        Dim nPrev As Integer = oDP.FindRecordByDate(dtPrev)
        If (nPrev < 0 Or nPrev >= oDP.NumRec) Then
            Return 0.0
        End If
        Return oDP.Close(nPrev)
    End Function

    ' Finds today's daily open 
    Friend Function DailyOpen(ByVal oDP As CNSDPBase, nRec As Integer) As Single
        If (nRec < 0 Or nRec >= oDP.NumRec) Then
            Return 0.0
        End If
        If (oDP.Periodicity = enuPeriodicity.eDaily) Then
            Return oDP.Open(nRec)
        End If
        Dim oTP As INSTradePeriodPC = oDP.TradePeriod(enuPeriodicity.eDaily, 1)
        Dim dtNow As DateTime = oTP.MakeTradeDate(oDP.Date(nRec))
        Dim nNow As Integer = oDP.FindRecordByDate(dtNow)
        If (nNow < 0 Or nNow >= oDP.NumRec) Then
            Return 0.0
        End If
        Return oDP.Open(nNow)
    End Function

End Module 
