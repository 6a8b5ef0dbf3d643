Option Strict Off
Option Explicit On

Imports EldeLin

''' <summary>
''' The COM face of CStrategyManager that the host program calls: timeframes and market state of
''' the strategies, the back-test settings of the profile and the results database.
''' </summary>
Public Interface _CStrategyManager

    Function IsTimeFrameEnabledForStrategy(ByVal sStrategy As String, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As Boolean

    Sub SetSWMarketState(ByVal bEnable As Boolean, ByVal sSymbol As String, ByVal sMarketState As String)

    Sub LoadTestSettings(ByRef bFloatingTestPeriod As Boolean,
                         ByRef nBackTestPeriod As Int32, ByRef nForwardTestPeriod As Int32,
                         ByRef oFixedPeriod As CPeriod,
                         ByRef dFixedStartDate As Date, ByRef dFixedEndDate As Date,
                         ByRef nProfitPerShare As enuCalculationMethod,
                         ByRef fSlippage As Single, ByRef fEntryCommission As Single, ByRef fExitCommission As Single,
                         ByRef bDontOptimize As Boolean, ByRef bOptimizedBackTest As Boolean)

    Sub SaveTestSettings(ByVal bFloatingTestPeriod As Boolean,
                         ByVal nBackTestPeriod As Int32, ByVal nForwardTestPeriod As Int32,
                         ByVal oFixedPeriod As CPeriod,
                         ByVal dFixedStartDate As Date, ByVal dFixedEndDate As Date,
                         ByVal nProfitPerShare As enuCalculationMethod,
                         ByVal fSlippage As Single, ByVal fEntryCommission As Single, ByVal fExitCommission As Single,
                         ByVal bDontOptimize As Boolean, ByVal bOptimizedBackTest As Boolean)

    Property ChangedBackTest() As Date

    Property DateTestPeriod() As Date

    Sub RefreshProfile()

    Function HasDynamicOptimizationSetings(ByVal nForwardTest As Int32) As Boolean

    Sub InitializeResultsDB(ByVal sResultsPath As String)

    Sub DisposeResultsDB()

    Function GetBlockSymbols() As String()

    Function HasAnalysisAcrossMultipleTimeframes() As Boolean

End Interface

''' <summary>
''' A strategy with a results database of its own and the symbols its blocks read.
''' </summary>
Public Interface IStrategy

    Sub InitializeResultsDB(ByVal sResultsPath As String)

    Sub DisposeResultsDB()

    Function GetBlockSymbols() As String()

End Interface
