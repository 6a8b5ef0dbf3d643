' Declares the COM-visible contract for a strategy block: identity and capability queries,
' settings persistence, analysis of a data series, mouse-driven vote and track actions, plotting,
' and stop and order reporting. Analyze receives the data series, a record range and a
' TypeAnalyzeSettings structure, and hands back an INSVotingSignals by reference. ClickVote,
' ClickTrack, Plot, GetCurrentStops, GetParametersOfRightClickedItem and CurrentOrderDetails then
' take an INSVotingSignals object. Most of them also take the settings structure by reference, so
' any of them may change the settings the next call sees.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices ' for COM Visibility attributes

''' <summary>
''' The Guid attribute fixes the COM interface identifier, so COM clients bound to this identifier
''' stop matching if it changes.
''' </summary>
<Guid("D79CF277-A9D1-4724-AF5F-4D186B312CFF")> _
Public Interface INSStrategyBlock


    ''' <summary>
    ''' Name, Description and LongDescription are declared as functions, not properties, so COM
    ''' clients call them as methods.
    ''' </summary>
    Function Name() As String
   
    ''' <summary>
    ''' UniqueID is the only read/write identity member; Symbol, Timeframe and Dirty can only be
    ''' read through this interface.
    ''' </summary>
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
    ''' <summary>
    ''' Trainable returns an enuAITrain value rather than a Boolean, so callers compare against that
    ''' enumeration instead of testing true or false.
    ''' </summary>
    ReadOnly Property Trainable() As enuAITrain
    ReadOnly Property SettingsDate() As Date

    ''' <summary>
    ''' This overload takes only the four path and password strings; the overload further down adds
    ''' an open DAO database and an OleDb connection.
    ''' </summary>
    Overloads Sub LoadSettings(ByVal sStrategyPath As String, _
                               ByVal sProfilePath As String, _
                               ByVal sResultsPath As String, _
                               ByVal sStrategyPassWord As String)

    Overloads Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
    ''' <summary>
    ''' The delegate argument gives the implementation a callback of type
    ''' CStrategyBlockBase.DelegateAddStrategyMakerBlock into the caller while settings are being
    ''' edited; the Boolean result is returned to the caller.
    ''' </summary>
    Function EditSettings(ByVal sProfileName As String, _
                          ByVal sPath As String, _
                          ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean

    Sub DeleteSettings(ByVal sPath As String)
    ''' <summary>
    ''' The periodicity and compression arrays are passed ByRef, so an implementation may ReDim or
    ''' replace them and the caller sees the new arrays; nNumPCs travels alongside them as a count.
    ''' </summary>
    Sub SetTimeFrames(ByVal nNumPCs As Short, _
                      ByRef anPeriodicity() As enuPeriodicity, _
                      ByRef anCompression() As Short)

    ''' <summary>
    ''' oVotedSignals is ByRef, so the implementation may assign a different signals object to the
    ''' caller's variable, not only fill the one passed in.
    ''' </summary>
    Sub Analyze(ByVal oDP As INSDP, _
                ByVal nPeriodicity As enuPeriodicity, _
                ByVal nCompression As Short, _
                ByVal lStartRec As Integer, _
                ByVal lNumRec As Integer, _
                ByVal bOptimize As Boolean, _
                ByRef tSettings As TypeAnalyzeSettings, _
                ByVal oSymbol As INSSymbol, _
                ByRef oVotedSignals As INSVotingSignals)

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
                  ByVal lRec As Integer, _
                  ByVal sStrategyPath As String)

    Sub ClickTrack(ByVal nButton As Short, _
                   ByVal nShift As Short, _
                   ByVal sUniqueID As String, _
                   ByVal oDP As INSDP, _
                   ByVal oSignals As INSVotingSignals, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, _
                   ByRef tSettings As TypeAnalyzeSettings, _
                   ByVal sName As String, _
                   ByVal nType As enuTrackType)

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
    ''' oStopInfo is passed by value and there is no return value, so any stop results must be
    ''' written through members of that object.
    ''' </summary>
    Sub GetCurrentStops(ByVal sUniqueId As String, _
                        ByVal oDP As INSDP, _
                        ByVal oSignals As INSVotingSignals, _
                        ByRef tSettings As TypeAnalyzeSettings, _
                        ByVal oStopInfo As INSStopInfo)

    ''' <summary>
    ''' Returns an array of Single together with the ByRef flag bValidParams, which reports
    ''' separately from the array whether the parameters are valid.
    ''' </summary>
    Function GetParametersOfRightClickedItem(ByVal sUniqueID As String, _
                                             ByVal sName As String, _
                                             ByVal oSignals As INSVotingSignals, _
                                             ByVal nPeriodicity As enuPeriodicity, _
                                             ByVal nCompression As Short, _
                                             ByVal bSystem As Boolean, _
                                             ByRef tSettings As TypeAnalyzeSettings, _
                                             ByRef bValidParams As Boolean) As Single()

    ''' <summary>
    ''' Same settings load as the four-string overload, with an open DAO database and an OleDb
    ''' connection supplied by the caller.
    ''' </summary>
    Overloads Sub LoadSettings(ByVal sStrategyPath As String, _
                               ByVal sProfilePath As String, _
                               ByVal sResultsPath As String, _
                               ByVal sStrategyPassWord As String, _
                               ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
   
    ''' <summary>
    ''' Returns a Boolean and writes the signal date, entry date, advisor number, closest stop name
    ''' and level, and chart template through ByRef parameters.
    ''' </summary>
    Function CurrentOrderDetails(ByVal oDP As INSDP, _
                                 ByVal oSignals As INSVotingSignals, _
                                 ByVal nPeriodicity As enuPeriodicity, _
                                 ByVal nCompression As Short, _
                                 ByRef dSignalDate As Date, _
                                 ByRef dEntryDate As Date, _
                                 ByRef nAdvisor As Integer, _
                                 ByRef sClosestStop As String, _
                                 ByRef fClosestStopLevel As Single, _
                                 ByRef sChartTemplate As String _
                                 ) As Boolean

    Function MechanicalExits() As Boolean
    Function NoOptimization() As Boolean
    Function UsesOptions() As Boolean


End Interface
