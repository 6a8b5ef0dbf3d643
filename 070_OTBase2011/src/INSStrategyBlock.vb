Option Explicit On
Option Strict On

Imports dao
Imports System.Data.OleDb
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity of the block interface; keep it and the member order stable.
''' Analyze, ClickVote, ClickTrack, Plot, GetCurrentStops and GetParametersOfRightClickedItem all
''' take tSettings ByRef, and Analyze also takes oVotedSignals ByRef. An implementation may
''' therefore replace what the caller holds, so reread those variables after the call rather than
''' reusing values cached before it.
''' </summary>
<Guid("297B6BFC-7D8D-457E-AC4A-7791CCFE35A0")> _
Public Interface INSStrategyBlock

    'Name of the block
    Function Name() As String
    ''' <summary>
    ''' UniqueID is settable, unlike Symbol and Timeframe, so a block's identity can be assigned
    ''' after construction.
    ''' </summary>
    Property UniqueID() As String
    ReadOnly Property Symbol() As String
    ''' <summary>
    ''' Timeframe is a single Integer, while SetTimeFrames receives parallel periodicity and
    ''' compression arrays of nNumPCs entries each. Keep the two arrays the same length.
    ''' </summary>
    ReadOnly Property Timeframe() As Integer

    ReadOnly Property Dirty() As Boolean

    Function Description() As String
    Function LongDescription() As String

    ''' <summary>
    ''' INSVotingSignals declares the same three flags, so callers can test them on either a block
    ''' or a signals object.
    ''' </summary>
    ReadOnly Property HasVote() As Boolean
    ReadOnly Property HasTracks() As Boolean
    ReadOnly Property HasFilters() As Boolean

    'Multiple connections allowed as input - in case of TradeEntry block
    'e.g NoL Hi14> has Trade Entry 4
    ReadOnly Property AcceptsMultipleConnections() As Boolean
    'AI training is done on the blocks
    ReadOnly Property Trainable() As enuAITrain

    'Date of the settings (used to know if a save is required)
    ReadOnly Property SettingsDate() As Date

    'Loading/Saving the settings
    '   sStrategyPath: path of directory /Data/%User%/%Strategy%
    '   sProfilePath: specific path of the profile if any /Data/%User%/%Strategy%/Profiles/%Profile%
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
    ''' <summary>
    ''' This overload adds a DAO database and an OleDb connection to the four path and password
    ''' arguments. Implementations must supply both overloads, and callers pick one by argument
    ''' count.
    ''' </summary>
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, _
    ByVal oDB As DAO.Database, ByVal oADOConn As OleDbConnection)
    ''' <summary>
    ''' Saving takes one path, while loading takes the strategy, profile and results paths
    ''' separately.
    ''' </summary>
    Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)

    'To bring up the Strategy editor from the Profile Editor
    Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean

    'Save if there are tracks only
    'Used to delete the strategy files if it has no tracks
    Sub DeleteSettings(ByVal sPath As String)

    'Timeframes executing
    '   nNumPCs: number of maximum PriceContainers = 2
    '   anPeriodicity: Periodicity
    '   anCompression: Compression
    Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

    'Analyze function - needs optimization without stops/MM
    '   oAnalysis: .Strategy read from file, .Symbol set already
    Sub Analyze(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Int32, ByVal lNumRec As Int32, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByRef oVotedSignals As INSVotingSignals)

    'Click Vote
    '   sStrategyID = UniqueId in TradeStation file format (old image)
    '   sBlockID = ID of the trigger chosen (separated by <CR><LF>) - nothing for Contrarian or Cycle
    Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Int32, ByVal sStrategyPath As String)

    'Click on the track in a chart: plot or edit settings
    '   sUniqueId = UniqueId in TradeStation file format (old image)
    '   sName = Name in TradeStation file format (old image)
    Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

    'Plot Track/Vote
    '   sUniqueId = UniqueId in TradeStation file format (old image)
    '   sName = Name in TradeStation file format (old image)
    '   Note: oDP not needed (can be just the trade period simulator)
    Sub Plot(ByVal sUniqueId As String, _
                ByVal sName As String, _
                ByVal oDP As INSDP, _
                ByVal nPeriodicity As enuPeriodicity, _
                ByVal nCompression As Short, _
                ByVal lStartRec As Int32, _
                ByVal lNumRec As Int32, _
                ByVal oSymbol As INSSymbol, _
                ByVal oSignals As INSVotingSignals, _
                ByVal oPlot As IOTSystemPlot, _
                ByVal oDisplaySettings As INSDisplaySettings, _
                ByRef tSettings As TypeAnalyzeSettings)

    'Get Current stops
    '   sUniqueId = UniqueId in TradeStation file format (old image)
    Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo)

    'Get Params of the track which will be copied
    '   sUniqueId = unique Id (Old image)
    '   sName = System name
    'if Tracks are built using Vote
    '   sUniqueId empty
    '   sName  seg name Vote
    Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()

    'The  Current position for the symbol (called for last tick)
    ' oDP           : the data period
    ' oSignals      : the signals
    ' sClosestStop  : in output - name of the stop which is closer to the current price
    ' fClosestStopLevel: in output - level of the stop which is closer to the current price
    'Returns false if if is not a trigger block
    Function CurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single) As Boolean

    'Returns if mechanical exits
    Function MechanicalExits() As Boolean

    'Check if optimization is performed
    Function NoOptimization() As Boolean

End Interface
