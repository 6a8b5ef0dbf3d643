' Keeps per-period voting results in mcolSignals, keyed by the CPeriod key built from periodicity
' and compression, and serves them to callers. Most methods build that key, look up the matching
' TypeSignals entry and then read, replace, convert or save its stats, orders, tracks and filters.
' The track methods instead treat the tracks of every qualifying period as one flat list and walk
' it with a running index. Public members run inside a Try whose Catch only fires when
' FilterNativeException accepts the exception; it fills sMsg with native details for LogError, and
' the failure is not rethrown.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices.Marshal

Partial Public Class CVotingSignals
	Inherits EldeLin.CVotingSignalsBase
	Implements System.IComparable


	'**********************************************************
	'*	Subroutine:	SaveOrders
	'*	Purpose:	Saves the orders of the specified period
	'*              to the results database.
	'**********************************************************
	'07/06/04 rewrote to save generic strategy format.
	Public Overrides Sub SaveOrders(ByVal oDP As EldeLin.CNSDPBase, ByVal sProfileName As String, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As EldeLin.TypeAnalyzeSettings)
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			If tAnalyzeSettings.bDSSEnabled = True Then
				SaveOrdersInternal(oDP, sProfileName, nPeriodicity, nCompression, tAnalyzeSettings, OSUtility.modUtility.goDBResultsDSS)
			Else
				SaveOrdersInternal(oDP, sProfileName, nPeriodicity, nCompression, tAnalyzeSettings, OSUtility.modUtility.goDBResults)
			End If

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub
	''' <summary>
	''' Writes nothing when the period has no entry or the entry holds no order array, so calling it
	''' for an unanalysed period is harmless.
	''' </summary>
	Private Sub SaveOrdersInternal(ByVal oDP As EldeLin.CNSDPBase, ByVal sProfileName As String, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef tAnalyzeSettings As EldeLin.TypeAnalyzeSettings, ByVal oDBResults As DAO.Database)
		Dim oOrders As MiviVio.COrders
		Dim oStrategy As EldeLin.COrderStrategy()
		Dim oPeriod As New OSUtility.CPeriod(nPeriodicity, nCompression)
		Dim tStats As EldeLin.TSTATS

		If mcolSignals.ContainsKey(oPeriod.Key) = True Then  'save the signals for the specified period
			Dim oSignal As TypeSignals
			oSignal = CType(mcolSignals(oPeriod.Key), CVotingSignals.TypeSignals)
			oStrategy = oSignal.aoOrders
			tStats = oSignal.tStats
			If (oStrategy Is Nothing) = False Then
				' Sets the progress text shown while saving. In signals mode it is generic; in
				' other modes it names the symbol. Both get a localised "DSS: " prefix when DSS is
				' enabled.
				With EldeLin.modMain.goProcess
					If OSUtility.modUtilityMain.goGlobals.Mode = EldeLin.enuMode.SIGNALS_MODE Then
						.ProcessMajor = OSUtility.modUtility.TIIf(tAnalyzeSettings.bDSSEnabled, EldeLin.modLocalize.TL("DSS: "), "") & EldeLin.modLocalize.TL("Saving orders for symbol.")
					Else
						.ProcessMajor = OSUtility.modUtility.TIIf(tAnalyzeSettings.bDSSEnabled, EldeLin.modLocalize.TL("DSS: "), "") & EldeLin.modLocalize.TL("Saving orders for: %1", msSymbol)
					End If
				End With
				' The orders object is bound to the chosen database and is disposed in the Finally
				' block, so it is released even when Initialize or SaveOrders throws.
				oOrders = New MiviVio.COrders(oDBResults)
				Try
					oOrders.Initialize(msUniqueId, msSymbol, msCountry, msExchange, mnSymbolType, nPeriodicity, nCompression, Nothing, "")
					' In DSS mode no data provider is passed (Nothing). Symbol identity, profit
					' data and the backtest and forward-test begin/length come from the stored
					' stats instead, which differs from the overload below that reads them through
					' oDP.
					If tAnalyzeSettings.bDSSEnabled = True Then
						oOrders.SaveOrders(Nothing, msSymbol, msCountry, msExchange, mnSymbolType, oDP.ProfitData, oSignal.tStats.BTBegin, oSignal.tStats.BTLength, oSignal.tStats.FTBegin, oSignal.tStats.FTLength, oStrategy, tStats, tAnalyzeSettings, True)
					Else
						oOrders.SaveOrders(oDP, oStrategy, tStats, tAnalyzeSettings, True)
					End If
				Finally
					oOrders.Dispose()
				End Try
				' Clears the progress text once the save has finished.
				EldeLin.modMain.goProcess.ProcessMajor = ""
			End If
		End If

	End Sub
	''' <summary>
	''' Returns the stored order count for the period, or 0 when there is no entry. After a logged
	''' exception the function also returns the Integer default of 0.
	''' </summary>
	Public Overrides Function NumOrders(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As Integer
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim oPeriod As String = New OSUtility.CPeriod(nPeriodicity, nCompression).Key

			If mcolSignals.ContainsKey(oPeriod) = True Then  'calc the signals for the specified period
				Dim oSignal As TypeSignals
				oSignal = CType(mcolSignals(oPeriod), CVotingSignals.TypeSignals)
				Return oSignal.nNumOrders
			Else
				'no signals for the specified period
				Return 0
			End If

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Function
	''' <summary>
	''' Copies the stored voted stats into t_Stats. When the period is unknown, the caller gets a
	''' fresh TSTATS marked NO_DATA instead of keeping its old contents.
	''' </summary>
	Public Overrides Sub VotedStatistics(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef t_Stats As EldeLin.TSTATS)
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim oSignal As TypeSignals
			Dim oPeriod As String = New OSUtility.CPeriod(nPeriodicity, nCompression).Key

			If mcolSignals.ContainsKey(oPeriod) = True Then  'calc the signals for the specified period
				oSignal = CType(mcolSignals(oPeriod), CVotingSignals.TypeSignals)
				t_Stats = oSignal.tStats
			Else
				Dim tStats As New EldeLin.TSTATS
				t_Stats = tStats
				t_Stats.sig = EldeLin.enuTSTATS_Signal.NO_DATA
			End If

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub
	''' <summary>
	''' Only resets and fills tStats when the period exists; otherwise the caller's tStats is left
	''' untouched, unlike VotedStatistics.
	''' </summary>
	Public Overrides Sub SignalStatistics(ByVal oDP As EldeLin.CNSDPBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal bAllStrategies As Boolean, ByRef tStats As EldeLin.TSTATS)
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim nRec As Integer
			Dim oSignal As TypeSignals
			Dim oPeriod As String = New OSUtility.CPeriod(nPeriodicity, nCompression).Key

			If mcolSignals.ContainsKey(oPeriod) = True Then  'calc the signals for the specified period
				oSignal = CType(mcolSignals(oPeriod), CVotingSignals.TypeSignals)
				Dim tTmpStats As New EldeLin.TSTATS
				tStats = tTmpStats
				' The date is turned into a record index in oDP, and the signal stats are then
				' worked out at that bar.
				nRec = oDP.FindRecordByDate(dDate)
				oSignal.CalcSignalStats(oDP, nRec, bAllStrategies, tStats)
			End If

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub
	''' <summary>
	''' nIndex is a flat index over the tracks of every period whose periodicity is higher, or equal
	''' with a compression at least as large. Periods are visited in collection order, and each
	''' period's track count is subtracted until the index falls inside one. Example: qualifying
	''' periods with 3 and then 5 tracks and nIndex 4 give 4-3=1, so track 1 of the second period is
	''' read.
	''' </summary>
	Public Overrides Sub TrackStatistics(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef t_Stats As EldeLin.TypeSysStats)
		Dim oSignals As TypeSignals
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim i As Integer
			' Starts from an empty TypeSysStats, which is what the caller gets when no qualifying
			' track matches the index.
			t_Stats = New EldeLin.TypeSysStats
			For i = 0 To mcolSignals.Count - 1
				oSignals = CType(mcolSignals.GetByIndex(i), CVotingSignals.TypeSignals)
				If oSignals.nPeriodicity > nPeriodicity Or (oSignals.nPeriodicity = nPeriodicity And oSignals.nCompression >= nCompression) Then
					If nIndex - oSignals.nNumTracks < 0 Then
						With oSignals.atTracks(nIndex)
							' Prefers the stats saved for this backtest end date. If none is
							' stored, it falls back to the track's current stats.
							If .colDynamicStats.TryGetValue(dBTEndDate, t_Stats) = False Then
								t_Stats = .tStats
							End If
						End With
						Exit For
					Else
						nIndex -= oSignals.nNumTracks
					End If
				End If
			Next i

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub
	''' <summary>
	''' Appends a space and the suffix to each track's system name for the period. It is not
	''' idempotent: a second call appends the suffix again. It has no exception wrapper, so errors
	''' reach the caller.
	''' </summary>
	Friend Sub RenameTracks(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sSuffix As String)
		Dim oPeriod As String
		Dim oSignals As TypeSignals
		Dim i As Integer

		oPeriod = (New OSUtility.CPeriod(nPeriodicity, nCompression)).Key
		If mcolSignals.ContainsKey(oPeriod) = True Then  'calc the features for the specified period
			oSignals = CType(mcolSignals(oPeriod), CVotingSignals.TypeSignals)
			For i = 0 To oSignals.nNumTracks - 1
				With oSignals.atTracks(i)
					.sSystem = .sSystem & " " & sSuffix
				End With
			Next i
		End If

	End Sub
	''' <summary>
	''' Like RenameTracks, but appends the suffix to both the long and short name of each filter of
	''' the period.
	''' </summary>
	Friend Sub RenameFilters(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sSuffix As String)
		Dim oPeriod As String
		Dim oSignals As TypeSignals
		Dim i As Integer

		oPeriod = (New OSUtility.CPeriod(nPeriodicity, nCompression)).Key
		If mcolSignals.ContainsKey(oPeriod) = True Then  'calc the features for the specified period
			oSignals = CType(mcolSignals(oPeriod), CVotingSignals.TypeSignals)
			For i = 0 To oSignals.nNumFilters - 1
				With oSignals.atFilters(i)
					.sName &= " " & sSuffix
					.sShortName &= " " & sSuffix
				End With
			Next i
		End If

	End Sub
	''' <summary>
	''' Delegates to the period's own CalcStatistics with the backtest and forward-test record
	''' ranges; an unknown period is silently ignored.
	''' </summary>
	Public Overrides Sub CalcVotedStatistics(ByVal oDP As EldeLin.CNSDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As EldeLin.INSSymbol, ByVal oProfitData As EldeLin.IProfitData, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nRec As Integer, ByVal nBegBT As Integer, ByVal nLenBT As Integer, ByVal nBegFT As Integer, ByVal nLenFT As Integer, ByVal bAllStrategies As Boolean, ByRef tAnalyzeSettings As EldeLin.TypeAnalyzeSettings)
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim oSignal As TypeSignals
			Dim oPeriod As String = New OSUtility.CPeriod(nPeriodicity, nCompression).Key

			If mcolSignals.ContainsKey(oPeriod) = True Then  'calc the features for the specified period
				oSignal = CType(mcolSignals(oPeriod), CVotingSignals.TypeSignals)
				oSignal.CalcStatistics(oDP, nNumBarsPerYear, oSymbol, oProfitData, nRec, nBegBT, nLenBT, nBegFT, nLenFT, bAllStrategies, tAnalyzeSettings)
			End If

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub
	''' <summary>
	''' Replaces the period's stored voted stats with the caller's; an unknown period is silently
	''' ignored.
	''' </summary>
	Public Overrides Sub SetVotedStatistics(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef tStats As EldeLin.TSTATS)
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim oSignal As TypeSignals
			Dim oPeriod As String = New OSUtility.CPeriod(nPeriodicity, nCompression).Key

			If mcolSignals.ContainsKey(oPeriod) = True Then  'calc the features for the specified period
				oSignal = CType(mcolSignals(oPeriod), CVotingSignals.TypeSignals)
				oSignal.tStats = tStats
			End If

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub
	''' <summary>
	''' Finds the track with the same flat-index walk as TrackStatistics and recomputes its profit
	''' stats over the backtest range only. The result is stamped with dBTEndDate and stored under
	''' that date, so TrackStatistics can later return it for that date.
	''' </summary>
	Public Overrides Sub CalcTrackStatistics(ByVal oDP As EldeLin.CNSDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As EldeLin.INSSymbol, ByVal oProfitData As EldeLin.IProfitData, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal nRec As Integer, ByVal nBegBT As Integer, ByVal nLenBT As Integer, ByVal nBegFT As Integer, ByVal nLenFT As Integer)
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim i As Integer
			Dim oSignals As TypeSignals

			For i = 0 To mcolSignals.Count - 1
				oSignals = CType(mcolSignals.GetByIndex(i), CVotingSignals.TypeSignals)
				If oSignals.nPeriodicity > nPeriodicity Or _
					(oSignals.nPeriodicity = nPeriodicity And oSignals.nCompression >= nCompression) Then
					If nIndex - oSignals.nNumTracks < 0 Then
						With oSignals.atTracks(nIndex)
							.CalcProfitStats(oDP, nNumBarsPerYear, oSymbol, oProfitData, nBegBT, nLenBT)
							.tStats.dBTEndDate = dBTEndDate
							' Any earlier entry for the same end date is removed first, so Add
							' never meets an existing key and the newest stats replace the old
							' ones.
							If .colDynamicStats.ContainsKey(dBTEndDate) = True Then
								.colDynamicStats.Remove(dBTEndDate)
							End If
							.colDynamicStats.Add(dBTEndDate, .tStats)
						End With
						Exit For
					Else
						nIndex -= oSignals.nNumTracks
					End If
				End If
			Next i

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub
	''' <summary>
	''' Same lookup and date-keyed storage as CalcTrackStatistics, but the caller's stats are stored
	''' as given instead of being recomputed. Only the end date is overwritten on them.
	''' </summary>
	Public Overrides Sub SetTrackStatistics(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByRef tSysStats As EldeLin.TypeSysStats)
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim i As Integer
			Dim oSignals As TypeSignals

			For i = 0 To mcolSignals.Count - 1
				oSignals = CType(mcolSignals.GetByIndex(i), CVotingSignals.TypeSignals)
				If oSignals.nPeriodicity > nPeriodicity Or _
					(oSignals.nPeriodicity = nPeriodicity And oSignals.nCompression >= nCompression) Then
					If nIndex - oSignals.nNumTracks < 0 Then
						With oSignals.atTracks(nIndex)
							.tStats = tSysStats
							.tStats.dBTEndDate = dBTEndDate
							If .colDynamicStats.ContainsKey(dBTEndDate) = True Then
								.colDynamicStats.Remove(dBTEndDate)
							End If
							.colDynamicStats.Add(dBTEndDate, .tStats)
						End With
						Exit For
					Else
						nIndex -= oSignals.nNumTracks
					End If
				End If
			Next i

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub
	''' <summary>
	''' Converts the period's vote line from one data provider to another using the
	''' cheating-prevention and tolerance options. The signal's own data is then converted with the
	''' target symbol and commissions.
	''' </summary>
	Public Overrides Sub ConvertVoteLine(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As EldeLin.CNSDPBase, ByVal oDPTo As EldeLin.CNSDPBase, ByVal oSymbolTo As EldeLin.INSSymbol, ByRef tCommissions As EldeLin.TypeTradeCommissions, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim oSignal As TypeSignals
			Dim oPeriod As String = New OSUtility.CPeriod(nPeriodicity, nCompression).Key

			If mcolSignals.ContainsKey(oPeriod) = True Then  'calc the features for the specified period
				oSignal = CType(mcolSignals(oPeriod), CVotingSignals.TypeSignals)
				oSignal.tVoteLine.Convert(oDPFrom, oDPTo, bPreventCheating, bSignalsOnly, nToleranceBefore, nToleranceAfter)
				oSignal.Convert(oDPFrom, oDPTo, oSymbolTo, tCommissions)
			End If

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub
	''' <summary>
	''' Converts only the tracks whose own periodicity and compression equal the requested ones;
	''' other tracks held under this period's entry are left as they are.
	''' </summary>
	Public Overrides Sub ConvertTracks(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As EldeLin.CNSDPBase, ByVal oDPTo As EldeLin.CNSDPBase, ByVal bPreventCheating As Boolean, ByVal bSignalsOnly As Boolean, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer)
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim oSignal As TypeSignals
			Dim oPeriod As String = New OSUtility.CPeriod(nPeriodicity, nCompression).Key
			Dim i As Integer

			If mcolSignals.ContainsKey(oPeriod) = True Then  'calc the features for the specified period
				' With Option Strict Off the CNSDPBase arguments are narrowed to COTDPBase at run
				' time. A provider that is not a COTDPBase raises InvalidCastException, which then
				' goes to the exception filter.
				Dim oSourceDP, oDestinDP As EldeLin.COTDPBase
				oSourceDP = oDPFrom
				oDestinDP = oDPTo
				oSignal = CType(mcolSignals(oPeriod), CVotingSignals.TypeSignals)
				For i = 0 To oSignal.nNumTracks - 1
					With oSignal.atTracks(i)
						If .nPeriodicity = nPeriodicity And .nCompression = nCompression Then
							.Convert(oSourceDP, oDestinDP, bPreventCheating, bSignalsOnly, nToleranceBefore, nToleranceAfter)
						End If
					End With
				Next i
			End If

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub
	Public Overrides Sub ConvertFilters(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal oDPFrom As EldeLin.CNSDPBase, ByVal oDPTo As EldeLin.CNSDPBase, ByVal bPreventCheating As Boolean, ByVal bPreviousBar As Boolean)
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim oSignal As TypeSignals
			Dim oPeriod As String = New OSUtility.CPeriod(nPeriodicity, nCompression).Key
			Dim i As Integer

			If mcolSignals.ContainsKey(oPeriod) = True Then  'calc the features for the specified period
				Dim oSourceDP, oDestinDP As EldeLin.COTDPBase
				oSourceDP = oDPFrom
				oDestinDP = oDPTo
				oSignal = CType(mcolSignals(oPeriod), CVotingSignals.TypeSignals)
				' The voted filter is converted first and then each individual filter, all with
				' the same providers and options.
				oSignal.tVotedFilter.Convert(oSourceDP, oDestinDP, bPreventCheating, bPreviousBar)
				For i = 0 To oSignal.nNumFilters - 1
					oSignal.atFilters(i).Convert(oSourceDP, oDestinDP, bPreventCheating, bPreviousBar)
				Next i
			End If

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub


	''' <summary>
	''' Turns the destination into a copy of this object's symbol identity, vote flag, last backtest
	''' date and per-period signals. The destination must really be a CVotingSignals, because the
	''' cast fails otherwise. Its period collection is cleared first, so nothing from before
	''' remains.
	''' </summary>
	Public Overrides Sub CopyTo(ByVal oDestSignals As EldeLin.CVotingSignalsBase, ByVal bTracks As Boolean, ByVal bVote As Boolean, ByVal bFilter As Boolean)
		Dim oSignals1, oSignals2 As TypeSignals
		Dim sMsg As String

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim i As Integer
			Dim oDest As CVotingSignals

			oDest = CType(oDestSignals, CVotingSignals)
			oDest.SetSymbol(msSymbol)
			oDest.SetCountry(msCountry)
			oDest.SetExchange(msExchange)
			oDest.SetSymbolType(mnSymbolType)
			oDest.VotedPassed = mbVotePassed
			oDest.mdLastBackTestDate = mdLastBackTestDate
			oDest.mcolSignals.Clear()
			For i = 0 To mcolSignals.Count - 1
				oSignals1 = CType(mcolSignals.GetByIndex(i), CVotingSignals.TypeSignals)
				' Each period gets a new TypeSignals with the same periodicity and compression.
				' The flags choose whether tracks, vote data and filters are copied into it, and
				' it is added under the source's key.
				oSignals2 = New TypeSignals(oSignals1.nPeriodicity, oSignals1.nCompression)
				oSignals1.CopyTo(oSignals2, bTracks, bVote, bFilter)
				' Only entries with a real signal (neither NONE nor NO_DATA) are tagged with the
				' destination's UniqueID. When that ID is empty, the copied strategy name is left
				' as CopyTo set it; entries without a signal have the name cleared.
				If oSignals1.tStats.sig <> EldeLin.enuTSTATS_Signal.NONE And oSignals1.tStats.sig <> EldeLin.enuTSTATS_Signal.NO_DATA Then
					If oDestSignals.UniqueID.Length > 0 Then oSignals2.tStats.sStrategy = oDestSignals.UniqueID  'used to link strategies back to a specific signal
				Else
					oSignals2.tStats.sStrategy = ""
				End If
				oDest.mcolSignals.Add(mcolSignals.GetKey(i), oSignals2)
			Next i

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try

	End Sub
	''' <summary>
	''' Merges the record range from nStartRec to nEndRec of a source with the same layout into this
	''' object. Period entries are paired by position, not by key, and nothing happens if the period
	''' counts differ. The child tree is merged afterwards and only when the lengths match, so
	''' periods can be merged while children are skipped.
	''' </summary>
	Public Overrides Sub Merge(ByVal oSourceSignals As EldeLin.CVotingSignalsBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)
		Dim oSignals2 As TypeSignals
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try

			Dim i As Integer
			Dim oSource As CVotingSignals

			oSource = CType(oSourceSignals, CVotingSignals)
			If mcolSignals.Count <> oSource.mcolSignals.Count Then Exit Sub
			For i = 0 To mcolSignals.Count - 1
				With CType(mcolSignals.GetByIndex(i), CVotingSignals.TypeSignals)
					oSignals2 = CType(oSource.mcolSignals.GetByIndex(i), CVotingSignals.TypeSignals)
					.Merge(oSignals2, nStartRec, nEndRec, bOverwriteEntireSection)
				End With
			Next i

			If maoTree.Length <> oSource.maoTree.Length Then Exit Sub
			For i = 0 To maoTree.Length - 1
				maoTree(i).Merge(oSource.maoTree(i), nStartRec, nEndRec, bOverwriteEntireSection)
			Next i

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try

	End Sub
	''' <summary>
	''' The getter reports the size of the child tree.
	''' </summary>
	Public Overrides Property NumChildSignals() As Integer
		Get
			Dim sMsg As String = ""

			'Wrap this function in the native exception handler, then use VB's error handler
			Try
				Return maoTree.Length
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			End Try
		End Get
		Set(ByVal nNumTracks As Integer)
			' ReDim Preserve keeps existing children up to the new size. New slots start as
			' Nothing and shrinking drops trailing children; a value of 0 gives an empty array
			' because the upper bound becomes -1. The setter has no exception wrapper.
			ReDim Preserve maoTree(nNumTracks - 1)
		End Set
	End Property

	Public Overrides Property ChildSignals(ByVal nIndex As Integer) As EldeLin.CVotingSignalsBase
		Get
			Dim sMsg As String = ""

			'Wrap this function in the native exception handler, then use VB's error handler
			Try
				' An index outside the tree raises an exception that goes to the filter; in that
				' case the getter returns Nothing.
				ChildSignals = maoTree(nIndex)
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			End Try
		End Get
		Set(ByVal oChildSignals As EldeLin.CVotingSignalsBase)
			maoTree(nIndex) = oChildSignals
		End Set
	End Property

	''' <summary>
	''' Leaves the caller's array untouched and returns 0 when there are no aligned signals.
	''' Otherwise it resizes the array to exactly the count, fills it from the collection's values
	''' in their enumeration order, and returns the count.
	''' </summary>
	Public Overrides Function GetAlignedSignals(ByRef aoAlignSignals() As EldeLin.CVotingSignalsBase) As Integer
		Dim sMsg As String = ""

		'Wrap this function in the native exception handler, then use VB's error handler
		Try
			If mcolAlignSignals.Count = 0 Then
				Return 0
			Else
				ReDim aoAlignSignals(mcolAlignSignals.Count - 1)
				mcolAlignSignals.Values.CopyTo(aoAlignSignals, 0)
				Return mcolAlignSignals.Count
			End If
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(GetExceptionPointers, sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Function

End Class
