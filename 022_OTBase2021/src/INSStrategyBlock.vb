' Declares the contract for one strategy block. Settings are loaded, saved, edited and deleted by
' path. Analyze runs over a record range and hands results back through a ByRef INSVotingSignals
' and two ByRef score arrays. The click, plot, stop and order members then work on a signals
' object of that type together with a TypeAnalyzeSettings passed ByRef. A second LoadSettings
' overload adds a DAO database and an OleDbConnection.
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
<Guid("0CA965D4-616E-45A8-A689-0D1EF955F8F3")> _
Public Interface INSStrategyBlock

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

    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
    Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
    ''' <summary>
    ''' Receives a CStrategyBlockBase.DelegateAddStrategyMakerBlock delegate, which the
    ''' implementation can invoke during the edit, and returns a Boolean.
    ''' </summary>
    Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
    Sub DeleteSettings(ByVal sPath As String)

    Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
    ''' <summary>
    ''' oVotedSignals, anScoreLong and anScoreShort are ByRef. An implementation may therefore
    ''' replace the signals object or resize the score arrays, and the caller sees the change.
    ''' </summary>
    Sub Analyze(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByRef oVotedSignals As INSVotingSignals, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
    Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
    Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

    Sub Plot(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oSignals As INSVotingSignals, ByVal oPlot As IOTSystemPlot, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
    ''' <summary>
    ''' Has no return value, so an implementation can report stops only by calling into the
    ''' INSStopInfo it receives. AddStop is that interface's only mutator.
    ''' </summary>
    Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo)

    ''' <summary>
    ''' Returns a Single array and sets ByRef bValidParams separately, so validity comes back apart
    ''' from the array.
    ''' </summary>
    Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()

    'Server////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As DAO.Database, ByVal oADOConn As OleDbConnection)
    ReadOnly Property GloballyOptimizable() As enuAITrain
    ''' <summary>
    ''' Returns a Boolean and writes the signal date, entry date, advisor, closest stop name and
    ''' level, and chart template through ByRef parameters.
    ''' </summary>
    Function CurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean

    Function MechanicalExits() As Boolean
    Function NoOptimization() As Boolean
    Function UsesOptions() As Boolean

End Interface
