' Computes performance statistics for a strategy's orders and presents them either as a report or
' as keyed lists for a CSFData object. A caller first supplies the results database, through the
' constructor or SetResultsDatabase, and then calls Initialize. Initialize loads the orders
' through COrders and builds an empty DataSet from the Performance_Detail schema, and the later
' calls depend on those two objects. Every fill goes through SetupStrategyDetails, which writes
' one row into each of six tables (back-test and forward-test, each for longs, shorts and both) by
' asking COrders for each statistic. The strategy report covers every symbol, while the symbol
' path opens a form that is given this instance, and GetSymbolReport builds a report for one
' symbol.
Option Strict Off

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modOTError
Imports OSUtility

''' <summary>
''' The two GUIDs are the COM class ID and interface ID; changing them breaks COM clients already
''' registered against this class.
''' </summary>
<ComClass("E12A41F8-5C57-4ED5-A030-389931FEA928", "A4793359-8868-4CB6-9A22-DB3DC03CFA19")>
Public Class CPerformanceDetail

    ''' <summary>
    ''' Schema file that SetFromXMLSchema loads; it must define the six BT_/FT_ Perf_Detail tables
    ''' and every column name that AddStatsRow and AddSFData use.
    ''' </summary>
    Const STATS_DS_SCHEMA_NAME As String = "Performance_Detail.xsd"
    Const STATS_DS_NAME As String = "Performance_Detail"
    ''' <summary>
    ''' Used as the report parameter and as the title passed to ShowReport, except that the strategy
    ''' report swaps in a DSS title when DSS is enabled.
    ''' </summary>
    Const REPORT_TITLE As String = "Performance Detail Report"


    'transfer variables
    Dim moDBResults As dao.Database

    ''' <summary>
    ''' Copies of the Initialize arguments, kept so that later report calls can reuse the same
    ''' strategy, period and settings without being passed them again.
    ''' </summary>
    Dim msProfileName As String
    Dim msStrategyName As String
    Dim mnPeriodicity As EldeLin.enuPeriodicity
    Dim mnCompression As Short
    Dim mtSettings As EldeLin.TypeAnalyzeSettings

    'private variables
    Dim moOrders As COrders

    'local DataSet
    Dim moStats As DataSet


    ''' <summary>
    ''' COM creation needs a parameterless constructor, so COM clients must call SetResultsDatabase
    ''' before Initialize.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal oDBResults As dao.Database)
        MyBase.New()
        SetResultsDatabase(oDBResults)
    End Sub
    Public Sub SetResultsDatabase(ByVal oDBResults As dao.Database)

        Dim sSrcMod As String = String.Empty

        Try

            ' The database is only referenced here; Dispose never closes it, so the caller keeps
            ' ownership of it.
            moDBResults = oDBResults

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSrcMod)

            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSrcMod, False)

        End Try
    End Sub
    ''' <summary>
    ''' Only the COrders instance is released here; moStats and the database are left untouched.
    ''' </summary>
    Public Sub Dispose()

        Dim sSrcMod As String = String.Empty

        Try

            If Not moOrders Is Nothing Then
                moOrders.Dispose()
            End If

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSrcMod)

            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSrcMod, False)

        End Try
    End Sub
    Public Function Initialize(ByVal sProfileName As String, _
                                ByVal sStrategyName As String, _
                                ByVal nPeriodicity As EldeLin.enuPeriodicity, _
                                ByVal nCompression As Short, _
                                ByRef tSettings As EldeLin.TypeAnalyzeSettings) As Boolean

        Dim sSrcMod As String = String.Empty

        Try

            msProfileName = sProfileName
            msStrategyName = sStrategyName
            mnPeriodicity = nPeriodicity
            mnCompression = nCompression
            mtSettings = tSettings

            ' An empty or missing strategy name becomes "All Strategies", and that text is also
            ' what appears in the STRATEGY_NAME report parameter.
            If msStrategyName Is Nothing OrElse msStrategyName.Length = 0 Then
                msStrategyName = "All Strategies"
            End If

            'create orders
            moOrders = New COrders(moDBResults)
            ' The third argument is read from the profile settings with an empty default, so a
            ' missing entry passes an empty string rather than failing.
            moOrders.Initialize(msStrategyName, tSettings, goProfileIni.LoadData("LanraFen", "ActiveList", String.Empty))
            ' LoadOrders depends on the strategy and settings given in the Initialize call just
            ' before it, so these two calls must stay in this order.
            moOrders.LoadOrders(mnPeriodicity, mnCompression)

            'make sure we got some orders
            If moOrders.NumOrders(enuTradeTypes.enuBoth) <= 0 Then
                ' With no long or short orders the DataSet is never built, so GenerateReport finds
                ' moStats unset and does nothing.
                Initialize = False
                Exit Function
            End If

            'setup local data set
            moStats = New DataSet(STATS_DS_NAME)
            ' Loading the schema creates the tables and typed columns; without it, the table
            ' lookups in SetupStrategyDetails return Nothing and AddStatsRow fails.
            CCrystalUtils.SetFromXMLSchema(moStats, STATS_DS_SCHEMA_NAME)

            ' If a filtered exception is caught above, the function falls through and returns the
            ' default False.
            Initialize = True

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSrcMod)

            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSrcMod, False)

        End Try
    End Function
    ''' <summary>
    ''' Both guards fail until Initialize has succeeded at least once, so an early call returns
    ''' quietly instead of throwing.
    ''' </summary>
    Public Sub GenerateReport(ByVal bPrint As Boolean, ByVal nReportType As EldeLin.enuReportTypes)

        Dim sSrcMod As String = String.Empty

        Try

            If moOrders Is Nothing Then Exit Sub
            If moStats Is Nothing Then Exit Sub

            Select Case nReportType

                Case enuReportTypes.enuStrategyPerformanceDetail
                    GenerateStrategyDetail(bPrint)

                ' Any report type other than strategy detail opens the symbol picker, and bPrint
                ' is not used on that path.
                Case Else
                    GenerateSymbolDetail()

            End Select

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSrcMod)

            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSrcMod, False)

        End Try
    End Sub
    ''' <summary>
    ''' This fills the tables without running any report. Any rows already present are cleared
    ''' first, so AddSFData reads the new rows.
    ''' </summary>
    Public Sub GetReportData(ByVal oSFData As EldeLin.CSFData)

        Dim sSrcMod As String = String.Empty

        Try

            'setup a stats dataset with one strategy
            SetupStrategyDetails()

            'goto the data section
            'add data to profile DSS rules
            SetupSFData(oSFData)

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSrcMod)

            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSrcMod, False)

        End Try
    End Sub
    ''' <summary>
    ''' Unlike the public methods, this one has no Try block, so any error reaches the caller, which
    ''' is the form that receives this instance.
    ''' </summary>
    Friend Function GetSymbolReport(ByVal sSymbol As String) As CReportPerformanceDetail

        Dim oReport As New CReportPerformanceDetail

        ' The rows in moStats are replaced on each call, so the shared DataSet always holds the
        ' most recently requested symbol.
        SetupStrategyDetails(sSymbol)

        'set the datasource of the report to our data set
        CCrystalUtils.SetDataSources(oReport, moStats)

        'set problem specific parameters
        'set common report parameters
        oReport.SetParameterValue("REPORT_TITLE", REPORT_TITLE)
        oReport.SetParameterValue("PROFILE_NAME", msProfileName)
        ' GetPeriod combines periodicity and compression into a period whose description is shown,
        ' so both must be the values that were used to load the orders.
        oReport.SetParameterValue("PERIODICITY", CProfile.GetPeriod(mnPeriodicity, mnCompression).DescriptionNiceCaseTL)
        oReport.SetParameterValue("STRATEGY_NAME", msStrategyName)
        oReport.SetParameterValue("SYMBOL", sSymbol)     'mark that this report is for one symbol

        'return report handle to caller
        GetSymbolReport = oReport

    End Function
    Private Sub GenerateStrategyDetail(ByVal bPrint As Boolean)

        Dim oReport As New CReportPerformanceDetail

        'add all possible strategy rows
        SetupStrategyDetails()

        'set the datasource of the report to our data set
        CCrystalUtils.SetDataSources(oReport, moStats)

        'set problem specific parameters
        If mtSettings.bDSSEnabled = True Then
            ' Only the title shown inside the report changes; ShowReport below still gets the
            ' plain REPORT_TITLE.
            oReport.SetParameterValue("REPORT_TITLE", "Performance Detail Report (DSS)")
        Else
            oReport.SetParameterValue("REPORT_TITLE", REPORT_TITLE)
        End If
        oReport.SetParameterValue("PROFILE_NAME", msProfileName)

        oReport.SetParameterValue("PERIODICITY", CProfile.GetPeriod(mnPeriodicity, mnCompression).DescriptionNiceCaseTL)
        oReport.SetParameterValue("STRATEGY_NAME", msStrategyName)
        oReport.SetParameterValue("SYMBOL", "ALL SYMBOLS")     'mark that this report is for all symbols

        'show the report to the user
        CCrystalUtils.ShowReport(oReport, enuReportTypes.enuStrategyPerformanceDetail, REPORT_TITLE, Nothing, bPrint, True)

    End Sub
    ''' <summary>
    ''' This clears existing rows and then adds one row per table.
    ''' </summary>
    Private Sub SetupStrategyDetails(Optional ByVal sSymbol As String = "")

        'clear out the existing data
        For Each oTable As DataTable In moStats.Tables
            oTable.Rows.Clear()
        Next

        ' DataTableCollection.Item returns Nothing for an unknown name, so a table missing from
        ' the schema surfaces as a null error inside AddStatsRow.
        AddStatsRow(moStats.Tables.Item("BT_Perf_Detail_Longs"), enuTradeTypes.enuLongs, enuTestPeriod.enuBackTest, sSymbol)
        AddStatsRow(moStats.Tables.Item("BT_Perf_Detail_Shorts"), enuTradeTypes.enuShorts, enuTestPeriod.enuBackTest, sSymbol)
        AddStatsRow(moStats.Tables.Item("BT_Perf_Detail_Both"), enuTradeTypes.enuBoth, enuTestPeriod.enuBackTest, sSymbol)
        AddStatsRow(moStats.Tables.Item("FT_Perf_Detail_Longs"), enuTradeTypes.enuLongs, enuTestPeriod.enuForwardTest, sSymbol)
        AddStatsRow(moStats.Tables.Item("FT_Perf_Detail_Shorts"), enuTradeTypes.enuShorts, enuTestPeriod.enuForwardTest, sSymbol)
        AddStatsRow(moStats.Tables.Item("FT_Perf_Detail_Both"), enuTradeTypes.enuBoth, enuTestPeriod.enuForwardTest, sSymbol)

    End Sub
    Private Sub GenerateSymbolDetail()

        'open a selection form
        Dim oForm As New frmSymbolReport
        Dim sSymbols() As String

        'get matching signals (by symbol)
        sSymbols = moOrders.GetSymbols(mnPeriodicity, mnCompression)

        oForm.Initialize(Me, sSymbols)
        ' ShowDialog blocks until the form closes, which means the form has finished using this
        ' instance before Dispose releases it.
        oForm.ShowDialog()
        oForm.Dispose()

    End Sub
    Private Sub AddStatsRow( _
                        ByVal oTable As DataTable, _
                        ByVal nOrderType As EldeLin.enuTradeTypes, _
                        ByVal nTestPeriod As EldeLin.enuTestPeriod, _
                        ByVal sSymbol As String)

        'add a row to the stats table
        Dim oRow As DataRow

        'create a new row
        oRow = oTable.NewRow()

        'add report data
        oRow.Item("NumberofTrades") = moOrders.NumberofTrades(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("NumProfitableTrades") = moOrders.ProfitableTrades(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("AvgHitRate") = moOrders.AverageHitRate(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("AvgNetProfitSymbol") = moOrders.AverageNetProfitPctSymbol(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("AvgTradeLength") = moOrders.AverageTradeLength(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("AvgNetProfitTrade") = moOrders.AverageNetProfitPct(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("AvgTradeAPR") = moOrders.AverageAPR(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("LongestTrade") = moOrders.LongestTrade(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("ShortestTrade") = moOrders.ShortestTrade(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("TotalTradeLength") = moOrders.TotalTradeLength(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("PercentInTrade") = moOrders.PercentInTrade(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("AverageProfit") = moOrders.AverageProfitNotLoss(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("HighestProfit") = moOrders.HighestProfit(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("LowestProfit") = moOrders.LowestProfit(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("ConsecutiveWins") = moOrders.ConsecutiveWins(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("AverageLoss") = moOrders.AverageLoss(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("HighestLoss") = moOrders.HighestLoss(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("LowestLoss") = moOrders.LowestLoss(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("ConsecutiveLosses") = moOrders.ConsecutiveLosses(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("WorstDrawDown") = moOrders.WorstWDD(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("LargestUnrealizedGain") = moOrders.LargestUnrealGain(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("TradingEfficiency") = moOrders.AverageEfficiency(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("EPR") = moOrders.EPR(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("LPR") = moOrders.LPR(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("OptimalLeverage") = moOrders.OptimalAlpha(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("EPROptimal") = moOrders.EPROptimal(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("LPROptimal") = moOrders.LPROptimal(sSymbol, nTestPeriod, nOrderType)
        ' StandardDeviation and Kurtosis are stored for the report, but AddSFData does not copy
        ' these two columns.
        oRow.Item("StandardDeviation") = moOrders.StandardDeviation(sSymbol, nTestPeriod, nOrderType)
        oRow.Item("Kurtosis") = moOrders.Kurtosis(sSymbol, nTestPeriod, nOrderType)

        'add the row
        oTable.Rows.Add(oRow)

    End Sub
    ''' <summary>
    ''' The key comparer ignores case, so "bt longs" and "BT Longs" would be the same entry.
    ''' </summary>
    Private Sub SetupSFData(ByVal oSFData As EldeLin.CSFData)
        'marshall data into a profile DSS input file
        Dim colReport As SortedList

        'setup a case-insensitive sort on profile name
        colReport = New SortedList(New CaseInsensitiveComparer)

        'gather the data
        oSFData.SetReportData(colReport)

        'add data to the details table
        AddSFData(colReport, "BT_Perf_Detail_Longs", "BT Longs")
        ' The key strings are used as written ("BT Short" beside "BT Longs"), so any code that
        ' reads these lists must match them exactly.
        AddSFData(colReport, "BT_Perf_Detail_Shorts", "BT Short")
        AddSFData(colReport, "BT_Perf_Detail_Both", "BT Both")
        AddSFData(colReport, "FT_Perf_Detail_Longs", "FT Longs")
        AddSFData(colReport, "FT_Perf_Detail_Shorts", "FT Short")
        AddSFData(colReport, "FT_Perf_Detail_Both", "FT Both")

    End Sub
    Private Sub AddSFData(ByVal colReport As SortedList, ByVal sTable As String, ByVal sKey As String)
        'add a report entry to the input collection
        'with a null report object (these values are moved to
        'statistics filter
        Dim colReportItems As New SortedList(New CaseInsensitiveComparer)
        ' The inner list is registered first and filled afterwards; because the caller holds the
        ' same object, the values added below appear under this key.
        colReport.Add(sKey, colReportItems)

        Dim oRow As DataRow
        ' Rows(0) assumes SetupStrategyDetails has just filled this table; an empty table throws
        ' IndexOutOfRangeException here.
        oRow = moStats.Tables.Item(sTable).Rows(0)

        ' CInt rounds half to even, so a stored 2.5 becomes 2 and 3.5 becomes 4; a DBNull value
        ' makes CInt or CSng throw InvalidCastException.
        colReportItems.Add("NumberofTrades", CInt(oRow.Item("NumberofTrades")))              '1 
        colReportItems.Add("NumProfitableTrades", CInt(oRow.Item("NumProfitableTrades")))    '2
        ' CSng narrows to single precision, so values such as 0.1 lose digits compared with the
        ' Double that may be stored in the DataSet.
        colReportItems.Add("AvgHitRate", CSng(oRow.Item("AvgHitRate")))                      '3
        colReportItems.Add("AvgNetProfitSymbol", CSng(oRow.Item("AvgNetProfitSymbol")))      '4
        colReportItems.Add("AvgTradeLength", CSng(oRow.Item("AvgTradeLength")))              '5
        colReportItems.Add("AvgNetProfitTrade", CSng(oRow.Item("AvgNetProfitTrade")))        '6
        colReportItems.Add("AvgTradeAPR", CSng(oRow.Item("AvgTradeAPR")))                    '7
        colReportItems.Add("LongestTrade", CInt(oRow.Item("LongestTrade")))                  '8
        colReportItems.Add("ShortestTrade", CInt(oRow.Item("ShortestTrade")))                '9
        colReportItems.Add("TotalTradeLength", CInt(oRow.Item("TotalTradeLength")))          '10
        colReportItems.Add("PercentInTrade", CSng(oRow.Item("PercentInTrade")))              '11
        colReportItems.Add("AverageProfit", CSng(oRow.Item("AverageProfit")))                '12
        colReportItems.Add("HighestProfit", CSng(oRow.Item("HighestProfit")))                '13
        colReportItems.Add("LowestProfit", CSng(oRow.Item("LowestProfit")))                  '14
        colReportItems.Add("ConsecutiveWins", CInt(oRow.Item("ConsecutiveWins")))            '15
        colReportItems.Add("AverageLoss", CSng(oRow.Item("AverageLoss")))                    '16
        colReportItems.Add("HighestLoss", CSng(oRow.Item("HighestLoss")))                    '17
        colReportItems.Add("LowestLoss", CSng(oRow.Item("LowestLoss")))                      '18
        colReportItems.Add("ConsecutiveLosses", CInt(oRow.Item("ConsecutiveLosses")))        '19
        colReportItems.Add("WorstDrawDown", CSng(oRow.Item("WorstDrawDown")))                '20
        colReportItems.Add("LargestUnrealizedGain", CSng(oRow.Item("LargestUnrealizedGain")))  '21
        colReportItems.Add("TradingEfficiency", CSng(oRow.Item("TradingEfficiency")))        '22
        colReportItems.Add("EPR", CSng(oRow.Item("EPR")))                                    '23
        colReportItems.Add("LPR", CSng(oRow.Item("LPR")))                                    '24
        colReportItems.Add("OptimalLeverage", CSng(oRow.Item("OptimalLeverage")))            '25
        colReportItems.Add("EPROptimal", CSng(oRow.Item("EPROptimal")))                      '26
        colReportItems.Add("LPROptimal", CSng(oRow.Item("LPROptimal")))                      '27

        oRow = Nothing

    End Sub

End Class
