' Defines one strategy block. It identifies itself by name, UniqueID, symbol and timeframe, and
' keeps its settings through LoadSettings, SaveSettings, EditSettings and DeleteSettings. Analyze
' computes its signals. It also answers UI requests: vote and track clicks, plotting, stop queries
' and right-click parameters. Analyze, ClickVote, ClickTrack, Plot, GetCurrentStops and
' GetParametersOfRightClickedItem each take TypeAnalyzeSettings ByRef, so an implementation can
' change the caller's settings in place.
Imports System.Runtime.InteropServices

<Guid("818375BD-E9EC-4EED-9F6D-BA6C874E19C3")> _
Public Interface INSStrategyBlock

    Function Name() As String

    ' This is completely different from sAlias (which is stored in sSemiUniqueName) -  Excel -  nchangeaddin
    Property UniqueID() As String
    ReadOnly Property Symbol() As String
    ReadOnly Property Timeframe() As Integer
    ' Set to TRUE when uninitialized or when NeedsAnalyze returns TRUE.
    ReadOnly Property Dirty() As Boolean
    Function Description() As String
    Function LongDescription() As String

    ' These queries are used to customize the block in the TradeID Window
    ReadOnly Property HasVote() As Boolean
    ReadOnly Property HasTracks() As Boolean
    ReadOnly Property HasFilters() As Boolean
    ReadOnly Property AcceptsMultipleConnections() As Boolean
    ReadOnly Property Trainable() As enuAITrain

    ReadOnly Property SettingsDate() As Date
    ''' <summary>
    ''' This overload takes only paths and a password. The second LoadSettings overload below adds a
    ''' DAO.Database and an OleDb.OleDbConnection, so callers must pick the overload by the handles
    ''' they pass.
    ''' </summary>
    Overloads Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
    Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
    ''' <summary>
    ''' The caller supplies delAddBlock, a CStrategyBlockBase.DelegateAddStrategyMakerBlock
    ''' delegate, so the implementation can invoke caller code while editing. The Boolean result
    ''' reports the outcome to the caller.
    ''' </summary>
    Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
    Sub DeleteSettings(ByVal sPath As String)

    ''' <summary>
    ''' anPeriodicity and anCompression are passed ByRef alongside the count nNumPCs, so the
    ''' implementation can resize or fill the caller's arrays.
    ''' </summary>
    Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

    ''' <summary>
    ''' Works on lNumRec records starting at lStartRec for one periodicity and compression pair.
    ''' Results reach the caller only through the ByRef parameters oVotedSignals, anScoreLong and
    ''' anScoreShort, and tSettings can also be changed in place.
    ''' </summary>
    Sub Analyze(ByVal oDP As INSDP, _
                ByVal nPeriodicity As enuPeriodicity, _
                ByVal nCompression As Short, _
                ByVal lStartRec As Integer, _
                ByVal lNumRec As Integer, _
                ByVal bOptimize As Boolean, _
                ByRef tSettings As TypeAnalyzeSettings, _
                ByVal oSymbol As INSSymbol, _
                ByRef oVotedSignals As INSVotingSignals, _
                ByRef anScoreLong() As Short, _
                ByRef anScoreShort() As Short)
    ''' <summary>
    ''' Besides the click arguments, both click handlers receive the signal set, the settings by
    ''' reference and the periodicity and compression pair, so a handler can act on the same data
    ''' that Analyze produced.
    ''' </summary>
    Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
    Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

    Sub Plot(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oSignals As INSVotingSignals, ByVal oPlot As IOTSystemPlot, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)

    ''' <summary>
    ''' oStopInfo is an INSStopInfo. Its AddStop returns an index that the caller then uses with
    ''' that object's per-stop properties.
    ''' </summary>
    Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo)
    ''' <summary>
    ''' The Single array is returned together with the ByRef flag bValidParams, so the caller has to
    ''' check that flag before using the values.
    ''' </summary>
    Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()

    Overloads Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As DAO.Database, ByVal oADOConn As OleDb.OleDbConnection)

    ' Returns TRUE if it was able to find valid unique strategy components (vote or system)
    Function CurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean

    Function MechanicalExits() As Boolean     ' By default false. True only for block systems with embedded mechanical exits.
    Function NoOptimization() As Boolean      ' No Optimization allowed for any Module Besides TradeExits. All operations default FALSE.
    Function UsesOptions() As Boolean
End Interface
