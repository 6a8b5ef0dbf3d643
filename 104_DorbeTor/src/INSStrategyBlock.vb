' Declares what a strategy block offers its host: identity and capability flags, saving and
' loading its settings, analysis over a data series, chart plotting, right-click handling and
' order details for the current bar. Most analysis and plotting members take the same group of
' arguments: a data object (INSDP), a periodicity/compression pair and a TypeAnalyzeSettings
' passed ByRef. That lets the host pass one settings structure through Analyze, Plot, the click
' handlers and GetCurrentStops. LoadSettings is overloaded, and its second form also receives a
' DAO database and an OleDb connection. Option Strict Off lets implementers rely on late binding
' and implicit narrowing conversions.
Option Strict Off
Option Explicit On 

''' <summary>
''' This is the central object for the AIMC.
''' </summary>
<Runtime.InteropServices.Guid("0119A70C-6330-49A7-8BB0-ED41DD533DA7")> _
Public Interface INSStrategyBlock

    ' Properties of the block
    Function Name() As String
    ''' <summary>
    ''' UniqueID is the only read-write identity member; Name, Description and LongDescription are
    ''' declared as functions rather than properties.
    ''' </summary>
    Property UniqueID() As String
    ReadOnly Property Symbol() As String
    ReadOnly Property Timeframe() As Integer
    ReadOnly Property Dirty() As Boolean
    Function Description() As String
    Function LongDescription() As String
    ''' <summary>
    ''' The same three flags appear on INSVotingSignals as read-write properties, while here they
    ''' are read-only.
    ''' </summary>
    ReadOnly Property HasVote() As Boolean
    ReadOnly Property HasTracks() As Boolean
    ReadOnly Property HasFilters() As Boolean
    ReadOnly Property AcceptsMultipleConnections() As Boolean
    ''' <summary>
    ''' Trainable and GloballyOptimizable both report an enuAITrain value rather than a Boolean, so
    ''' callers compare against enum members, not True/False.
    ''' </summary>
    ReadOnly Property Trainable() As enuAITrain
    ReadOnly Property SettingsDate() As Date

    ' Settings access
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
    ''' <summary>
    ''' SaveSettings, EditSettings and DeleteSettings each take a single path, while LoadSettings
    ''' takes separate strategy, profile and results paths plus a password.
    ''' </summary>
    Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
    ''' <summary>
    ''' The delegate parameter's type is nested in CStrategyBlockBase, so this interface cannot be
    ''' compiled without that class.
    ''' </summary>
    Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
    Sub DeleteSettings(ByVal sPath As String)
    ''' <summary>
    ''' The two arrays are passed ByRef, so an implementation can resize or replace the caller's
    ''' arrays, not only read them.
    ''' </summary>
    Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

    ' Analysis functions
    Sub Analyze(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal _
                lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As _
                TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByRef oVotedSignals As INSVotingSignals, ByRef _
                anScoreLong() As Short, ByRef anScoreShort() As Short)

    ' Right Click plot functions
    Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal _
                  sStrategyID As String, ByVal sBlockId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef _
                  tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                  ByVal lRec As Integer, ByVal sStrategyPath As String)
    ''' <summary>
    ''' ClickTrack takes a name and an enuTrackType, whereas ClickVote takes strategy and block IDs,
    ''' a bar record and a strategy path.
    ''' </summary>
    Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP _
                   As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal _
                   nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal _
                   nType As enuTrackType)

    ' Send back all stops, bands, indicators  to plot
    Sub Plot(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oSignals As INSVotingSignals, ByVal oPlot As IOTSystemPlot, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
''' <summary>
''' GetCurrentStops is a Sub, so its results can only come back through the INSStopInfo object
''' passed in, which offers AddStop for collecting stops.
''' </summary>
Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo)

    ' Right Click: Send back params to edit and the boolean indicating validity of input
    Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()

    ' ADOMD Version
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)

    ' AI Trader interface
    ReadOnly Property GloballyOptimizable() As enuAITrain

    ' Order Generation Interface
    Function CurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal _
                                 nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef _
                                 dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, _
                                 ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef _
                                 sChartTemplate As String) As Boolean
    ''' <summary>
    ''' MechanicalExits, NoOptimization and UsesOptions take no arguments, so the host can query
    ''' them without any data object or settings.
    ''' </summary>
    Function MechanicalExits() As Boolean

    ' Technical settings
    Function NoOptimization() As Boolean

    ' Strategy uses options calculation
    Function UsesOptions() As Boolean

End Interface
