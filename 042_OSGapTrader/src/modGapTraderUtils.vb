' Helpers that find the day's open and the previous day's close for any record, and mark bars by
' time within the session. Daily data is read from neighbouring records. Other periodicities use
' the daily trade period to turn a bar's date into a session date and look that record up.
Imports EldeLin

Module modGapTraderUtils

	Friend Function PrevClose(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Single
		Dim nPrevRec As Integer
		Dim dtDate As Date
		Dim oTP As INSTradePeriodPC

		' The result is 0 for any index outside the data and for every failed lookup below.
		If nRec < 0 OrElse nRec >= oDP.NumRec Then
			Return 0
		End If

		If oDP.Periodicity = enuPeriodicity.enuPeriodDaily Then
			If nRec < 1 Then Return 0
			Return oDP.Close(nRec - 1)
		Else
			oTP = oDP.TradePeriod(enuPeriodicity.enuPeriodDaily, 1)
			' Takes the trade date before this bar's date and converts it to that day's close
			' time, so the lookup targets the prior session's closing record.
			dtDate = oTP.MakeCloseDate(oTP.PrevTradeDate(oDP.Date(nRec)))
			nPrevRec = oDP.FindRecordByDate(dtDate)
			If nPrevRec < 0 OrElse nPrevRec >= oDP.NumRec Then
				Return 0
			Else
				Return oDP.Close(nPrevRec)
			End If
		End If
	End Function

	Friend Function DailyOpen(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Single
		Dim nPrevRec As Integer
		Dim dtDate As Date
		Dim oTP As INSTradePeriodPC

		If nRec < 0 OrElse nRec >= oDP.NumRec Then
			Return 0
		End If

		If oDP.Periodicity = enuPeriodicity.enuPeriodDaily Then
			Return oDP.Open(nRec)
		Else
			oTP = oDP.TradePeriod(enuPeriodicity.enuPeriodDaily, 1)
			dtDate = oTP.MakeTradeDate(oDP.Date(nRec))
			nPrevRec = oDP.FindRecordByDate(dtDate)
			If nPrevRec < 0 OrElse nPrevRec >= oDP.NumRec Then
				Return 0
			Else
				Return oDP.Open(nPrevRec)
			End If
		End If
	End Function

	''' <summary>
	''' -1 on each bar from the session open plus nHourAfter:nMinutesAfter through the session
	''' close, 0 on the bars before that time.
	''' </summary>
	Friend Function AfterSessionOpen(ByVal oDP As CNSDPBase, ByVal nHourAfter As Integer, ByVal nMinutesAfter As Integer) As Single()
		Dim oTP As INSTradePeriodPC = oDP.TradePeriod(enuPeriodicity.enuPeriodDaily, 1)
		Dim tsAfter As New TimeSpan(nHourAfter, nMinutesAfter, 0)
		Dim adDate() As Date = oDP.ArrDate
		' Every element starts at 0, and both bounds of the test are inclusive. Bars after the
		' session close therefore stay 0 as well.
		Dim afResult(oDP.NumRec - 1) As Single

		For nRec As Integer = 0 To oDP.NumRec - 1
			If adDate(nRec) >= oTP.MakeTradeDate(adDate(nRec)).Add(tsAfter) AndAlso adDate(nRec) <= oTP.MakeCloseDate(adDate(nRec)) Then
				afResult(nRec) = -1
			End If
		Next
		Return afResult
	End Function
End Module
