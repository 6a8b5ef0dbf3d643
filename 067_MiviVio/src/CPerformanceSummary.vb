' Builds performance-summary rows from backtest and forward-test order statistics and hands them
' to Crystal reports or to CSV log files. The DAO results database is set first, either by the
' constructor or by SetResultsDatabase. Initialize then stores the report options, checks that
' some strategy has orders, and creates the schema-backed DataSet moStats. The report and log
' methods fill moStats through SetupStrategySummary or SetupSymbolSummary, which call
' SetupSummaryData and SetupSummaryRow once per trade direction. GenerateReport does nothing while
' moStats is Nothing, which is the case until Initialize reaches its successful end.
Imports EldeLin
Imports OSUtility.CProfile
Imports OSUtility.modUtilityMain
Imports CrystalDecisions.CrystalReports.Engine

'''<summary>
''' The Performance Summary report is designed to provide succinct performance data for each individual strategy, any selected set of strategies (portfolio)
''' and each profile symbol evaluated for those strategies.
'''</summary>
<Microsoft.VisualBasic.ComClass("82D814C8-6DD0-469A-ACE3-E26EACAE1B1B", "A2D0F93A-49B3-4B0C-A0D0-5E5604A14B95")>
Public Class CPerformanceSummary
    'xsd containing the DataSet schema
    Private Const STATS_DS_SCHEMA_NAME As String = "Performance_Summary.xsd"

    'default dataset name
    Private Const STATS_DS_NAME As String = "Performance_Summary"

    ''' <summary>
    ''' Used as the title parameter and as the ShowReport title; only the strategy report swaps in a
    ''' DSS variant, and only for the parameter.
    ''' </summary>
    Private Const REPORT_TITLE As String = "Performance Summary Report"

    ' reference to full path and file name for file to use for current database
    Private moDBResults As dao.Database

    ' profile identifier
    Private msProfileName As String

    ' active script ID
    Private msActiveList As String

    ' array of strategy names as specified by user
    Private masStrategyNames() As String

    ' best strategy name
    Private msBestStrategy As String

    ' periodicity of data
    Private mnPeriodicity As enuPeriodicity

    ' compression of data
    Private mnCompression As Short

    ' report settings structure
    Private mtSettings As TypeAnalyzeSettings

    ' string containing results
    Private moStats As DataSet

	''' <summary>
	''' COM creation needs a public constructor with no parameters; SetResultsDatabase must follow.
	''' </summary>
	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Convenience constructor for callers outside COM that already hold the results database.
	''' </summary>
	Public Sub New(ByVal oDBResults As dao.Database)
		MyBase.New()
		SetResultsDatabase(oDBResults)
	End Sub

	''' <summary>
	''' Stores the DAO database that every COrders created in this class reads from, so it must be
	''' set before Initialize, which builds COrders with it.
	''' </summary>
	Public Sub SetResultsDatabase(ByVal oDBResults As dao.Database)

		Dim sProcName As String = String.Empty

		Try
			moDBResults = oDBResults
		Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
			' The When filter decides whether this handler runs; if it returns False the exception
			' leaves the method uncaught.
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
		End Try

	End Sub
	''' <summary>
	''' Returns False when the strategy array is Nothing or empty, when no strategy has any orders,
	''' or when a filtered exception is logged, because the function result is never set on those
	''' paths; only a successful pass creates moStats and returns True.
	''' </summary>
	Public Function Initialize(ByVal nWhatList As enuScanList, ByVal sProfileName As String, ByRef asStrategyNames() As String, ByVal sBestStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean

		Dim sProcName As String = String.Empty

		Try
			' An empty active list is used when the profile itself is scanned. Otherwise the list
			' is read from the LanraFen section of the profile ini.
			msActiveList = If(nWhatList = enuScanList.enuScanListAll, String.Empty, goProfileIni.LoadData("LanraFen", "ActiveList", String.Empty))

			msProfileName = sProfileName
			masStrategyNames = asStrategyNames

			' An empty best-strategy name falls back to "All Strategies", the same name used for
			' the aggregate rows built in SetupStrategySummary and SetupSymbolSummary.
			If sBestStrategy.Length > 0 Then
				msBestStrategy = sBestStrategy
			Else
				msBestStrategy = "All Strategies"
			End If

			mnPeriodicity = nPeriodicity
			mnCompression = nCompression

			mtSettings = tSettings

			If Not (masStrategyNames Is Nothing) Then
				If masStrategyNames.Length > 0 Then

					'Make sure we have data
					Dim oOrders As COrders = New COrders(moDBResults)
					' Starts True and stays True only if every strategy has no orders; with
					' strategy A at 0 orders and B at 5, True And True gives True, then True And
					' False gives False, so the report goes ahead.
					Dim bNoTrades As Boolean = True
					Dim ii As Integer

					' One COrders object is reused, and each Initialize and LoadOrders pair
					' replaces the previously loaded strategy before it is counted.
					For ii = 0 To masStrategyNames.Length - 1
						oOrders.Initialize(masStrategyNames(ii), mtSettings, msActiveList)
						oOrders.LoadOrders(mnPeriodicity, mnCompression)
						bNoTrades = bNoTrades And (oOrders.NumOrders(enuTradeTypes.enuBoth) <= 0)
					Next

					oOrders.Dispose()

					If bNoTrades Then
						Initialize = False
						Exit Function
					End If

					' The DataSet is created only after trades are confirmed, so a Nothing moStats
					' signals a failed or skipped Initialize to GenerateReport.
					moStats = New DataSet(STATS_DS_NAME)
					CCrystalUtils.SetFromXMLSchema(moStats, STATS_DS_SCHEMA_NAME)

					Initialize = True
				End If
			End If

		Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
		End Try

	End Function

	''' <summary>
	''' The strategy-summary type goes to the Crystal report; every other value opens the per-symbol
	''' dialog, and bPrint is used only on the strategy path.
	''' </summary>
	Public Sub GenerateReport(ByVal bPrint As Boolean, ByVal nReportType As enuReportTypes)

		Dim sProcName As String = String.Empty

		Try
			If moStats Is Nothing Then
				Exit Sub
			End If

			If nReportType = enuReportTypes.enuStrategyPerformanceSummary Then
				GenerateStrategySummary(bPrint)
			Else
				GenerateSymbolSummary()
			End If

		Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
		End Try

	End Sub

	''' <summary>
	''' Builds a report for one symbol, first clearing all tables, because the Setup methods only
	''' add rows and earlier rows in the shared moStats would otherwise remain. Unlike the strategy
	''' report, it has no DSS title variant.
	''' </summary>
	Friend Function GetSymbolReport(ByVal sSymbol As String) As CReportPerformanceSummary
		Dim oRpt As CReportPerformanceSummary

		oRpt = New CReportPerformanceSummary

		Dim oTbl As DataTable
		For Each oTbl In moStats.Tables
			oTbl.Rows.Clear()
		Next oTbl

		SetupSymbolSummary(sSymbol)
		CCrystalUtils.SetDataSources(oRpt, moStats)

		'Set the Performance Summary Parameter Fields that are needed for printing
		oRpt.SetParameterValue("REPORT_TITLE", REPORT_TITLE)
		oRpt.SetParameterValue("PROFILE_NAME", msProfileName)
		oRpt.SetParameterValue("PERIODICITY", GetPeriod(mnPeriodicity, mnCompression).DescriptionNiceCaseTL)
		oRpt.SetParameterValue("STRATEGY_NAME", msBestStrategy)
		oRpt.SetParameterValue("SYMBOL", sSymbol)
		oRpt.SetParameterValue("REPORT_ON", "Symbol-Strategy")

		GetSymbolReport = oRpt

	End Function

	''' <summary>
	''' The column order matches the fields written by LogStrategySummaryPerformance, so the header
	''' and records line up; with bAppend False any existing file is overwritten.
	''' </summary>
	Public Sub LogStrategySummaryPerformanceHeader(ByVal sPath As String, ByVal bAppend As Boolean)

		Dim sProcName As String = String.Empty

		Try
			Dim sHdr As String = """Direction"",""BTTotalTrades"",""BTProfitableTrades"",""BTAvgHitRate"",""BTAvgNetProfitSymbol"",""BTAvgNetProfitTrade"",""BTAvgTradeLength"",""FTTotalTrades"",""FTProfitableTrades"",""FTAvgHitRate"",""FTAvgNetProfitSymbol"",""FTAvgNetProfitTrade"",""FTAvgTradeLength"",""Description""" & vbCrLf

			If bAppend Then
				System.IO.File.AppendAllText(sPath, sHdr)
			Else
				System.IO.File.WriteAllText(sPath, sHdr)
			End If

		Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
		End Try

	End Sub

	''' <summary>
	''' Fills the summary tables, then appends one CSV line with the row whose Item matches the
	''' strategy for the requested direction. Values are passed through CSng and then CStr. Double
	''' quotes in the description become apostrophes so the quoted field stays whole, e.g. He said
	''' "hi" is written as He said 'hi'. A direction other than Both, Longs or Shorts returns
	''' without writing anything.
	''' </summary>
	Public Sub LogStrategySummaryPerformance(ByVal sPath As String, ByVal sStrategy As String, ByVal nDirection As EldeLin.enuTradeTypes, ByVal sDescription As String)

		Dim sProcName As String = String.Empty

		Try
			Dim oSummTbl As DataTable
			Dim sRecord As String = ""
			Dim sDirection As String
			Dim nOrderType As EldeLin.enuTradeTypes

			' An empty or Nothing strategy maps to "All Strategies", which matches the Item text
			' of the aggregate row written by SetupStrategySummary.
			If sStrategy Is Nothing OrElse sStrategy = "" Then sStrategy = "All Strategies"
			If sDescription Is Nothing Then sDescription = ""

			' The tables are not cleared here, so each call adds a new set of rows on top of what
			' moStats already holds.
			SetupStrategySummary()

			'select the order type (to use the correct data table) BOTH/Long/Short
			nOrderType = nDirection

			Select Case nOrderType
				Case EldeLin.enuTradeTypes.enuBoth
					oSummTbl = moStats.Tables("Perf_Summ_Both")
					sDirection = "Both"
				Case EldeLin.enuTradeTypes.enuLongs
					oSummTbl = moStats.Tables("Perf_Summ_Longs")
					sDirection = "Long"
				Case EldeLin.enuTradeTypes.enuShorts
					oSummTbl = moStats.Tables("Perf_Summ_Shorts")
					sDirection = "Short"
				Case Else
					Exit Sub
			End Select

			Dim oRow As DataRow
			' Matching is an exact comparison on Item; because sRecord is reassigned on each
			' match, the last matching row is the one written.
			For Each oRow In oSummTbl.Rows
				If CStr(oRow.Item("Item")) = sStrategy Then

					sRecord = """" & sDirection & """,""" & CStr(CSng(oRow.Item("BTTotalTrades"))) & """,""" & CStr(CSng(oRow.Item("BTProfitableTrades"))) & """,""" & CStr(CSng(oRow.Item("BTAvgHitRate"))) & """,""" & CStr(CSng(oRow.Item("BTAvgNetProfitSymbol"))) & """,""" & CStr(CSng(oRow.Item("BTAvgNetProfitTrade"))) & """,""" & CStr(CSng(oRow.Item("BTAvgTradeLength"))) & """,""" & CStr(CSng(oRow.Item("FTTotalTrades"))) & """,""" & CStr(CSng(oRow.Item("FTProfitableTrades"))) & """,""" & CStr(CSng(oRow.Item("FTAvgHitRate"))) & """,""" & CStr(CSng(oRow.Item("FTAvgNetProfitSymbol"))) & """,""" & CStr(CSng(oRow.Item("FTAvgNetProfitTrade"))) & """,""" & CStr(CSng(oRow.Item("FTAvgTradeLength"))) & """,""" & sDescription.Replace("""", "'") & """" & vbCrLf

				End If
			Next oRow

			' With no matching row, a not-found line is appended instead, so every call that
			' passes the direction check adds exactly one line.
			If sRecord = "" Then
				sRecord = "Strategy '" & sStrategy & "' not found!" & vbCrLf
			End If

			System.IO.File.AppendAllText(sPath, sRecord)

		Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
		End Try

	End Sub

	''' <summary>
	''' Rebuilds the strategy tables from empty and shows or prints the report, labelling it with
	''' all symbols and the best-strategy name.
	''' </summary>
	Private Sub GenerateStrategySummary(ByVal bPrint As Boolean)

		Dim oRpt As CReportPerformanceSummary
		oRpt = New CReportPerformanceSummary
		Dim oTbl As DataTable
		For Each oTbl In moStats.Tables
			oTbl.Rows.Clear()
		Next oTbl
		SetupStrategySummary()
		CCrystalUtils.SetDataSources(oRpt, moStats)

		'Set the Performance Summary Parameter Fields that are needed for printing
		If mtSettings.bDSSEnabled Then
			oRpt.SetParameterValue("REPORT_TITLE", "Performance Summary Report (DSS)")
		Else
			oRpt.SetParameterValue("REPORT_TITLE", REPORT_TITLE)
		End If
		oRpt.SetParameterValue("PROFILE_NAME", msProfileName)
		oRpt.SetParameterValue("PERIODICITY", GetPeriod(mnPeriodicity, mnCompression).DescriptionNiceCaseTL)
		oRpt.SetParameterValue("STRATEGY_NAME", msBestStrategy)
		oRpt.SetParameterValue("SYMBOL", "ALL SYMBOLS")
		oRpt.SetParameterValue("REPORT_ON", "Strategy")

		' The base REPORT_TITLE is passed here even when DSS is enabled; only the report parameter
		' carries the DSS wording.
		CCrystalUtils.ShowReport(oRpt, enuReportTypes.enuStrategyPerformanceSummary, REPORT_TITLE, Nothing, bPrint, True)

	End Sub
	''' <summary>
	''' Collects the symbol list across all strategies and opens the symbol dialog modally, passing
	''' this object in. The dialog is disposed only after it closes.
	''' </summary>
	Private Sub GenerateSymbolSummary()

		Dim oRpt As frmSymbolReport
		oRpt = New frmSymbolReport

		Dim asSymbols() As String
		Dim oOrders As COrders
		oOrders = New COrders(moDBResults)
		oOrders.Initialize("All Strategies", mtSettings, msActiveList)
		asSymbols = oOrders.GetSymbols(mnPeriodicity, mnCompression)
		oOrders.Dispose()

		oRpt.Initialize(Me, asSymbols)

		oRpt.ShowDialog()
		oRpt.Dispose()

	End Sub

	''' <summary>
	''' For each of Both, Longs and Shorts it adds one aggregate row, then one row per strategy,
	''' then one best-strategy row to the matching AVG table. With two strategies, each direction
	''' table gets 3 rows and each AVG table gets 1. Each Initialize and LoadOrders pair must come
	''' before its SetupSummaryData calls, because the rows read whatever the shared COrders last
	''' loaded.
	''' </summary>
	Private Sub SetupStrategySummary()
		Dim oOrders As COrders
		oOrders = New COrders(moDBResults)

		oOrders.Initialize("All Strategies", mtSettings, msActiveList)
		oOrders.LoadOrders(mnPeriodicity, mnCompression)

		'set "all" strategy summary data
		SetupSummaryData(moStats.Tables("Perf_Summ_Both"), oOrders, EldeLin.enuTradeTypes.enuBoth, "All Strategies", "", False)
		SetupSummaryData(moStats.Tables("Perf_Summ_Longs"), oOrders, EldeLin.enuTradeTypes.enuLongs, "All Strategies", "", False)
		SetupSummaryData(moStats.Tables("Perf_Summ_Shorts"), oOrders, EldeLin.enuTradeTypes.enuShorts, "All Strategies", "", False)

		'set summary data for each strategy
		Dim iStrat As Integer
		Dim sStrategy As String
		For iStrat = 0 To masStrategyNames.Length - 1
			sStrategy = masStrategyNames(iStrat)
			oOrders.Initialize(sStrategy, mtSettings, msActiveList)
			oOrders.LoadOrders(mnPeriodicity, mnCompression)

			SetupSummaryData(moStats.Tables("Perf_Summ_Both"), oOrders, EldeLin.enuTradeTypes.enuBoth, sStrategy, "", False)
			SetupSummaryData(moStats.Tables("Perf_Summ_Longs"), oOrders, EldeLin.enuTradeTypes.enuLongs, sStrategy, "", False)
			SetupSummaryData(moStats.Tables("Perf_Summ_Shorts"), oOrders, EldeLin.enuTradeTypes.enuShorts, sStrategy, "", False)
		Next

		oOrders.Initialize(msBestStrategy, mtSettings, msActiveList)
		oOrders.LoadOrders(mnPeriodicity, mnCompression)
		SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Both"), oOrders, EldeLin.enuTradeTypes.enuBoth, msBestStrategy, "", False)
		SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Longs"), oOrders, EldeLin.enuTradeTypes.enuLongs, msBestStrategy, "", False)
		SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Shorts"), oOrders, EldeLin.enuTradeTypes.enuShorts, msBestStrategy, "", False)

		oOrders.Dispose()

	End Sub

	''' <summary>
	''' Same row layout as SetupStrategySummary, but every figure is limited to sSymbol and Item is
	''' written as symbol-strategy.
	''' </summary>
	Private Sub SetupSymbolSummary(ByVal sSymbol As String)
		Dim oOrders As COrders
		oOrders = New COrders(moDBResults)

		oOrders.Initialize("All Strategies", mtSettings, msActiveList)
		oOrders.LoadOrders(mnPeriodicity, mnCompression)

		'set "all" strategy summary data
		SetupSummaryData(moStats.Tables("Perf_Summ_Both"), oOrders, EldeLin.enuTradeTypes.enuBoth, "All Strategies", sSymbol, True)
		SetupSummaryData(moStats.Tables("Perf_Summ_Longs"), oOrders, EldeLin.enuTradeTypes.enuLongs, "All Strategies", sSymbol, True)
		SetupSummaryData(moStats.Tables("Perf_Summ_Shorts"), oOrders, EldeLin.enuTradeTypes.enuShorts, "All Strategies", sSymbol, True)

		'set summary data for each strategy
		Dim iStrat As Integer
		Dim sStrategy As String
		For iStrat = 0 To masStrategyNames.Length - 1
			sStrategy = masStrategyNames(iStrat)
			oOrders.Initialize(sStrategy, mtSettings, msActiveList)
			oOrders.LoadOrders(mnPeriodicity, mnCompression)

			SetupSummaryData(moStats.Tables("Perf_Summ_Both"), oOrders, EldeLin.enuTradeTypes.enuBoth, sStrategy, sSymbol, True)
			SetupSummaryData(moStats.Tables("Perf_Summ_Longs"), oOrders, EldeLin.enuTradeTypes.enuLongs, sStrategy, sSymbol, True)
			SetupSummaryData(moStats.Tables("Perf_Summ_Shorts"), oOrders, EldeLin.enuTradeTypes.enuShorts, sStrategy, sSymbol, True)

		Next

		oOrders.Initialize(msBestStrategy, mtSettings, msActiveList)
		oOrders.LoadOrders(mnPeriodicity, mnCompression)
		SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Both"), oOrders, EldeLin.enuTradeTypes.enuBoth, msBestStrategy, sSymbol, True)
		SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Longs"), oOrders, EldeLin.enuTradeTypes.enuLongs, msBestStrategy, sSymbol, True)
		SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Shorts"), oOrders, EldeLin.enuTradeTypes.enuShorts, msBestStrategy, sSymbol, True)

		oOrders.Dispose()

	End Sub

	''' <summary>
	''' Item holds the strategy alone, or the symbol, a hyphen and the strategy when bSymbolBased is
	''' set; for example, symbol ABC and strategy Trend give ABC-Trend. The row is filled before it
	''' is added to the table.
	''' </summary>
	Private Sub SetupSummaryData(ByVal oTable As DataTable, ByVal oOrders As COrders, ByVal nOrderType As enuTradeTypes, ByVal sStrategy As String, ByVal sSymbol As String, ByVal bSymbolBased As Boolean)

		Dim oRow As DataRow
		Dim sDescription As String

		If bSymbolBased Then
			sDescription = sSymbol & "-" & sStrategy
		Else
			sDescription = sStrategy
		End If

		oRow = oTable.NewRow
		oRow.Item("Item") = sDescription
		SetupSummaryRow(oRow, oOrders, nOrderType, sSymbol)

		oTable.Rows.Add(oRow)

	End Sub

	''' <summary>
	''' Fills the same six metrics twice, first for the backtest period and then for the
	''' forward-test period, all filtered by sSymbol and nOrderType. The strategy summaries pass an
	''' empty symbol here.
	''' </summary>
	Private Sub SetupSummaryRow(ByVal oRow As DataRow, ByVal oOrders As COrders, ByVal nOrderType As enuTradeTypes, ByVal sSymbol As String)
		With oOrders
			'Backtest tranche of info
			oRow.Item("BTTotalTrades") = .NumberofTrades(sSymbol, EldeLin.enuTestPeriod.enuBackTest, nOrderType)
			oRow.Item("BTProfitableTrades") = .ProfitableTrades(sSymbol, EldeLin.enuTestPeriod.enuBackTest, nOrderType)
			oRow.Item("BTAvgHitRate") = .AverageHitRate(sSymbol, EldeLin.enuTestPeriod.enuBackTest, nOrderType)
			oRow.Item("BTAvgNetProfitSymbol") = .AverageNetProfitPctSymbol(sSymbol, EldeLin.enuTestPeriod.enuBackTest, nOrderType)
			oRow.Item("BTAvgNetProfitTrade") = .AverageNetProfitPct(sSymbol, EldeLin.enuTestPeriod.enuBackTest, nOrderType)
			oRow.Item("BTAvgTradeLength") = .AverageTradeLength(sSymbol, EldeLin.enuTestPeriod.enuBackTest, nOrderType)

			'Walk Forward tranche of info
			oRow.Item("FTTotalTrades") = .NumberofTrades(sSymbol, EldeLin.enuTestPeriod.enuForwardTest, nOrderType)
			oRow.Item("FTProfitableTrades") = .ProfitableTrades(sSymbol, EldeLin.enuTestPeriod.enuForwardTest, nOrderType)
			oRow.Item("FTAvgHitRate") = .AverageHitRate(sSymbol, EldeLin.enuTestPeriod.enuForwardTest, nOrderType)
			oRow.Item("FTAvgNetProfitSymbol") = .AverageNetProfitPctSymbol(sSymbol, EldeLin.enuTestPeriod.enuForwardTest, nOrderType)
			oRow.Item("FTAvgNetProfitTrade") = .AverageNetProfitPct(sSymbol, EldeLin.enuTestPeriod.enuForwardTest, nOrderType)
			oRow.Item("FTAvgTradeLength") = .AverageTradeLength(sSymbol, EldeLin.enuTestPeriod.enuForwardTest, nOrderType)

		End With
	End Sub

End Class
