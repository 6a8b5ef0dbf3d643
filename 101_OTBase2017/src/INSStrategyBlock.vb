' Contract for one strategy block. It loads, saves, edits and deletes its settings, and runs
' Analyze over a series to produce voted signals and long and short score arrays. It also serves
' the chart through Plot, the click handlers, and the stop and order queries. Many calls pass a
' periodicity and compression pair together with a TypeAnalyzeSettings structure ByRef, so any of
' them may update the settings in place. The HasVote, HasTracks and HasFilters flags share their
' names with properties of INSVotingSignals.
Imports System.Runtime.InteropServices

<Guid("05278DC0-199D-4DE2-82B5-4EFA80C97DB9")> Public Interface INSStrategyBlock

    Function Name() As String ' Same as System
    Property UniqueID() As String
    ReadOnly Property Symbol() As String
    ReadOnly Property Timeframe() As Integer
    ReadOnly Property Dirty() As Boolean
    Function Description() As String ' Same as system
    Function LongDescription() As String ' Same for all instances of this block type
    ReadOnly Property HasVote() As Boolean 'Y/N
    ReadOnly Property HasTracks() As Boolean 'Y/N
    ReadOnly Property HasFilters() As Boolean 'Y/N
    ReadOnly Property AcceptsMultipleConnections() As Boolean 'Y/N - 1..n connections to strategy block 
    ReadOnly Property Trainable() As enuAITrain
    ReadOnly Property SettingsDate() As Date

    ''' <summary>
    ''' Overloaded below with an extra DAO Database and a System.Data.OleDb connection. The path and
    ''' password arguments are identical in both forms.
    ''' </summary>
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
    Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
    ''' <summary>
    ''' Receives a delegate type from CStrategyBlockBase, so the editing code can call back into the
    ''' caller through it. The Boolean result is the only other outcome.
    ''' </summary>
    Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
    Sub DeleteSettings(ByVal sPath As String)
    Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
    ''' <summary>
    ''' oVotedSignals and the two score arrays are ByRef, so the implementation may replace the
    ''' caller's object or resize its arrays. lStartRec and lNumRec come in alongside the series.
    ''' </summary>
    Sub Analyze(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByRef oVotedSignals As INSVotingSignals, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
    Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
    Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
    Sub Plot(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oSignals As INSVotingSignals, ByVal oPlot As IOTSystemPlot, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
    ''' <summary>
    ''' INSStopInfo is filled rather than returned, and AddStop is the only member of that interface
    ''' that adds to it.
    ''' </summary>
    Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo)
    ''' <summary>
    ''' Validity comes back through bValidParams rather than the returned array, so the array alone
    ''' does not say whether it can be used.
    ''' </summary>
    Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
    Function CurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean

    Function MechanicalExits() As Boolean 'Y/N - System is Make Exit accounting for Commissions, Shares 
    Function NoOptimization() As Boolean 'Y/N - Mechanical systems shouldn't be optimized.
    Function UsesOptions() As Boolean 'Y/N - In FSA_Rules a strategy has a filter to enable options
End Interface
