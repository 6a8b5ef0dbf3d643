' Declares the COM-visible contract for a strategy block. A host loads, edits, saves and deletes
' the block's settings by path, then runs it over price data with Analyze. Analyze takes its
' signals object ByRef, so it can hand back a different INSVotingSignals than the one passed in.
' ClickVote, ClickTrack, Plot, GetCurrentStops and CurrentOrderDetails take a signals object again
' to answer clicks, to draw, and to report stops and orders. Several calls receive
' TypeAnalyzeSettings ByRef, so any of them can change the caller's settings.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports dao

<Guid("1AB66C24-C13E-4092-83E2-6DFBB9E548AD")> Public Interface INSStrategyBlock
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
    ''' Overloads pairs this with the LoadSettings variant that also receives a DAO Database and an
    ''' OleDbConnection; callers that pass only paths and a password reach this one.
    ''' </summary>
    Overloads Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)


    Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
    ''' <summary>
    ''' The delegate argument, a type declared in CStrategyBlockBase, lets the editor call back into
    ''' the caller to add a block. Changing that delegate's signature changes this interface as
    ''' well.
    ''' </summary>
    Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
    Sub DeleteSettings(ByVal sPath As String)

    ''' <summary>
    ''' Both arrays are ByRef, so the implementation may replace them. nNumPCs is a Short, which
    ''' caps it at 32767.
    ''' </summary>
    Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

    ''' <summary>
    ''' oVotedSignals is ByRef, so after the call the caller may hold a different signals object
    ''' than the one it passed.
    ''' </summary>
    Sub Analyze(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByRef oVotedSignals As INSVotingSignals)

    Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
    Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
    Sub Plot(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oSignals As INSVotingSignals, ByVal oPlot As IOTSystemPlot, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
    Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo)
    ''' <summary>
    ''' The returned Single array comes with bValidParams set ByRef; check that flag before relying
    ''' on the values.
    ''' </summary>
    Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()
    ''' <summary>
    ''' Lets a caller pass an already-open DAO Database and OleDbConnection along with the same path
    ''' and password arguments.
    ''' </summary>
    Overloads Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As Database, ByVal oADOConn As OleDbConnection)
    ''' <summary>
    ''' Besides its Boolean result, this fills six ByRef outputs: the signal date, the entry date,
    ''' the advisor, the closest stop's name and level, and the chart template.
    ''' </summary>
    Function CurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean

    Function MechanicalExits() As Boolean
    Function NoOptimization() As Boolean
    Function UsesOptions() As Boolean

End Interface
