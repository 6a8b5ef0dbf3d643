''' <summary>
''' Shared helpers that margin a set of legs, value them from entry, bid/ask, last or theoretical
''' prices, and search for the underlier price giving a target value. Public members log errors
''' passed by the native-exception filter and then return their result as it stands, which is 0 when
''' it was not yet assigned.
''' </summary>
Public Class CTradeStats

	''' <summary>
	''' Margins the current holdings. Each leg is priced at its last price and sized by its
	''' closeable quantity. No manager, or no positions, gives 0.
	''' </summary>
	Public Shared Function Margin(ByVal oPositionMgr As EldeLin.IPositionManager, ByVal fStocksLeverage As Single, ByVal fUnderlyerPrice As Single) As Double

		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' NOTE: AT ENTRY THE TRADE ONLY EXISTS AT THE INTERFACE LEVEL
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


		Dim sSymbolOption As String

		Const sPROCEDURE As String = "Margin"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			If oPositionMgr Is Nothing OrElse oPositionMgr.NumPositions = 0 Then
				Margin = 0
				Exit Function
			End If

			'https://host.trade-on-demand.com/mgnreq.php
			'https://host.trade-on-demand.com/figmgn.php

			'Set all the fields needed by the function
			Dim colPositions As New List(Of EldeLin.CPositionInfo)
			For Each oPosition In oPositionMgr.Positions

				Dim oPosInfo As New EldeLin.CPositionInfo(Nothing, True)

				oPosInfo.Symbol = oPosition.Symbol
				oPosInfo.Country = oPosition.Country
				oPosInfo.Exchange = oPosition.Exchange
				oPosInfo.SymbolType = oPosition.SymbolType

				oPosInfo.EntryPrice = CSng(oPosition.LastPrice)
				oPosInfo.Quantity = oPosition.CloseableQuantity

				If oPosInfo.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then

					Dim oOption As EldeLin.IOption = New EldeLin.COption

					ParseOptionSymbol(oPosInfo.Symbol, oOption.Call, sSymbolOption, oOption.ExpirationDate, oOption.StrikePrice)

					oPosInfo.Contract = oOption

					' EntryPrice of an option leg is the option's own price, so the underlier
					' price comes from fUnderlyerPrice. Other legs use their own last price as the
					' underlier price.
					oPosInfo.StockPriceAtEntry = fUnderlyerPrice

				Else

					oPosInfo.Contract = Nothing
					' Only non-option legs carry a per-contract margin, and MarginEx1 reads it
					' just for futures-type symbols.
					oPosInfo.Margin = oPosition.Margin
					oPosInfo.StockPriceAtEntry = oPosition.LastPrice

				End If

				colPositions.Add(oPosInfo)

				oPosInfo = Nothing
				oPosition = Nothing

			Next

			Margin = Margin(colPositions, fStocksLeverage)

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	Public Shared Function Margin(ByVal aoEquityOrders() As EldeLin.CEquityOrder, ByVal fStocksLeverage As Single) As Double

		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' NOTE: AT ENTRY THE TRADE ONLY EXISTS AT THE INTERFACE LEVEL
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

		Dim sSymbolOption As String

		Const sPROCEDURE As String = "Margin"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			If aoEquityOrders Is Nothing OrElse aoEquityOrders.Length = 0 Then
				Margin = 0
				Exit Function
			End If

			'https://host.trade-on-demand.com/mgnreq.php
			'https://host.trade-on-demand.com/figmgn.php

			'Set all the fields needed by the function
			Dim colPositions As New List(Of EldeLin.CPositionInfo)
			For nLoop As Integer = 0 To aoEquityOrders.Length - 1
				Dim oOrder As EldeLin.CEquityOrder = aoEquityOrders(nLoop)

				Dim oPosInfo As New EldeLin.CPositionInfo(Nothing, True)

				' When the order trades on another instrument, that instrument's symbol, country,
				' exchange and type describe the leg.
				If oOrder.oTradeOnSymbolX Is Nothing Then
					oPosInfo.Symbol = oOrder.sSymbol
					oPosInfo.Country = oOrder.sCountry
					oPosInfo.Exchange = oOrder.sExchange
					oPosInfo.SymbolType = oOrder.nSymbolType
				Else
					oPosInfo.Symbol = oOrder.oTradeOnSymbolX.sSymbol
					oPosInfo.Country = oOrder.oTradeOnSymbolX.sCountry
					oPosInfo.Exchange = oOrder.oTradeOnSymbolX.sExchange
					oPosInfo.SymbolType = oOrder.oTradeOnSymbolX.nSymbolType
				End If

				' A zero margin price means none was set, so the current price is used.
				If oOrder.fMarginPrice <> 0 Then
					oPosInfo.EntryPrice = oOrder.fMarginPrice
				Else
					oPosInfo.EntryPrice = oOrder.fCurrentPrice
				End If

				oPosInfo.Quantity = oOrder.fQuantity

				If oPosInfo.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then

					Dim oOption As EldeLin.IOption = New EldeLin.COption

					ParseOptionSymbol(oPosInfo.Symbol, oOption.Call, sSymbolOption, oOption.ExpirationDate, oOption.StrikePrice)

					oPosInfo.Contract = oOption

					oPosInfo.StockPriceAtEntry = oOrder.fUnderlyerPrice

				Else

					oPosInfo.Contract = Nothing
					oPosInfo.Margin = oOrder.dMargin
					oPosInfo.StockPriceAtEntry = oOrder.fCurrentPrice

				End If

				colPositions.Add(oPosInfo)

				oPosInfo = Nothing
				oOrder = Nothing
			Next

			Margin = Margin(colPositions, fStocksLeverage)

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	''' <summary>
	''' Margins a trade plan. Only rows with nStep = 0 become legs.
	''' </summary>
	Public Shared Function Margin(ByVal aoOrderTradePlan() As EldeLin.COrderTradePlan, ByVal fStocksLeverage As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Double

		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' NOTE: AT ENTRY THE TRADE ONLY EXISTS AT THE INTERFACE LEVEL
		'       ONLY THE FIRST LEG IN THE TRADE PLAN SHOULD BE CONSIDERED
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

		Dim sSymbolOption As String

		Const sPROCEDURE As String = "Margin"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then
				Margin = 0
				Exit Function
			End If

			'https://host.trade-on-demand.com/mgnreq.php
			'https://host.trade-on-demand.com/figmgn.php

			Dim nFirstStepCount As Integer
			For nLoop As Integer = 0 To aoOrderTradePlan.Length - 1

				If aoOrderTradePlan(nLoop).nStep = 0 Then nFirstStepCount += 1

			Next

			'Set all the fields needed by the function
			Dim colPositions As New List(Of EldeLin.CPositionInfo)
			nFirstStepCount = 0
			For nLoop As Integer = 0 To aoOrderTradePlan.Length - 1
				Dim oOrderTradePlan As EldeLin.COrderTradePlan = aoOrderTradePlan(nLoop)

				If oOrderTradePlan.nStep = 0 Then

					Dim oPosInfo As New EldeLin.CPositionInfo(Nothing, True)

					oPosInfo.EntryPrice = oOrderTradePlan.fPrice
					oPosInfo.Quantity = oOrderTradePlan.fQuantity

					' Without oTradeOnSymbolX, the symbol, country and exchange come from the
					' arguments. The plan row then supplies the type, the margin and, as
					' StockPriceAtEntry, its own price.
					If Not oOrderTradePlan.oTradeOnSymbolX Is Nothing Then
						oPosInfo.Symbol = oOrderTradePlan.oTradeOnSymbolX.sSymbol
						oPosInfo.Country = oOrderTradePlan.oTradeOnSymbolX.sCountry
						oPosInfo.Exchange = oOrderTradePlan.oTradeOnSymbolX.sExchange
						oPosInfo.SymbolType = oOrderTradePlan.oTradeOnSymbolX.nSymbolType

						oPosInfo.Margin = oOrderTradePlan.oTradeOnSymbolX.dblMargin
						oPosInfo.StockPriceAtEntry = oOrderTradePlan.fUnderlyerPrice
					Else
						oPosInfo.Symbol = sSymbol
						oPosInfo.Country = sCountry
						oPosInfo.Exchange = sExchange
						oPosInfo.SymbolType = oOrderTradePlan.nSymbolType

						oPosInfo.Margin = oOrderTradePlan.dMargin
						oPosInfo.StockPriceAtEntry = oOrderTradePlan.fPrice
					End If

					If oPosInfo.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then

						Dim oOption As EldeLin.IOption = New EldeLin.COption

						ParseOptionSymbol(oPosInfo.Symbol, oOption.Call, sSymbolOption, oOption.ExpirationDate, oOption.StrikePrice)

						oPosInfo.Contract = oOption

					Else

						oPosInfo.Contract = Nothing

					End If

					colPositions.Add(oPosInfo)
					nFirstStepCount += 1
				End If

				oOrderTradePlan = Nothing
			Next

			Margin = Margin(colPositions, fStocksLeverage)

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	''' <summary>
	''' Core margin routine. Every leg is first margined alone. Then every group of 2, 3 and 4 legs
	''' is margined as a strategy, with the rest as one more unit, and the lowest positive total is
	''' kept. With 10 legs this is 45 + 120 + 210 = 375 splits.
	''' </summary>
	Public Shared Function Margin(ByVal colPositionsSrc As List(Of EldeLin.CPositionInfo), ByVal fStocksLeverage As Single) As Double

		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' NOTE: AT ENTRY THE TRADE ONLY EXISTS AT THE INTERFACE LEVEL
		'       AT EXIT REPRESENTED BY HistTrade RECORD
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

		Const sPROCEDURE As String = "Margin"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			Dim colPositions, colPositionsEx As List(Of EldeLin.CPositionInfo)
			Dim dCurrentMargin, dSpreadMargin2, dSpreadMargin3 As Double
			' fMaxPos ends up holding the smallest absolute quantity among all legs, not the
			' largest. FlattenPositions splits legs into pieces of that size.
			Dim fMaxPos As Single
			Dim bNonStandardSuffix As Boolean

			' Baseline: the sum of every leg margined alone, which any grouping must beat. An
			' empty list gives 0, and a Nothing list is not checked.
			For nLoop As Integer = 0 To colPositionsSrc.Count - 1
				If nLoop = 0 OrElse Math.Abs(colPositionsSrc(nLoop).Quantity) < fMaxPos Then
					fMaxPos = Math.Abs(colPositionsSrc(nLoop).Quantity)
				End If
				colPositionsEx = New List(Of EldeLin.CPositionInfo)
				colPositionsEx.Add(colPositionsSrc(nLoop))
				If MarginEx(colPositionsEx, fStocksLeverage, dSpreadMargin2) Then dCurrentMargin += dSpreadMargin2
			Next

			If colPositionsSrc.Count >= 2 Then
				For nLoop1 As Integer = 0 To colPositionsSrc.Count - 1
					' Splitting is triggered only by an option leg whose size differs from the
					' smallest size. MarginEx2 to MarginEx4 compare quantities for equality, so
					' legs of unequal size would never match a spread. Example: long 200 calls and
					' short 100 calls become two long 100 legs and one short 100 leg.
					bNonStandardSuffix = bNonStandardSuffix OrElse _
						(Not colPositionsSrc(nLoop1).Contract Is Nothing AndAlso Math.Abs(colPositionsSrc(nLoop1).Quantity) <> fMaxPos)
				Next
				' FlattenPositions assigns a new list, but colPositionsSrc is ByVal here, so the
				' caller's variable still refers to its own list. The baseline above was summed
				' from the unsplit legs. The pair, triple and quadruple searches below, and their
				' Count tests, run on the split list.
				If bNonStandardSuffix Then FlattenPositions(colPositionsSrc, fMaxPos)
				For nLoop1 As Integer = 0 To colPositionsSrc.Count - 1
					For nLoop2 As Integer = nLoop1 + 1 To colPositionsSrc.Count - 1
						' Each pair is margined as one group, and the rest of the portfolio as
						' another. MarginEx accepts the rest only when it is empty, a single leg,
						' or a recognised two- to four-leg strategy. With more than four legs left
						' over, the split is skipped.
						colPositionsEx = New List(Of EldeLin.CPositionInfo)		'This will contain the trade
						colPositions = New List(Of EldeLin.CPositionInfo)		'This will contain the rest of the portfolio
						colPositionsEx.Add(colPositionsSrc(nLoop1))
						colPositionsEx.Add(colPositionsSrc(nLoop2))
						For nLoop As Integer = 0 To colPositionsSrc.Count - 1
							If nLoop <> nLoop1 AndAlso nLoop <> nLoop2 Then colPositions.Add(colPositionsSrc(nLoop))
						Next
						' A grouping whose total is zero or negative, such as one netting to a
						' credit, is never taken, even though it is lower.
						If MarginEx(colPositionsEx, fStocksLeverage, dSpreadMargin2) AndAlso _
							MarginEx(colPositions, fStocksLeverage, dSpreadMargin3) AndAlso _
							(dSpreadMargin2 + dSpreadMargin3 < dCurrentMargin) AndAlso (dSpreadMargin2 + dSpreadMargin3 > 0) Then
							dCurrentMargin = dSpreadMargin2 + dSpreadMargin3
						End If
					Next
				Next
			End If
			' Same search over triples. A triple can only win when at most four legs remain, so
			' lists of up to seven legs.
			If colPositionsSrc.Count >= 3 Then
				For nLoop1 As Integer = 0 To colPositionsSrc.Count - 1
					For nLoop2 As Integer = nLoop1 + 1 To colPositionsSrc.Count - 1
						For nLoop3 As Integer = nLoop2 + 1 To colPositionsSrc.Count - 1
							colPositionsEx = New List(Of EldeLin.CPositionInfo)		'This will contain the trade
							colPositions = New List(Of EldeLin.CPositionInfo)		'This will contain the rest of the portfolio
							colPositionsEx.Add(colPositionsSrc(nLoop1))
							colPositionsEx.Add(colPositionsSrc(nLoop2))
							colPositionsEx.Add(colPositionsSrc(nLoop3))
							For nLoop As Integer = 0 To colPositionsSrc.Count - 1
								If nLoop <> nLoop1 AndAlso nLoop <> nLoop2 AndAlso nLoop <> nLoop3 Then colPositions.Add(colPositionsSrc(nLoop))
							Next
							If MarginEx(colPositionsEx, fStocksLeverage, dSpreadMargin2) AndAlso _
								MarginEx(colPositions, fStocksLeverage, dSpreadMargin3) AndAlso _
								(dSpreadMargin2 + dSpreadMargin3 < dCurrentMargin) AndAlso (dSpreadMargin2 + dSpreadMargin3 > 0) Then
								dCurrentMargin = dSpreadMargin2 + dSpreadMargin3
							End If
						Next
					Next
				Next
			End If
			' Same search over quadruples, which can only win on lists of up to eight legs.
			If colPositionsSrc.Count >= 4 Then
				For nLoop1 As Integer = 0 To colPositionsSrc.Count - 1
					For nLoop2 As Integer = nLoop1 + 1 To colPositionsSrc.Count - 1
						For nLoop3 As Integer = nLoop2 + 1 To colPositionsSrc.Count - 1
							For nLoop4 As Integer = nLoop3 + 1 To colPositionsSrc.Count - 1
								colPositionsEx = New List(Of EldeLin.CPositionInfo)		'This will contain the trade
								colPositions = New List(Of EldeLin.CPositionInfo)		'This will contain the rest of the portfolio
								colPositionsEx.Add(colPositionsSrc(nLoop1))
								colPositionsEx.Add(colPositionsSrc(nLoop2))
								colPositionsEx.Add(colPositionsSrc(nLoop3))
								colPositionsEx.Add(colPositionsSrc(nLoop4))
								For nLoop As Integer = 0 To colPositionsSrc.Count - 1
									If nLoop <> nLoop1 AndAlso nLoop <> nLoop2 AndAlso nLoop <> nLoop3 AndAlso nLoop <> nLoop4 Then colPositions.Add(colPositionsSrc(nLoop))
								Next
								If MarginEx(colPositionsEx, fStocksLeverage, dSpreadMargin2) AndAlso _
									MarginEx(colPositions, fStocksLeverage, dSpreadMargin3) AndAlso _
									(dSpreadMargin2 + dSpreadMargin3 < dCurrentMargin) AndAlso (dSpreadMargin2 + dSpreadMargin3 > 0) Then
									dCurrentMargin = dSpreadMargin2 + dSpreadMargin3
								End If
							Next
						Next
					Next
				Next
			End If

			Margin = dCurrentMargin

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	''' <summary>
	''' Groups larger than four legs are never recognised. An empty group is recognised with 0
	''' margin, so a split that uses every leg can still win.
	''' </summary>
	Private Shared Function MarginEx(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean

		dMargin = 0

		Select Case colPositions.Count
			Case 0
				Return True
			Case 1
				Return MarginEx1(colPositions, fStockLeverage, dMargin)
			Case 2
				Return MarginEx2(colPositions, fStockLeverage, dMargin)
			Case 3
				Return MarginEx3(colPositions, fStockLeverage, dMargin)
			Case 4
				Return MarginEx4(colPositions, fStockLeverage, dMargin)
			Case Else
				Return False
		End Select

	End Function

	''' <summary>
	''' Margin of one leg: a per-unit amount times the absolute quantity, so short and long legs of
	''' the same size give the same base.
	''' </summary>
	Private Shared Function MarginEx1(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean

		Dim oPosition As EldeLin.CPositionInfo = colPositions(0)
		Dim dMarginPerContract, dStockObProtection, dObOptValue, dOption10Protection As Double

		Select Case oPosition.SymbolType
			Case EldeLin.enuSymbolType.enuSymbolTypeStock, EldeLin.enuSymbolType.enuSymbolTypeForex, EldeLin.enuSymbolType.enuSymbolTypeCommodity, _
				EldeLin.enuSymbolType.enuSymbolTypeIndex, EldeLin.enuSymbolType.enuSymbolTypeFund, EldeLin.enuSymbolType.enuSymbolTypeStock, EldeLin.enuSymbolType.enuSymbolTypeComposite
				' Cash-style symbols need their price divided by the leverage. Example: price 50
				' with leverage 2 is 25 per share, so 2500 for 100 shares. A leverage of 0 gives
				' Infinity, not an exception.
				dMarginPerContract = oPosition.EntryPrice / fStockLeverage
			Case EldeLin.enuSymbolType.enuSymbolTypeFuture, EldeLin.enuSymbolType.enuSymbolTypeFuture, EldeLin.enuSymbolType.enuSymbolTypeFuture, _
				EldeLin.enuSymbolType.enuSymbolTypeFuture, EldeLin.enuSymbolType.enuSymbolTypeFutureSpread
				' Futures-type symbols use the stored per-contract margin, not the price.
				dMarginPerContract = oPosition.Margin
			Case EldeLin.enuSymbolType.enuSymbolTypeOption, EldeLin.enuSymbolType.enuSymbolTypeOption
				' Long options and warrants need only their premium. A zero quantity counts as
				' long and margins to 0.
				If oPosition.Quantity >= 0 Then
					'https://host.trade-on-demand.com/mgnreq.php
					dMarginPerContract = oPosition.EntryPrice
				Else
					'https://host.trade-on-demand.com/figmgn.php
					dStockObProtection = Math.Max(0, TIIf(oPosition.Contract.Call, 1, -1) * (oPosition.Contract.StrikePrice - oPosition.StockPriceAtEntry))
					' Short options need the premium plus the greater of two amounts. One is 20%
					' of the underlier less the out-of-the-money amount. The other is 10% of the
					' underlier for a call, or of the strike for a put. Example: a short call at
					' strike 105 with the underlier at 100 and premium 2 is 5 out of the money. 20
					' - 5 = 15 beats 10, so 17 per unit, and 100 short units need 1700.
					dObOptValue = 0.2 * oPosition.StockPriceAtEntry - dStockObProtection
					dOption10Protection = 0.1 * If(oPosition.Contract.Call, oPosition.StockPriceAtEntry, oPosition.Contract.StrikePrice)
					dMarginPerContract = oPosition.EntryPrice + Math.Max(dObOptValue, dOption10Protection)
				End If
			Case Else
				dMarginPerContract = oPosition.EntryPrice
		End Select

		dMargin = Math.Abs(oPosition.Quantity) * dMarginPerContract

		oPosition = Nothing

		Return True

	End Function

	''' <summary>
	''' Margin of two legs of equal absolute size, or False. Stock-with-option forms are tried
	''' first, then two-option verticals, then a pair of short puts.
	''' </summary>
	Private Shared Function MarginEx2(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean

		Dim oOption, oPosition As EldeLin.CPositionInfo
		Dim fSpreadUnitStrikeDiff As Single
		Dim dStockObProtection As Double
		Dim dSpreadMargin1, dSpreadMargin2 As Double
		Dim oLongPosition, oShortPosition As EldeLin.CPositionInfo

		dMargin = 0

		If Math.Abs(colPositions(0).Quantity) <> Math.Abs(colPositions(1).Quantity) Then Return False

		' Only one option with one non-option leg fills oPosition and oOption. Otherwise both stay
		' Nothing and the stock-with-option forms are skipped.
		If colPositions(0).SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeOption AndAlso colPositions(1).SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then
			oPosition = colPositions(0)
			oOption = colPositions(1)
		ElseIf colPositions(1).SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeOption AndAlso colPositions(0).SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then
			oPosition = colPositions(1)
			oOption = colPositions(0)
		End If

		'ELSE: LEAVE UNDEFINED OPTION VALUES
		If Not oPosition Is Nothing AndAlso Not oOption Is Nothing Then
			'Define short/long by spread below

			If oPosition.Symbol <> oOption.Contract.UnderlyingSymbol Then
				Return False
			ElseIf (oPosition.Quantity > 0 AndAlso oOption.Contract.Call AndAlso oOption.Quantity < 0) OrElse _
					(oPosition.Quantity < 0 AndAlso Not oOption.Contract.Call AndAlso oOption.Quantity < 0) Then
				'https://host.trade-on-demand.com/mgnreq.php
				dStockObProtection = Math.Max(0, TIIf(oOption.Contract.Call, 1, -1) * (oOption.Contract.StrikePrice - oOption.StockPriceAtEntry))
				' Long stock with a short call, or short stock with a short put: stock margin plus
				' the option's out-of-the-money amount per unit. Example: 100 shares at 50 with
				' leverage 2 is 2500. A short 55 call with the underlier at 50 adds 500, for 3000.
				MarginEx1(New List(Of EldeLin.CPositionInfo) From {oPosition}, fStockLeverage, dMargin)
				dMargin += Math.Abs(oOption.Quantity) * dStockObProtection
				Return True
			ElseIf (oPosition.Quantity > 0 AndAlso Not oOption.Contract.Call AndAlso oOption.Quantity > 0) OrElse _
					(oPosition.Quantity < 0 AndAlso oOption.Contract.Call AndAlso oOption.Quantity > 0) Then
				'https://host.trade-on-demand.com/figmgn.php
				MarginEx1(New List(Of EldeLin.CPositionInfo) From {oPosition}, fStockLeverage, dMargin)
				' Long stock with a long put, or short stock with a long call: stock margin plus
				' the premium paid. The option quantity is positive in both, so this term is not
				' negative.
				dMargin += oOption.Quantity * oOption.EntryPrice
				Return True
			End If
		End If

		' From here on, only two option legs on the same underlier can still match.
		If colPositions(0).SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeOption OrElse colPositions(1).SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeOption Then Return False

		If colPositions(0).Contract.UnderlyingSymbol <> colPositions(1).Contract.UnderlyingSymbol Then Return False

		If colPositions(0).Contract.Call AndAlso colPositions(1).Contract.Call Then
			If (colPositions(0).Quantity > 0 AndAlso colPositions(1).Quantity < 0) OrElse (colPositions(0).Quantity < 0 AndAlso colPositions(1).Quantity > 0) Then
				If colPositions(0).Quantity > 0 Then
					oLongPosition = colPositions(0)
					oShortPosition = colPositions(1)
				Else
					oLongPosition = colPositions(1)
					oShortPosition = colPositions(0)
				End If
				' A vertical is recognised only when the long leg expires on or after the short
				' one. Otherwise a call pair falls through and returns False.
				If oLongPosition.Contract.ExpirationDate >= oShortPosition.Contract.ExpirationDate Then
					'https://host.trade-on-demand.com/mgnreq.php
					's = MAX(X - Y,0)
					'where:
					's = the protected value for the option spread
					'X = the higher of the short and long strike price
					'Y = the lower of the short and long strike price
					fSpreadUnitStrikeDiff = Math.Max(oLongPosition.Contract.StrikePrice - oShortPosition.Contract.StrikePrice, 0)
					' Strike difference times size plus the net premium; the short quantity is
					' negative, so its premium is subtracted. Example: long 100 of the 55 call at
					' 1 and short 100 of the 50 call at 3 gives 500 + 100 - 300 = 300. If the long
					' strike is lower, the difference is 0 and only the net debit remains.
					dMargin = oLongPosition.Quantity * fSpreadUnitStrikeDiff + oLongPosition.Quantity * oLongPosition.EntryPrice + oShortPosition.Quantity * oShortPosition.EntryPrice
					Return True
				End If
			End If
		ElseIf Not colPositions(0).Contract.Call AndAlso Not colPositions(1).Contract.Call Then
			If (colPositions(0).Quantity > 0 AndAlso colPositions(1).Quantity < 0) OrElse (colPositions(0).Quantity < 0 AndAlso colPositions(1).Quantity > 0) Then
				If colPositions(0).Quantity > 0 Then
					oLongPosition = colPositions(0)
					oShortPosition = colPositions(1)
				Else
					oLongPosition = colPositions(1)
					oShortPosition = colPositions(0)
				End If
				If oLongPosition.Contract.ExpirationDate >= oShortPosition.Contract.ExpirationDate Then
					'https://host.trade-on-demand.com/mgnreq.php
					's = MAX(X - Y,0)
					'where:
					's = the protected value for the option spread
					'X = the higher of the short and long strike price
					'Y = the lower of the short and long strike price
					fSpreadUnitStrikeDiff = Math.Max(oShortPosition.Contract.StrikePrice - oLongPosition.Contract.StrikePrice, 0)
					' Example: long 100 of the 45 put at 1 and short 100 of the 50 put at 3 gives
					' 500 + 100 - 300 = 300.
					dMargin = oLongPosition.Quantity * fSpreadUnitStrikeDiff + oLongPosition.Quantity * oLongPosition.EntryPrice + oShortPosition.Quantity * oShortPosition.EntryPrice
					Return True
				End If
			End If
		End If

		' Two short puts on one underlier need the larger of their single-leg margins, not the
		' sum.
		If Not colPositions(0).Contract.Call AndAlso Not colPositions(1).Contract.Call AndAlso colPositions(0).Quantity < 0 AndAlso colPositions(1).Quantity < 0 Then
			'https://www.interactivebrokers.com/pdfs/StrategyTypesReqsWLinks.pdf
			MarginEx1(New List(Of EldeLin.CPositionInfo) From {colPositions(0)}, fStockLeverage, dSpreadMargin1)
			MarginEx1(New List(Of EldeLin.CPositionInfo) From {colPositions(1)}, fStockLeverage, dSpreadMargin2)
			dMargin = Math.Max(dSpreadMargin1, dSpreadMargin2)
			Return True
		End If

		Return False

	End Function

	''' <summary>
	''' Tests one non-option leg plus two options of one expiry on that leg's symbol. Any other
	''' shape returns False.
	''' </summary>
	Private Shared Function MarginEx3(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean

		Dim oPosition, oOption1, oOption2, oLongOption, oShortOption As EldeLin.CPositionInfo

		dMargin = 0

		If colPositions(0).SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeOption AndAlso _
			colPositions(1).SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption AndAlso colPositions(2).SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then
			oPosition = colPositions(0)
			oOption1 = colPositions(1)
			oOption2 = colPositions(2)
		ElseIf colPositions(0).SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption AndAlso _
			colPositions(1).SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeOption AndAlso colPositions(2).SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then
			oPosition = colPositions(1)
			oOption1 = colPositions(0)
			oOption2 = colPositions(2)
		ElseIf colPositions(0).SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption AndAlso _
			colPositions(1).SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption AndAlso colPositions(2).SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeOption Then
			oPosition = colPositions(2)
			oOption1 = colPositions(0)
			oOption2 = colPositions(1)
		Else
			Return False
		End If

		If oOption1.Contract.ExpirationDate <> oOption2.Contract.ExpirationDate Then Return False
		If oOption1.Contract.UnderlyingSymbol <> oOption2.Contract.UnderlyingSymbol OrElse _
			oOption1.Contract.UnderlyingSymbol <> oPosition.Symbol Then Return False
		If Math.Abs(oPosition.Quantity) <> Math.Abs(oOption1.Quantity) OrElse Math.Abs(oPosition.Quantity) <> Math.Abs(oOption2.Quantity) Then Return False

		If oOption1.Quantity > 0 AndAlso oOption2.Quantity < 0 Then
			oLongOption = oOption1
			oShortOption = oOption2
		ElseIf oOption2.Quantity > 0 AndAlso oOption1.Quantity < 0 Then
			oLongOption = oOption2
			oShortOption = oOption1
		Else
			Return False
		End If

		If oPosition.Quantity > 0 AndAlso Not oLongOption.Contract.Call AndAlso oShortOption.Contract.Call AndAlso _
			oLongOption.Contract.StrikePrice <= oShortOption.Contract.StrikePrice Then
			'https://www.interactivebrokers.com/pdfs/StrategyTypesReqsWLinks.pdf
			dMargin = oPosition.Quantity * oPosition.EntryPrice + oLongOption.Quantity * oLongOption.EntryPrice + oShortOption.Quantity * oShortOption.EntryPrice
			Return True
		ElseIf oPosition.Quantity < 0 AndAlso oLongOption.Contract.Call AndAlso Not oShortOption.Contract.Call AndAlso _
			oLongOption.Contract.StrikePrice = oShortOption.Contract.StrikePrice Then
			'https://www.interactivebrokers.com/pdfs/StrategyTypesReqsWLinks.pdf
			dMargin = 0.5 * -oPosition.Quantity * oPosition.EntryPrice + Math.Max(oShortOption.Contract.StrikePrice - oPosition.EntryPrice, 0) + _
				oLongOption.Quantity * oLongOption.EntryPrice + oShortOption.Quantity * oShortOption.EntryPrice
			Return True
		Else
			Return False
		End If

	End Function

	''' <summary>
	''' Tests four option legs. False is returned if any leg is not an option, or if expiries,
	''' underliers or absolute quantities differ.
	''' </summary>
	Private Shared Function MarginEx4(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal fStockLeverage As Single, ByRef dMargin As Double) As Boolean

		Dim oOption1, oOption2, oOption3, oOption4, oLongPut, oLongCall, oShortPut, oShortCall As EldeLin.CPositionInfo

		dMargin = 0

		If colPositions(0).SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeOption OrElse colPositions(1).SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeOption OrElse _
			colPositions(2).SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeOption OrElse colPositions(3).SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeOption Then Return False
		If colPositions(0).Contract.ExpirationDate <> colPositions(1).Contract.ExpirationDate OrElse _
			colPositions(0).Contract.ExpirationDate <> colPositions(2).Contract.ExpirationDate OrElse _
			colPositions(0).Contract.ExpirationDate <> colPositions(3).Contract.ExpirationDate Then Return False
		If colPositions(0).Contract.UnderlyingSymbol <> colPositions(1).Contract.UnderlyingSymbol OrElse _
			colPositions(0).Contract.UnderlyingSymbol <> colPositions(2).Contract.UnderlyingSymbol OrElse _
			colPositions(0).Contract.UnderlyingSymbol <> colPositions(3).Contract.UnderlyingSymbol Then Return False
		If Math.Abs(colPositions(0).Quantity) <> Math.Abs(colPositions(1).Quantity) OrElse Math.Abs(colPositions(0).Quantity) <> Math.Abs(colPositions(2).Quantity) OrElse _
			Math.Abs(colPositions(0).Quantity) <> Math.Abs(colPositions(3).Quantity) Then Return False
		For nLoop1 As Integer = 0 To colPositions.Count - 1
			If colPositions(nLoop1).Quantity > 0 Then
				If oOption1 Is Nothing Then
					oOption1 = colPositions(nLoop1)
				Else
					oOption2 = colPositions(nLoop1)
				End If
			ElseIf colPositions(nLoop1).Quantity < 0 Then
				If oOption3 Is Nothing Then
					oOption3 = colPositions(nLoop1)
				Else
					oOption4 = colPositions(nLoop1)
				End If
			End If
		Next
		If oOption1 Is Nothing OrElse oOption2 Is Nothing OrElse oOption3 Is Nothing OrElse oOption4 Is Nothing Then Return False

		If oOption1.Contract.Call = oOption2.Contract.Call AndAlso oOption1.Contract.Call = oOption3.Contract.Call AndAlso _
			oOption1.Contract.Call = oOption4.Contract.Call AndAlso oOption3.Contract.StrikePrice = oOption4.Contract.StrikePrice Then
			If (oOption1.Contract.StrikePrice > oOption3.Contract.StrikePrice AndAlso oOption2.Contract.StrikePrice < oOption3.Contract.StrikePrice) OrElse _
				(oOption1.Contract.StrikePrice < oOption3.Contract.StrikePrice AndAlso oOption2.Contract.StrikePrice > oOption3.Contract.StrikePrice) Then
				If oOption3.Contract.StrikePrice - oOption1.Contract.StrikePrice = _
					oOption2.Contract.StrikePrice - oOption3.Contract.StrikePrice Then
					'https://www.interactivebrokers.com/pdfs/StrategyTypesReqsWLinks.pdf
					dMargin = oOption1.Quantity * oOption1.EntryPrice + oOption2.Quantity * oOption2.EntryPrice + _
						oOption3.Quantity * oOption3.EntryPrice + oOption4.Quantity * oOption4.EntryPrice
					Return True
				End If
			End If
		End If

		If oOption1.Contract.Call = oOption2.Contract.Call AndAlso oOption1.Contract.Call = oOption3.Contract.Call AndAlso _
			oOption1.Contract.Call = oOption4.Contract.Call AndAlso oOption1.Contract.StrikePrice = oOption2.Contract.StrikePrice Then
			If (oOption3.Contract.StrikePrice > oOption1.Contract.StrikePrice AndAlso oOption4.Contract.StrikePrice < oOption1.Contract.StrikePrice) OrElse _
				(oOption3.Contract.StrikePrice < oOption1.Contract.StrikePrice AndAlso oOption4.Contract.StrikePrice > oOption1.Contract.StrikePrice) Then
				If oOption1.Contract.StrikePrice - oOption3.Contract.StrikePrice = _
					oOption4.Contract.StrikePrice - oOption1.Contract.StrikePrice Then
					'https://www.interactivebrokers.com/pdfs/StrategyTypesReqsWLinks.pdf
					dMargin = oOption1.Quantity * Math.Abs(oOption1.Contract.StrikePrice - oOption3.Contract.StrikePrice) + oOption1.Quantity * oOption1.EntryPrice + oOption2.Quantity * oOption2.EntryPrice + _
						oOption3.Quantity * oOption3.EntryPrice + oOption4.Quantity * oOption4.EntryPrice
					Return True
				End If
			End If
		End If

		If oOption1.Contract.Call Then oLongCall = oOption1 Else oLongPut = oOption1
		If oOption2.Contract.Call Then oLongCall = oOption2 Else oLongPut = oOption2
		If oOption3.Contract.Call Then oShortCall = oOption3 Else oShortPut = oOption3
		If oOption4.Contract.Call Then oShortCall = oOption4 Else oShortPut = oOption4

		If Not oLongCall Is Nothing AndAlso Not oLongPut Is Nothing AndAlso Not oShortCall Is Nothing AndAlso Not oShortPut Is Nothing Then
			If oLongCall.Contract.StrikePrice = oShortPut.Contract.StrikePrice AndAlso oLongPut.Contract.StrikePrice = oShortCall.Contract.StrikePrice AndAlso _
				oLongCall.Contract.StrikePrice < oShortCall.Contract.StrikePrice Then
				'https://www.interactivebrokers.com/pdfs/StrategyTypesReqsWLinks.pdf
				dMargin = oOption1.Quantity * oOption1.EntryPrice + oOption2.Quantity * oOption2.EntryPrice + _
					oOption3.Quantity * oOption3.EntryPrice + oOption4.Quantity * oOption4.EntryPrice
				Return True
			ElseIf oLongCall.Contract.StrikePrice = oShortPut.Contract.StrikePrice AndAlso oLongPut.Contract.StrikePrice = oShortCall.Contract.StrikePrice AndAlso _
				oLongCall.Contract.StrikePrice > oShortCall.Contract.StrikePrice Then
				'https://www.interactivebrokers.com/pdfs/StrategyTypesReqsWLinks.pdf
				Dim dRollerCoaster1 As Double = 1.02 * (oOption1.Quantity * oOption1.EntryPrice + oOption2.Quantity * oOption2.EntryPrice + _
					oOption3.Quantity * oOption3.EntryPrice + oOption4.Quantity * oOption4.EntryPrice)
				Dim dRollerCoaster2 As Double = oLongCall.Quantity * (oLongCall.Contract.StrikePrice - oShortCall.Contract.StrikePrice)
				dMargin = Math.Max(dRollerCoaster1, dRollerCoaster2)
				Return True
			Else
				'https://www.interactivebrokers.com/pdfs/StrategyTypesReqsWLinks.pdf
				dMargin = oLongCall.Quantity * (oLongCall.Contract.StrikePrice + oLongPut.Contract.StrikePrice - oShortCall.Contract.StrikePrice - oShortPut.Contract.StrikePrice)
				Return True
			End If
		End If

		Return False

	End Function

	''' <summary>
	''' Splits every leg into legs of fMinQuantity units. A size of 0 or less, as when some leg has
	''' zero quantity, leaves the list unchanged.
	''' </summary>
	Private Shared Sub FlattenPositions(ByRef colPositionsSrc As List(Of EldeLin.CPositionInfo), ByVal fMinQuantity As Single)

		Dim colPositionsEx As New List(Of EldeLin.CPositionInfo), oPosition As EldeLin.CPositionInfo
		Dim fQuantitySign, fQuantityAbs As Single

		'Conver the positions array to one in which all positions have the same number of units (except the closing unit !)
		If fMinQuantity > 0 Then

			For nPosition As Integer = 0 To colPositionsSrc.Count - 1

				fQuantitySign = colPositionsSrc(nPosition).Quantity
				fQuantityAbs = Math.Abs(colPositionsSrc(nPosition).Quantity)

				' A full-size piece is cut while more than 95% of a piece remains, and a remainder
				' under 5% of a piece is dropped. Example with size 100: -300 becomes three -100
				' legs, and 302 becomes three 100 legs with the last 2 dropped.
				Do While fQuantityAbs >= fMinQuantity * 0.05F
					oPosition = colPositionsSrc(nPosition).Clone
					oPosition.Quantity = TIIf(fQuantityAbs > fMinQuantity * 0.95, TIIf(fQuantitySign > 0, fMinQuantity, -fMinQuantity), TIIf(fQuantitySign > 0, fQuantityAbs, -fQuantityAbs))
					colPositionsEx.Add(oPosition)
					fQuantityAbs -= fMinQuantity
					' More than 10 pieces abandons flattening and leaves the list as it was, which
					' bounds the combination search in Margin.
					If colPositionsEx.Count > 10 Then Exit Do
				Loop
				If colPositionsEx.Count > 10 Then Exit For

			Next
			If colPositionsEx.Count <= 10 Then colPositionsSrc = colPositionsEx

		End If

	End Sub

	''' <summary>
	''' Signed sum of quantity times entry price. Example: long 100 at 3 and short 100 at 1 gives
	''' 200. Nothing gives 0.
	''' </summary>
	Public Shared Function PositionValueAtEntry(ByVal colPositions As List(Of EldeLin.CPositionInfo)) As Double

		'NOTE: Used to calculate the value of an option spread at trade entry!

		Dim dMarketValue As Double

		Const sPROCEDURE As String = "PositionValueAtEntry"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			If colPositions Is Nothing Then
				PositionValueAtEntry = 0
				Exit Function
			End If

			For nLeg As Integer = 0 To colPositions.Count - 1
				Dim oPosition As EldeLin.CPositionInfo = colPositions(nLeg)
				dMarketValue += oPosition.Quantity * oPosition.EntryPrice
				oPosition = Nothing
			Next

			PositionValueAtEntry = dMarketValue

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	Public Shared Function PositionValueAtBidAsk(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal nDPRec As Integer, ByVal dDate As Date, ByVal fPriceUnderlier As Single) As Double

		'NOTE: Used to calculate the value of an option spread in portfolio management

		Dim dMarketValue As Double
		Dim fPrice As Single

		Const sPROCEDURE As String = "PositionValueAtBidAsk"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			If colPositions Is Nothing Then
				PositionValueAtBidAsk = 0
				Exit Function
			End If

			For nLeg As Integer = 0 To colPositions.Count - 1
				Dim oPosition As EldeLin.CPositionInfo = colPositions(nLeg)

				' Each leg is valued at the price it would close at: longs at the bid, shorts and
				' zero quantities at the ask.
				If oPosition.Quantity > 0 Then
					fPrice = oPosition.Bid
				Else
					fPrice = oPosition.Ask
				End If

				' A zero price means no quote. The fallbacks are last, then the theoretical value
				' for options, or the underlier price for other legs.
				If fPrice = 0 Then fPrice = oPosition.Last

				If fPrice = 0 Then
					If oPosition.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then
						CalculateOptionValue(oPosition.Contract.Call, fPriceUnderlier, oPosition.Contract.StrikePrice, oPosition.Interest(nDPRec), oPosition.IV(nDPRec), dDate, oPosition.Contract.ExpirationDate, fPrice)
					Else
						fPrice = fPriceUnderlier
					End If
				End If

				dMarketValue += oPosition.Quantity * fPrice
				oPosition = Nothing
			Next

			PositionValueAtBidAsk = dMarketValue

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	Public Shared Function PositionValueAtLast(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal nDPRec As Integer, ByVal dDate As Date, ByVal fPriceUnderlier As Single) As Double

		Dim dMarketValue As Double
		Dim fPrice As Single

		Const sPROCEDURE As String = "PositionValueAtLast"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			If colPositions Is Nothing Then
				PositionValueAtLast = 0
				Exit Function
			End If

			For nLeg As Integer = 0 To colPositions.Count - 1
				Dim oPosition As EldeLin.CPositionInfo = colPositions(nLeg)
				' Same fallbacks as PositionValueAtBidAsk, but the last price comes first.
				fPrice = oPosition.Last

				If fPrice = 0 Then
					If oPosition.Quantity > 0 Then
						fPrice = oPosition.Bid
					Else
						fPrice = oPosition.Ask
					End If
				End If

				If fPrice = 0 Then
					If oPosition.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then
						CalculateOptionValue(oPosition.Contract.Call, fPriceUnderlier, oPosition.Contract.StrikePrice, oPosition.Interest(nDPRec), oPosition.IV(nDPRec), dDate, oPosition.Contract.ExpirationDate, fPrice)
					Else
						fPrice = fPriceUnderlier
					End If
				End If

				dMarketValue += oPosition.Quantity * fPrice
				oPosition = Nothing
			Next

			PositionValueAtLast = dMarketValue

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	Public Shared Function PositionValue(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal oDP As EldeLin.CNSDPBase, ByVal nRec As Integer) As Double

		Dim oDPDaily As EldeLin.CNSDPBase
		Dim dCurrentDate As Date
		Dim dMarketValue As Double
		Dim nDPRecDaily As Integer

		Const sPROCEDURE As String = "PositionValue"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			If colPositions Is Nothing Then
				PositionValue = 0
				Exit Function
			End If

			dCurrentDate = oDP.Date(nRec)
			' In replay or live mode the date is clamped to OT_Now, so no daily record after the
			' current time is read.
			If goGlobals.Mode = EldeLin.enuMode.GAME_MODE OrElse goGlobals.Mode = EldeLin.enuMode.REAL_MODE Then
				If dCurrentDate > goGlobals.OT_Now Then dCurrentDate = goGlobals.OT_Now
			End If

			oDPDaily = oDP.GetDP(EldeLin.enuDPConfirmation.enuDPConfirmationTimeFrame, EldeLin.enuPeriodicity.enuPeriodDaily, 1)
			nDPRecDaily = oDPDaily.FindRecordByDate(dCurrentDate)
			' No daily record for the date gives 0.
			If nDPRecDaily < 0 Then Return 0

			For nLeg As Integer = 0 To colPositions.Count - 1
				Dim oPosition As EldeLin.CPositionInfo = colPositions(nLeg)
				If oPosition.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then
					dMarketValue += oPosition.Quantity * oPosition.OptionLast(oDPDaily, nDPRecDaily)
				Else
					' Non-option legs must be the symbol of oDP; any other symbol throws
					' NotImplementedException.
					If oDP.Symbol = colPositions(nLeg).Symbol Then
						' Non-option legs use oDP's close at nRec on its own periodicity, while
						' options read the daily record.
						dMarketValue += oPosition.Quantity * oDP.Close(nRec)
					Else
						Throw New System.NotImplementedException("Positions not based on underlyer!")
					End If
				End If
				oPosition = Nothing
			Next

			PositionValue = dMarketValue

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	Public Shared Function PositionValue(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal oDP As EldeLin.CNSDPBase, ByVal dDate As Date, ByVal dTargetDate As Date, _
		ByVal fPrice As Single) As Double

		'NOTE: IV and Rate supplied in this case are generally from the most recent time

		Dim oDPDaily As EldeLin.CNSDPBase
		Dim fMarketPrice As Single
		Dim dMarketValue As Double
		Dim nDPRecDaily As Integer

		Const sPROCEDURE As String = "PositionValue"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			If colPositions Is Nothing Then
				PositionValue = 0
				Exit Function
			End If

			oDPDaily = oDP.GetDP(EldeLin.enuDPConfirmation.enuDPConfirmationTimeFrame, EldeLin.enuPeriodicity.enuPeriodDaily, 1)
			nDPRecDaily = oDPDaily.FindRecordByDate(dDate)

			If goGlobals.Mode = EldeLin.enuMode.GAME_MODE OrElse goGlobals.Mode = EldeLin.enuMode.REAL_MODE Then
				' The record is searched again only when dDate lies after OT_Now.
				If dDate > goGlobals.OT_Now Then nDPRecDaily = oDPDaily.FindRecordByDate(goGlobals.OT_Now)
			End If

			'Option value at target date
			If nDPRecDaily < 0 Then
				PositionValue = 0
				Exit Function
			End If

			For nLeg As Integer = 0 To colPositions.Count - 1
				Dim oPosition As EldeLin.CPositionInfo = colPositions(nLeg)
				If oPosition.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then
					' IV and interest come from the daily record for dDate, but the option is
					' priced at dTargetDate with the underlier at fPrice.
					CalculateOptionValue(oPosition.Contract.Call, fPrice, oPosition.Contract.StrikePrice, oPosition.Interest(nDPRecDaily), oPosition.IV(nDPRecDaily), dTargetDate, oPosition.Contract.ExpirationDate, fMarketPrice)
					dMarketValue += oPosition.Quantity * fMarketPrice
				Else
					dMarketValue += oPosition.Quantity * fPrice
				End If
				oPosition = Nothing
			Next

			PositionValue = dMarketValue

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	''' <summary>
	''' Values every leg with the underlier at fTargetPrice on dDate. Options are valued from an IV
	''' implied by their current quote and scaled by the multiplier, and commissions are deducted.
	''' An error returns 0.
	''' </summary>
	Public Shared Function PositionValueWithIV(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal nDPRec As Integer, ByVal fIVMultiplier As Single, _
		ByVal dCurrentDate As Date, ByVal dDate As Date, ByVal dMultiplierDate As Date, ByVal fPriceUnderlier As Single, _
		ByVal fTargetPrice As Single, ByVal fCommissionsPerContract As Single) As Single

		Dim fOptionValue, fBid, fCommissions As Single
		' dMarketValue and dMultiplierDays are Single, so the sum carries single precision.
		Dim dMarketValue, dMultiplierDays As Single
		Dim fIV, fInterest, dDays As Double
		Dim fIVLow, fIVHigh As Single
		Dim nIVIterations As Integer
		Dim dExpirationDate As Date

		Const sPROCEDURE As String = "PositionValueWithIV"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			' A nonzero Single converts to True, so commissions are charged only when a rate is
			' given.
			If fCommissionsPerContract Then fCommissions = CalcOptionCommissions(colPositions, fCommissionsPerContract)

			'Find the furthest expiration date among all positions
			dExpirationDate = #1/1/1970#
			For nLeg As Integer = 0 To colPositions.Count - 1
				If colPositions(nLeg).SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then
					If colPositions(nLeg).Contract.ExpirationDate > dExpirationDate OrElse dExpirationDate = #1/1/1970# Then
						dExpirationDate = colPositions(nLeg).Contract.ExpirationDate
					End If
				End If
			Next

			For nLeg As Integer = 0 To colPositions.Count - 1

				Dim oPosition As EldeLin.CPositionInfo = colPositions(nLeg)

				'Calculate the current spot option value
				If oPosition.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then
					If oPosition.Bid = 0 And oPosition.Ask = 0 Then
						'No bid or ask, use the current theoretical IV value
						fIV = oPosition.IV(nDPRec)
					Else
						' The quote matches the closing side: the bid for longs, the ask for
						' shorts.
						fBid = CSng(IIf(oPosition.Quantity > 0, oPosition.Bid, oPosition.Ask))

						' A zero or negative quote becomes 0.001, so the seed and IV solve never
						' get a zero price.
						If fBid <= 0 Then fBid = 0.001
						dExpirationDate = oPosition.Contract.ExpirationDate
						' Calendar days over 360. Example: 90 days gives 0.25.
						dDays = (dExpirationDate.Subtract(dCurrentDate).Days / 360.0#)

						If oPosition.Contract.Call Then
							fInterest = SeedCall(fBid, fPriceUnderlier, oPosition.Contract.StrikePrice, oPosition.Interest(nDPRec), dDays)
						Else
							fInterest = SeedPut(fBid, fPriceUnderlier, oPosition.Contract.StrikePrice, oPosition.Interest(nDPRec), dDays)
						End If

						' A NaN or infinite seed sets IV to 0, which falls back to the stored IV
						' below.
						If Double.IsNaN(fInterest) OrElse Double.IsInfinity(fInterest) Then
							fIV = 0
						Else
							fIV = ImpliedVolatility(fInterest, oPosition.Contract.Call, fBid, fPriceUnderlier, oPosition.Contract.StrikePrice, oPosition.Interest(nDPRec), dCurrentDate, oPosition.Contract.ExpirationDate, dDays, fIVLow, fIVHigh, nIVIterations)
						End If

					End If

					' An IV of 0 from the solve falls back to the stored IV. Inside the multiplier
					' period, d is the share of the period still ahead of the target date, and IV
					' is scaled by 1 + (1 - d) x fIVMultiplier. Example: today is day 0, the
					' multiplier date is day 10, the target is day 5 and the multiplier is 0.2.
					' Then d = 0.5 and IV is multiplied by 1.1. A target date of today gives d = 1
					' and leaves IV unscaled.
					If fIV = 0 Then
						fIV = oPosition.IV(nDPRec)
					End If
					If dCurrentDate < dMultiplierDate And dDate < dMultiplierDate Then
						'Still in IV multiplier period
						'Calculate the IV multiplier impact: more of a multiplier at shorter days target, less a multiplier at longer days target
						dMultiplierDays = (dMultiplierDate - dDate).TotalSeconds / (dMultiplierDate - dCurrentDate).TotalSeconds
					Else
						' Once today or the target date has reached the multiplier date, the full
						' multiplier applies. A dMultiplierDate of Nothing is Date.MinValue, so it
						' always lands here.
						dMultiplierDays = 0
					End If

					'Price the option at target date and price with modified IV
					fIV = CSng(fIV * (1 + (1 - dMultiplierDays) * fIVMultiplier))

					'Calibrate any existing IV adjustment
					CalculateOptionValue(oPosition.Contract.Call, fTargetPrice, oPosition.Contract.StrikePrice, oPosition.Interest(nDPRec), fIV, dDate, oPosition.Contract.ExpirationDate, fOptionValue)
					' A TheoValueAdjustment of 0 means none; any other value scales the
					' theoretical value.
					If oPosition.TheoValueAdjustment Then fOptionValue *= oPosition.TheoValueAdjustment
					dMarketValue += oPosition.Quantity * fOptionValue

				Else
					dMarketValue += oPosition.Quantity * fTargetPrice
				End If

				oPosition = Nothing

			Next

			' Commissions are subtracted twice. Example: 200 option units at 1.50 per contract is
			' 2 contracts, so 3.00, and 6.00 comes off the value.
			PositionValueWithIV = dMarketValue - fCommissions * 2

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	Public Shared Function ErrorAtEntry(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal nDPRec As Integer, ByVal dCurrentDate As Date, ByVal dDate As Date, ByVal fPriceUnderlier As Single, ByVal bHistorical As Boolean) As Single

		'Note: fErrorAtEntry is the difference in the option spread's value between the theoretical value at the time of
		'the original entry with the theoretical value at time of entry, TIMES 100 (i.e. the difference)

		'Used for trade management, not for entry trade generation

		Const sPROCEDURE As String = "ErrorAtEntry"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			' Theoretical value with no IV multiplier and no commissions, minus the entry value.
			ErrorAtEntry = PositionValueWithIV(colPositions, nDPRec, 0, dCurrentDate, dDate, Nothing, fPriceUnderlier, fPriceUnderlier, 0) - _
				CSng(PositionValueAtEntry(colPositions))

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	Public Shared Function ErrorCurrent(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal nDPRec As Integer, ByVal dCurrentDate As Date, ByVal dDate As Date, ByVal fPriceUnderlier As Single, ByVal bHistorical As Boolean) As Single

		'Note: fErrorAtEntry is the difference in the option spread's value between the theoretical value at the current time with the bid/ask value

		'Used for trade management, not for entry trade generation

		Const sPROCEDURE As String = "ErrorCurrent"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			' Theoretical value with no IV multiplier and no commissions, minus the bid/ask value.
			ErrorCurrent = PositionValueWithIV(colPositions, nDPRec, 0, dCurrentDate, dDate, Nothing, fPriceUnderlier, fPriceUnderlier, 0) - _
				CSng(PositionValueAtBidAsk(colPositions, nDPRec, dDate, fPriceUnderlier))

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	Public Shared Function CalcOptionBidAskSpread(ByVal colPositions As List(Of EldeLin.CPositionInfo)) As Single

		Const sPROCEDURE As String = "CalcOptionBidAskSpread"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Dim fCommissions As Single

		Try

			For nLeg As Integer = 0 To colPositions.Count - 1
				' Every leg counts, options or not. Example: ask 1.10, bid 1.00 and 200 units add
				' 20.
				fCommissions += (colPositions(nLeg).Ask - colPositions(nLeg).Bid) * Math.Abs(colPositions(nLeg).Quantity)
			Next

			CalcOptionBidAskSpread = fCommissions

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	Public Shared Function CalcOptionCommissions(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal fCommissionPerContract As Single) As Single

		'NOTE: Option commissions assumed to be roughly 2 times actual initial credit obtained

		Dim nContracts As Integer

		Const sPROCEDURE As String = "CalcOptionCommissions"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			For nLeg As Integer = 0 To colPositions.Count - 1
				If colPositions(nLeg).SymbolType = EldeLin.enuSymbolType.enuSymbolTypeOption Then
					' CInt rounds halves to even: 150 units count as 2 contracts, 250 as 2, and 50
					' as 0.
					nContracts += CInt(Math.Abs(colPositions(nLeg).Quantity) / 100)
				End If
			Next

			CalcOptionCommissions = fCommissionPerContract * nContracts

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	''' <summary>
	''' The values at fMin and fMax are computed once and handed down, so each level needs only its
	''' midpoint. fPrice is written only when the search returns True.
	''' </summary>
	Public Shared Function PositionValueToPriceBinSearch(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal fTargetValue As Single, ByVal fIVMultiplier As Single, ByVal fCommissionPerContract As Single, _
		ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, ByVal nDPRec As Integer, ByVal dTickSize As Double, _
		ByVal dDate As Date, ByVal fMin As Single, ByVal fMax As Single, ByVal bHistorical As Boolean, ByVal dCurrentDate As Date, _
		ByVal dMultiplierDate As Date, ByVal fPriceUnderlier As Single, ByRef fPrice As Single) As Boolean

		'NOTE: The implied volatility and the interest rate are assumed to remain constant between the target date and today

		Const sPROCEDURE As String = "PositionValueToPriceBinSearch"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			Dim fTheoValue1 As Single = PositionValueWithIV(colPositions, nDPRec, fIVMultiplier, dCurrentDate, dDate, dMultiplierDate, fPriceUnderlier, fMin, fCommissionPerContract)
			Dim fTheoValue2 As Single = PositionValueWithIV(colPositions, nDPRec, fIVMultiplier, dCurrentDate, dDate, dMultiplierDate, fPriceUnderlier, fMax, fCommissionPerContract)

			PositionValueToPriceBinSearch = BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fMin, fTheoValue1, fMax, fTheoValue2, 0, bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

	Private Shared Function BinSearch(ByVal colPositions As List(Of EldeLin.CPositionInfo), ByVal fTargetValue As Single, ByVal fIVMultiplier As Single, ByVal fCommissionPerContract As Single, _
		ByVal fErrorAtEntry As Single, ByVal fBidAskSpread As Single, ByVal nDPRec As Integer, ByVal dTickSize As Double, _
		ByVal dDate As Date, ByVal fPrice1 As Single, ByVal fValue1 As Single, ByVal fPrice2 As Single, ByVal fValue2 As Single, _
		ByVal nDepth As Integer, ByVal bHistorical As Boolean, ByVal dCurrentDate As Date, ByVal dMultiplierDate As Date, ByVal fPriceUnderlier As Single, _
		ByRef fPrice As Single) As Boolean

		'Goal: Return the underlying price that produces a position value equal to a target value,
		'given an IV multiplier and an implied volatility based on the last known price of the underlying
		'(or, alternatively, based on the bid/ask of the options in the position). During the IV multiplier
		'time period, the multiplier is zero at the end of the time period and decreases in a linear fashion
		'towards the end of the IV multiplier time period

		Const sPROCEDURE As String = "BinSearch"

		Dim fMid As Single = (fPrice2 + fPrice1) / 2

		Dim fTheoValue As Single = PositionValueWithIV(colPositions, nDPRec, fIVMultiplier, dCurrentDate, dDate, dMultiplierDate, fPriceUnderlier, fMid, fCommissionPerContract)

		' The search stops when the value is within 0.01 of the target, or the bracket is narrower
		' than one tick (never at depth 0), or a zero target is met within half a tick. Example: a
		' 0 to 200 range with tick 0.01 is 200 / 2^15, about 0.0061 wide, at depth 15 and stops
		' there.
		If (Math.Abs(fTargetValue - fTheoValue) < 0.01 OrElse (Math.Abs(fPrice1 - fPrice2) < dTickSize AndAlso nDepth > 0) OrElse (fTargetValue = 0 AndAlso Math.Abs(fTheoValue) < (dTickSize / 2))) Then
			'Solution found
			fPrice = fMid
			Return True
		End If

		' The depth cap allows at most 27 midpoint evaluations per search, on top of the two end
		' values.
		If nDepth > 25 Then
			'Solution not found
			Return False

		ElseIf (fTargetValue > fValue1) <> (fTargetValue > fTheoValue) Then
			'Target falls between lower end and middle point
			Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fPrice1, fValue1, fMid, fTheoValue, nDepth + 1, bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)

		ElseIf (fTargetValue > fTheoValue) <> (fTargetValue > fValue2) Then
			'Target falls between middle point and upper end
			Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fMid, fTheoValue, fPrice2, fValue2, nDepth + 1, bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)

		ElseIf fTargetValue = 0 AndAlso fValue1 < fValue2 Then
			'Back option date value in credit - favor closer to edge of money strike
			Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fPrice1, fValue1, fMid, fTheoValue, nDepth + 1, bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)

		ElseIf fTargetValue = 0 AndAlso fValue2 < fValue1 Then
			'Back option date value in credit - favor closer to edge of money strike
			Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fMid, fTheoValue, fPrice2, fValue2, nDepth + 1, bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)

		ElseIf Math.Abs(fTheoValue - fTargetValue) < 0.001 * Math.Abs(fValue1 - fTargetValue) Then
			' When the target is not bracketed by either half, a zero target keeps the half ending
			' at the lower-valued end. Otherwise the search narrows toward an end only if the
			' midpoint is within 0.1% of that end's distance from the target, and fails if neither
			' holds.
			Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fPrice1, fValue1, fMid, fTheoValue, nDepth + 1, bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)

		ElseIf Math.Abs(fTheoValue - fTargetValue) < 0.001 * Math.Abs(fValue2 - fTargetValue) Then
			Return BinSearch(colPositions, fTargetValue, fIVMultiplier, fCommissionPerContract, fErrorAtEntry, fBidAskSpread, nDPRec, dTickSize, dDate, fMid, fTheoValue, fPrice2, fValue2, nDepth + 1, bHistorical, dCurrentDate, dMultiplierDate, fPriceUnderlier, fPrice)

		Else
			'Solution not found
			Return False
		End If

	End Function

	''' <summary>
	''' Plain mean of the transaction prices, not weighted by size. Example: 10 at 100 and 90 at 110
	''' gives 105. Fewer than two transactions return EntryPrice.
	''' </summary>
	Public Shared Function AvgEntryPrice(ByVal oPosition As EldeLin.IPosition) As Double

		Dim dAvgEntryPrice As Double

		Const sPROCEDURE As String = "AvgEntryPrice"

		'The following variables are used for error checking/trapping:
		Dim sNativeErrorPt As String = String.Empty

		Try

			If oPosition.Transactions Is Nothing OrElse oPosition.NumTransactions < 2 Then
				AvgEntryPrice = oPosition.EntryPrice
				Exit Function
			End If

			Dim oPositionTransaction As EldeLin.IPosition.TypePositionTransaction
			For Each oPositionTransaction In oPosition.Transactions
				dAvgEntryPrice += oPositionTransaction.dPrice
			Next

			AvgEntryPrice = dAvgEntryPrice / oPosition.NumTransactions

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorPt)

			'NOTE: Be sure to include the following code in ALL error traps,
			'      exactly as written:

			' LOG/DISPLAY ERROR MESSAGE:
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
				"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorPt, False)

		End Try

	End Function

End Class
