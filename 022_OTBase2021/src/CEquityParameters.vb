' Holds the settings for one equity simulation run as public fields with no logic of its own: test
' period and date bounds, symbol source and selection, periodicity, optimization limits and goal,
' starting balance, leverage and allocation limits, commissions, sort order and trade-period
' objects. Callers fill the fields and read them directly, so nothing here checks ranges or
' consistency between them.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
<Guid("746CF3C1-897A-46B1-913D-B904472878A6")> _
Public Class CEquityParameters

  Public nTestPeriod As enuSimulationPeriod
  Public dBTStartDate As Date
  Public dBTEndDate As Date
  Public dFTEndDate As Date
  Public dStartDate As Date
  Public dEndDate As Date
  Public nWarmupNumBars As Integer
  Public nTradeSource As enuSymbolSource
  Public sAccount As String
  Public sList As String
  Public sSymbol As String
  Public sProfile As String
  Public sStrategy As String
  Public nPeriodicity As enuPeriodicity
  Public nCompression As Short
  Public nBasePeriodicity As enuPeriodicity
  Public nBaseCompression As Short
  ''' <summary>
  ''' Each limit from here on is a Boolean flag followed by a value field with the same suffix. Both
  ''' are plain public fields, so a value can be stored while its flag is False.
  ''' </summary>
  Public bWorstDrawdown As Boolean
  Public fWorstDrawdown As Single
  Public bWorstTrade As Boolean
  Public fWorstTrade As Single
  Public bProfitFactor As Boolean
  Public fProfitFactor As Single
  Public bReturnDrawdownRatio As Boolean
  Public fReturnDrawdownRatio As Single
  Public nOptimizationGoal As enuOptimizationGoal
  Public bSetOptimizedValuesAsDefaults As Boolean
  Public dblStartingBalance As Double
  Public nLeverageMode As enuLeverageMode
  Public fLeverage As Single
  Public nAllocationMode As enuAllocationMode
  Public bMinPercent As Boolean
  Public fMinPercent As Single
  Public bMaxPercent As Boolean
  Public fMaxPercent As Single
  Public bMinShares As Boolean
  Public nMinShares As Integer
  Public bMaxShares As Boolean
  Public nMaxShares As Integer
  Public bMinAmount As Boolean
  Public dblMinAmount As Double
  Public bMaxAmount As Boolean
  Public dblMaxAmount As Double
  Public bTradeinIncrementsOf As Boolean
  Public nTradeinIncrementsOf As Integer
  Public bAdvisorFilter As Boolean
  Public fAdvisorFilter As Single
  Public bReuseIntradayMoney As Boolean

  Public atSortOrder() As typePortSimCompareField

  Public oCommissions As ICommissions

  Public tProfileAnalyzeSettings As TypeAnalyzeSettings
  Public oTestBoundaryTP As INSTradePeriodPC
  Public oDefaultTP As INSTradePeriodPC

  ' moved from TypePortfolio Sim settings, is always set via code
  Public bIntradayRun As Boolean

End Class
