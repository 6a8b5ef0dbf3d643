''' <summary>
''' The strategy manager a GA run asks for its timeframe's name (goVote.Period); the voting
''' engine (098) holds the real one. Only that is answered.
''' </summary>
Friend Class CTestStrategyManager
    Implements IStrategyManager

    ''' <summary>
    ''' Builds a new CPeriod from the two arguments on every call, with no list or cache behind it,
    ''' so two calls with the same timeframe give two separate objects. The class accepts any
    ''' periodicity and compression without checking them.
    ''' </summary>
    Public ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod Implements IStrategyManager.Period
        Get
            Return New CPeriod(nPeriodicity, nCompression)
        End Get
    End Property

    ''' <summary>
    ''' Throws instead of doing nothing, so a GA run that starts relying on the manager's period
    ''' list fails the test at once rather than going on against an empty list.
    ''' </summary>
    Public Sub ClearPeriods() Implements IStrategyManager.ClearPeriods
        Throw New NotSupportedException()
    End Sub
    ''' <summary>
    ''' Throws instead of reporting zero, so a count of periods can never be read as an empty
    ''' manager.
    ''' </summary>
    Public ReadOnly Property NumPeriods As Integer Implements IStrategyManager.NumPeriods
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' No period is stored, which is why the index overload of Period below has nothing to return
    ''' either.
    ''' </summary>
    Public Sub AddPeriod(ByVal oPeriod As CPeriod) Implements IStrategyManager.AddPeriod
        Throw New NotSupportedException()
    End Sub
    ''' <summary>
    ''' A call with an Integer index binds to this overload rather than the periodicity one above,
    ''' and it always throws.
    ''' </summary>
    Public ReadOnly Property Period(ByVal nIndex As Integer) As CPeriod Implements IStrategyManager.Period
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' The stub answers no question about which timeframes are on, so a caller that filters by
    ''' timeframe fails here.
    ''' </summary>
    Public Function IsTimeframeEnabled(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IStrategyManager.IsTimeframeEnabled
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' The throw comes before any assignment, so the caller's ByRef arrays keep whatever they held.
    ''' </summary>
    Public Sub PCArrays(ByRef anPeriods() As enuPeriodicity, ByRef anCompressions() As Short) Implements IStrategyManager.PCArrays
        Throw New NotSupportedException()
    End Sub
    ''' <summary>
    ''' Strategy-factor parameters are neither read nor stored by this stub.
    ''' </summary>
    Public Function GetSFParameterList() As CSFData Implements IStrategyManager.GetSFParameterList
        Throw New NotSupportedException()
    End Function
    Public Sub SetSFParameters(ByVal oSFParameters As CSFData) Implements IStrategyManager.SetSFParameters
        Throw New NotSupportedException()
    End Sub
    ''' <summary>
    ''' Besides the periodicity form of Period, this is the only member that does not throw. The
    ''' auto-property returns whatever was last set, and Nothing until then.
    ''' </summary>
    Public Property BestStrategy As String Implements IStrategyManager.BestStrategy
    ''' <summary>
    ''' Which strategies are loaded is never tracked, so this throws rather than guessing true or
    ''' false.
    ''' </summary>
    Public Function StrategyLoaded(ByVal sStrategy As String) As Boolean Implements IStrategyManager.StrategyLoaded
        Throw New NotSupportedException()
    End Function
    Public ReadOnly Property SettingsDate As Date Implements IStrategyManager.SettingsDate
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' No orders are touched. A test path that reaches order deletion stops here with
    ''' NotSupportedException.
    ''' </summary>
    Public Sub DeleteSymbolOrders(ByVal sProfileName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bRegular As Boolean, ByVal bDSS As Boolean) Implements IStrategyManager.DeleteSymbolOrders
        Throw New NotSupportedException()
    End Sub
    ''' <summary>
    ''' Nothing is analysed. Because the throw happens first, oSignals, oSignalsDSS and tSettings
    ''' keep the caller's values.
    ''' </summary>
    Public Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef oSignalsDSS As CVotingSignalsBase) Implements IStrategyManager.Analyze
        Throw New NotSupportedException()
    End Sub
    ''' <summary>
    ''' Each strategy count below throws instead of returning 0, so code that loops over strategies
    ''' cannot run silently on none.
    ''' </summary>
    Public Function NumStrategies() As Integer Implements IStrategyManager.NumStrategies
        Throw New NotSupportedException()
    End Function
    Public Function Strategy(ByVal nIndex As Integer) As String Implements IStrategyManager.Strategy
        Throw New NotSupportedException()
    End Function
    Public Function NumLocalStrategies() As Integer Implements IStrategyManager.NumLocalStrategies
        Throw New NotSupportedException()
    End Function
    Public Function NumServerStrategies() As Integer Implements IStrategyManager.NumServerStrategies
        Throw New NotSupportedException()
    End Function
    Public Function NumAnalyzedPeriods() As Integer Implements IStrategyManager.NumAnalyzedPeriods
        Throw New NotSupportedException()
    End Function
    Public Function LocalStrategy(ByVal nIndex As Integer) As String Implements IStrategyManager.LocalStrategy
        Throw New NotSupportedException()
    End Function
    Public Function ServerStrategy(ByVal nIndex As Integer) As String Implements IStrategyManager.ServerStrategy
        Throw New NotSupportedException()
    End Function
    Public Function IsTimeFrameEnabledForStrategy(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IStrategyManager.IsTimeFrameEnabledForStrategy
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' The ByRef name array is left as passed, and no count is returned.
    ''' </summary>
    Public Function GetStrategyNames(ByRef asStrategyNames() As String) As Integer Implements IStrategyManager.GetStrategyNames
        Throw New NotSupportedException()
    End Function
    Public Function GetResult(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bDSS As Boolean) As CVotingResultBase Implements IStrategyManager.GetResult
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' This method reads nothing from the reader, so the stream position is unchanged when the
    ''' exception leaves.
    ''' </summary>
    Public Function GetSignals(ByVal oBinReader As IO.BinaryReader, ByVal adActualDates() As Date, ByVal oConditionsMgr As CConditionManager) As CVotingSignalsBase Implements IStrategyManager.GetSignals
        Throw New NotSupportedException()
    End Function
    Public Function GetStrategyByUniqueId(ByVal sUniqueId As String) As CStrategyBlockBase Implements IStrategyManager.GetStrategyByUniqueId
        Throw New NotSupportedException()
    End Function
    Public Function GetStrategiesInfo(ByRef atStrategyInfo() As TypeStrategyRecord, ByVal bIncludeServerStrategies As Boolean) As Integer Implements IStrategyManager.GetStrategiesInfo
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' There is no state to reset other than BestStrategy, and this does not clear it.
    ''' </summary>
    Public Sub Reset() Implements IStrategyManager.Reset
        Throw New NotSupportedException()
    End Sub
    ''' <summary>
    ''' No profile path is opened. Loading strategies through this manager always fails.
    ''' </summary>
    Public Function LoadStrategies(ByVal sProfilePath As String, ByVal nProfileMode As enuProfileMode, ByVal oSymbol As INSSymbol, ByVal bValidateStrategySymbols As Boolean) As String Implements IStrategyManager.LoadStrategies
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' Enable, disable and the enabled query all throw, since no per-strategy flags are kept.
    ''' </summary>
    Public Sub EnableStrategy(ByVal sStrategy As String) Implements IStrategyManager.EnableStrategy
        Throw New NotSupportedException()
    End Sub
    Public Sub DisableStrategy(ByVal sStrategy As String) Implements IStrategyManager.DisableStrategy
        Throw New NotSupportedException()
    End Sub
    Public Function IsStrategyEnabled(ByVal sStrategy As String) As Boolean Implements IStrategyManager.IsStrategyEnabled
        Throw New NotSupportedException()
    End Function
    Public Function IsServerStrategy(ByVal sStrategy As String) As Boolean Implements IStrategyManager.IsServerStrategy
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' The market state is not recorded for any symbol.
    ''' </summary>
    Public Sub SetSWMarketState(ByVal bEnable As Boolean, ByVal sSymbol As String, ByVal sMarketState As String) Implements IStrategyManager.SetSWMarketState
        Throw New NotSupportedException()
    End Sub
    Public Function IsAIStrategy(ByVal sStrategy As String) As Boolean Implements IStrategyManager.IsAIStrategy
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' oGA stays as the caller passed it, because the throw precedes any assignment.
    ''' </summary>
    Public Function IsTrainedGAStrategy(ByVal sStrategy As String, ByVal bTrainedOnly As Boolean, ByRef oGA As CStrategyBlockBase) As Boolean Implements IStrategyManager.IsTrainedGAStrategy
        Throw New NotSupportedException()
    End Function

End Class
