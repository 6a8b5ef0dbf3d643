' Declares the contract of a component that keeps a list of periods and a set of named strategies,
' split into local and server ones. Each period is addressed by index or by periodicity and
' compression. Strategies are loaded from a profile path, enabled or disabled by name and queried
' for their timeframes. Analyze runs over a data provider for one periodicity and compression and
' hands back a result object and signal objects.
Option Strict Off
Option Explicit On

Imports EldeLin

''' <summary>
''' The Guid fixes the interface identifier that COM clients see, so changing it breaks callers
''' built against the current value.
''' </summary>
<System.Runtime.InteropServices.Guid("007D9324-3A64-4396-9B18-825C3BEF68AC")> _
Public Interface IStrategyManager

   Sub ClearPeriods()

   ReadOnly Property NumPeriods() As Integer

   Sub AddPeriod(ByVal oPeriod As CPeriod)

   ''' <summary>
   ''' The two default properties overload by parameter list, so oMgr(2) selects by index and
   ''' oMgr(nPeriodicity, nCompression) selects by timeframe.
   ''' </summary>
   Default ReadOnly Property Period(ByVal nIndex As Integer) As CPeriod

   Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod

   Function IsTimeframeEnabled(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

   ''' <summary>
   ''' Both arrays are ByRef, so an implementation may replace the caller's arrays rather than only
   ''' fill them.
   ''' </summary>
   Sub PCArrays(ByRef anPeriods() As enuPeriodicity, ByRef anCompressions() As Short)

   Function GetSFParameterList() As CSFData

   Sub SetSFParameters(ByVal oSFParameters As CSFData)

   Property BestStrategy() As String

   Function StrategyLoaded(ByVal sStrategy As String) As Boolean

   ReadOnly Property SettingsDate() As Date

   Sub DeleteSymbolOrders(ByVal sProfileName As String, _
                          ByVal sSymbol As String, ByVal sCountry As String, _
                          ByVal nSymbolType As enuSymbolType, _
                          ByVal bRegular As Boolean, ByVal bDSS As Boolean)

   ''' <summary>
   ''' tSettings, oSignals and oSignalsDSS are ByRef and may be replaced by the implementation.
   ''' oResult is passed ByVal, so the implementation can change that object but not which object
   ''' the caller holds.
   ''' </summary>
   Sub Analyze(ByVal oDP As CNSDPBase, _
               ByVal nPeriodicity As enuPeriodicity, _
               ByVal nCompression As Short, _
               ByVal lStartRec As Integer, _
               ByVal lNumRec As Integer, _
               ByVal bOptimize As Boolean, _
               ByRef tSettings As TypeAnalyzeSettings, _
               ByVal oSymbol As INSSymbol, _
               ByVal oResult As CVotingResultBase, _
               ByRef oSignals As CVotingSignalsBase, _
               ByRef oSignalsDSS As CVotingSignalsBase)

   Function NumStrategies() As Integer

   Function Strategy(ByVal nIndex As Integer) As String

   Function NumLocalStrategies() As Integer

   Function NumServerStrategies() As Integer

   Function NumAnalyzedPeriods() As Integer

   Function LocalStrategy(ByVal nIndex As Integer) As String

   Function ServerStrategy(ByVal nIndex As Integer) As String

   Function IsTimeFrameEnabledForStrategy(ByVal sStrategy As String, _
                                          ByVal nPeriodicity As enuPeriodicity, _
                                          ByVal nCompression As Short) As Boolean

   Function GetStrategyNames(ByRef asStrategyNames() As String) As Integer

   Function GetResult(ByVal sSymbol As String, _
                      ByVal sCountry As String, _
                      ByVal sExchange As String, _
                      ByVal nSymbolType As enuSymbolType, _
                      ByVal bDSS As Boolean) As CVotingResultBase

   Function GetSignals(ByVal oBinReader As IO.BinaryReader, _
                       ByVal adActualDates() As Date, _
                       ByVal oConditionsMgr As CConditionManager) As CVotingSignalsBase

   Function GetStrategyByUniqueId(ByVal sUniqueId As String) As CStrategyBlockBase

   Function GetStrategiesInfo(ByRef atStrategyInfo() As TypeStrategyRecord, _
                              ByVal bIncludeServerStrategies As Boolean) As Integer

   Sub Reset()

   Function LoadStrategies(ByVal sProfilePath As String, _
                           ByVal nProfileMode As enuProfileMode, _
                           ByVal oSymbol As INSSymbol, _
                           ByVal bValidateStrategySymbols As Boolean) As String

   Sub EnableStrategy(ByVal sStrategy As String)

   Sub DisableStrategy(ByVal sStrategy As String)

   Function IsStrategyEnabled(ByVal sStrategy As String) As Boolean

   Function IsServerStrategy(ByVal sStrategy As String) As Boolean

   Sub SetSWMarketState(ByVal bEnable As Boolean, _
            ByVal sSymbol As String, _
            ByVal sMarketState As String)

   Function IsAIStrategy(ByVal sStrategy As String) As Boolean

   ''' <summary>
   ''' oGA is ByRef, so a strategy block can be handed back alongside the Boolean result.
   ''' </summary>
   Function IsTrainedGAStrategy(ByVal sStrategy As String, _
                                ByVal bTrainedOnly As Boolean, _
                                ByRef oGA As CStrategyBlockBase) As Boolean

End Interface
