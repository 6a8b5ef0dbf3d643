' Report kinds numbered 0 to 21 in declaration order. They run from performance and simulation
' reports and systems, through portfolio views from account summary (11) to equity (17), to trade
' reports, then consensus 20 and pattern 21.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("5BC2D342-5800-42D1-ADF1-3156BDBF6874")>
Public Enum enuReportTypes
	enuStrategyPerformanceDetail = 0
	enuSymbolPerformanceDetail
	enuStrategyPerformanceSummary
	enuSymbolPerformanceSummary
	enuStrategyPortfolioSimulation
	enuSymbolPortfolioSimulation
	enuVoteLineSummary
	enuVoteLineReport
	enuSystemsSummary
	enuSystemsPerformance
	enuGARuleSummary
	enuPortfolioAccountSummary
	enuPortfolioOrdersPending
	enuPortfolioOpenPositions
	enuPortfolioClosedPositions
	enuPortfolioTransactionHistory
	enuPortfolioScheduleD
	enuPortfolioEquity
	enuTradeReport
	enuTradesStatsReport

	enuConsensusReport
	enuPatternReport
End Enum
