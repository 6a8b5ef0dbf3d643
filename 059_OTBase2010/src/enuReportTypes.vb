' Report kinds, 0 to 20: strategy and symbol pairs for performance and simulation, vote lines,
' systems, GA rules, portfolio reports and trades.
Imports System.Runtime.InteropServices

<Guid("E428F5F9-7213-409F-85D7-C6F744F532C3")> Public Enum enuReportTypes
  enuStrategyPerformanceDetail = 0
  enuSymbolPerformanceDetail = 1
  enuStrategyPerformanceSummary = 2
  enuSymbolPerformanceSummary = 3
  enuStrategyPortfolioSimulation = 4
  enuSymbolPortfolioSimulation = 5
  enuVoteLineSummary = 6
  enuVoteLineReport = 7
  enuSystemsSummary = 8
  enuSystemsPerformance = 9
  enuGARuleSummary = 10
  ''' <summary>
  ''' Portfolio reports fill the unbroken block 11 through 17.
  ''' </summary>
  enuPortfolioAccountSummary = 11
  enuPortfolioOrdersPending = 12
  enuPortfolioOpenPositions = 13
  enuPortfolioClosedPositions = 14
  enuPortfolioTransactionHistory = 15
  enuPortfolioScheduleD = 16
  enuPortfolioEquity = 17
  enuTradeReport = 18
  enuTradesStatsReport = 19
  enuConsensusReport = 20
End Enum
