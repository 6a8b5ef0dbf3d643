' Declares the COM-visible contract for a strategy runner client: initialize with credentials,
' connect and disconnect, upload, list, delete and download strategies, and read their signals.
' Strategies are addressed by name or by integer ID, and StrategyId and StrategyName convert
' between the two. Change notifications go to objects implementing IStrategyRunnerSubscriber,
' declared below. The Integer returned by SubscribeToStrategyNotifications is the cookie that
' UnsubscribeFromStrategyNotifications takes to end that subscription.
Imports System.Runtime.InteropServices
Imports OTBase2021.StrategyLib
Imports System.Collections.Generic

<Guid("C24A839F-1395-4FB8-9368-2DD1BD34D1CE")> Public Interface IStrategyRunnerManager
    Sub Initialize(ByVal user As String, ByVal password As String)
    Sub Connect()
    Sub Disconnect()
    Function SubscribeToStrategyNotifications(ByVal oSubscriber As IStrategyRunnerSubscriber) As Integer
    Sub UnsubscribeFromStrategyNotifications(ByVal nCookie As Integer)
    Function IsServerStrategy(ByVal sStrategy As String) As Boolean
    Function StrategyId(ByVal sStrategyName As String) As Integer
    Function MyStrategyExists(ByVal sStrategyName As String) As Boolean
    Function StrategyName(ByVal nStrategyId As Integer) As String
    ''' <summary>
    ''' UploadStrategy puts one whole upload into a single call: paths and names, VBA files (all of
    ''' them, or the user-selected list), an XML description, and the run-on-server and shared
    ''' flags.
    ''' </summary>
    Function UploadStrategy(ByVal applicationName As String, ByVal strategyPath As String, ByVal strategyName As String, ByVal listStrategies As List(Of String), ByVal methodName As String, ByVal sOmniVestStrategyName As String, ByVal sOmniVestPortfolioName As String, ByVal profilePath As String, ByVal vbaPath As String, ByVal uploadAllVBAFiles As Boolean, ByVal asUserSelectedFiles() As String, ByVal xmlStrategyInfo As String, ByVal bRunOnServer As Boolean, ByVal bUserShared As Boolean) As Integer
    Function DeleteUserSharedStrategy(nStrategyId As Integer) As Boolean
    Sub DownloadStrategy()
    Function GetStrategiesInfo(ByRef atStrategies() As TypeStrategyRecord) As Integer
    Function GetStrategyInfo(ByVal nStrategyId As Integer, ByRef tStrategyInfo As TypeStrategyRecord) As Boolean
    Function GetSignals(ByVal sStrategy As String, ByRef atSymbols() As tSymbol, ByRef anSignals() As Integer, ByRef dSignalsDate As Date) As Integer
    ''' <summary>
    ''' Unlike GetSignals, UpdateSignals takes the date the caller last had and returns a Boolean.
    ''' It hands back the new date, the symbol and signal arrays and nNumSignals through ByRef
    ''' parameters.
    ''' </summary>
    Function UpdateSignals(ByVal sStrategy As String, ByVal dLastUpdated As Date, ByRef dNewSignalsDate As Date, ByRef atSymbols() As tSymbol, ByRef anSignals() As Integer, ByRef nNumSignals As Integer) As Boolean
    Sub ServerSubscribeToStrategies(strategies As List(Of Integer))
    Sub ServerUnsubscribeFromAllStrategies()

    'IServerX functions - only available on the server version object.
    Function GetVoteLineData(strategyName As String, symbol As String, country As String, symbolType As enuSymbolType, periodicity As enuPeriodicity, compression As Int16) As Byte()

End Interface

<Guid("A1F8E29E-20F7-4123-ABCC-A479CF8ADB52")> Public Interface IStrategyRunnerSubscriber
    Sub StrategyAdded(ByVal nStrategyId As Integer)          ' Broadcast when a new strategy becomes available
    Sub StrategyRemoved(ByVal nStrategyId As Integer)        ' Broadcast when a strategy is removed
    Sub StrategyStatusChanged(ByVal nStrategyId As Integer, ByVal sStatus As String, ByVal sDetails As String) ' Broadcast when the status of a subscribed strategy changes
    Sub StrategySignalsUpdated(ByVal nStrategyId As Integer) ' Broadcast when the signals are updated
End Interface
