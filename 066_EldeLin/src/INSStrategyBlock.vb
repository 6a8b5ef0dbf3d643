' Declares what a strategy block exposes: identity and capability flags, settings persistence,
' analysis, plotting, click handling, stop and order queries. Most working members take the same
' trio: an INSDP data source, an INSVotingSignals container and a ByRef TypeAnalyzeSettings. A
' block therefore reads bars and signals and can change the caller's settings structure in place.
' Periodicity and compression arguments pick the timeframe that a call works on. SetTimeFrames and
' GetParametersOfRightClickedItem hand values back through ByRef arrays and a returned Single
' array rather than through properties.
Option Strict On
Imports EldeLin.CStrategyBlockBase

<Runtime.InteropServices.Guid("7320AC84-181D-40AB-A956-B0E2E9748236")> Public Interface INSStrategyBlock

  Function Name() As String
  Property UniqueID() As String
  ReadOnly Property Symbol() As String
  ReadOnly Property Timeframe() As Integer
  ReadOnly Property Dirty() As Boolean
  Function Description() As String
  Function LongDescription() As String
  ReadOnly Property HasVote() As Boolean
  ReadOnly Property HasTracks() As Boolean
  ReadOnly Property HasFilters() As Boolean
  ReadOnly Property AcceptsMultipleConnections() As Boolean
  ReadOnly Property Trainable() As enuAITrain
  ReadOnly Property SettingsDate() As Date

  ''' <summary>
  ''' There are two LoadSettings overloads. This one takes only paths and a password, and the one
  ''' below also takes a DAO database and an OleDb connection, so the compiler picks one by argument
  ''' count.
  ''' </summary>
  Overloads Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
  Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
  Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
  Sub DeleteSettings(ByVal sPath As String)

  ''' <summary>
  ''' Both timeframe arrays are ByRef, so the block may fill or resize the caller's arrays. nNumPCs
  ''' is passed alongside them.
  ''' </summary>
  Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

  ''' <summary>
  ''' oVotedSignals is ByRef, so an implementation may replace the caller's object rather than only
  ''' changing it. The long and short score arrays come back ByRef in the same way.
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
  ''' ClickVote takes both a strategy id and a block id, plus the single record lRec and a strategy
  ''' path.
  ''' </summary>
  Sub ClickVote(ByVal nButton As Short, _
                ByVal nShift As Short, _
                ByVal sStrategyID As String, _
                ByVal sBlockId As String, _
                ByVal oDP As INSDP, _
                ByVal oSignals As INSVotingSignals, _
                ByRef tSettings As TypeAnalyzeSettings, _
                ByVal oSymbol As INSSymbol, _
                ByVal nPeriodicity As enuPeriodicity, _
                ByVal nCompression As Short, _
                ByVal lRec As Integer, ByVal sStrategyPath As String)

  Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

  Sub Plot(ByVal sUniqueId As String, _
           ByVal sName As String, _
           ByVal oDP As INSDP, _
           ByVal nPeriodicity As enuPeriodicity, _
           ByVal nCompression As Short, _
           ByVal lStartRec As Integer, _
           ByVal lNumRec As Integer, _
           ByVal oSymbol As INSSymbol, _
           ByVal oSignals As INSVotingSignals, _
           ByVal oPlot As IOTSystemPlot, _
           ByVal oDisplaySettings As INSDisplaySettings, _
           ByRef tSettings As TypeAnalyzeSettings)

  ''' <summary>
  ''' The stop data goes into the passed oStopInfo object rather than coming back as a return value.
  ''' </summary>
  Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo)
  ''' <summary>
  ''' This returns a Single array and reports through ByRef bValidParams whether that array may be
  ''' used.
  ''' </summary>
  Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()

  Overloads Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, oADOConn As OleDb.OleDbConnection)
  ReadOnly Property GloballyOptimizable As enuAITrain

  ''' <summary>
  ''' The Boolean return comes with six ByRef outputs: signal date, entry date, advisor, closest
  ''' stop name, closest stop level and chart template.
  ''' </summary>
  Function CurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean

  Function MechanicalExits() As Boolean
  Function NoOptimization() As Boolean
  Function UsesOptions() As Boolean

End Interface
