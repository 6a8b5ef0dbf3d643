' Declares a client for a strategy server. Initialize takes a user and password, Connect and
' Disconnect manage the session, and further methods look up, upload, delete, download and query
' strategies and their signals. SubscribeToStrategyNotifications returns an Integer cookie, which
' UnsubscribeFromStrategyNotifications takes back. StrategyId and StrategyName convert between a
' strategy's name and its Integer ID.
Imports System.Runtime.InteropServices

<Guid("63505126-B03D-44CB-987B-72C2A74188A3")>
Public Interface IStrategyRunnerManager
    Sub Initialize(ByVal user As String, ByVal password As String)
    Sub Connect()
    Sub Disconnect()

    Function SubscribeToStrategyNotifications(ByVal oSubscriber As IStrategyRunnerSubscriber) As Integer
    Sub UnsubscribeFromStrategyNotifications(ByVal nCookie As Integer)
    Function IsServerStrategy(ByVal sStrategy As String) As Boolean
    Function StrategyId(ByVal sStrategyName As String) As Integer
    Function MyStrategyExists(sStrategyName As String) As Boolean
    Function StrategyName(ByVal nStrategyId As Integer) As String
    Function UploadStrategy(ByVal applicationName As String, ByVal strategyPath As String, ByVal strategyName As String, ByVal sOmniVestStrategyName As String, ByVal sOmniVestPortfolioName As String, ByVal profilePath As String, ByVal vbaPath As String, ByVal uploadAllVBAFiles As Boolean, ByVal asUserSelectedFiles As String(), ByVal xmlStrategyInfo As String, ByVal bRunOnServer As Boolean, ByVal bUserShared As Boolean) As Integer
    Function DeleteUserSharedStrategy(nStrategyId As Integer) As Boolean
    Sub DownloadStrategy()
    Function GetStrategiesInfo(ByRef atStrategies() As TypeStrategyRecord) As Integer
    Function GetStrategyInfo(ByVal nStrategyId As Integer, ByRef tStrategyInfo As TypeStrategyRecord) As Boolean
    Function GetSignals(ByVal sStrategy As String, ByRef atSymbols() As tSymbol, ByRef anSignals() As Integer, ByRef dSignalsDate As Date) As Integer
    ''' <summary>
    ''' Takes the last update date and returns the new date, symbols, signals and count through
    ''' ByRef parameters. Here the count is separate from the Boolean result, whereas GetSignals
    ''' returns the count as its result.
    ''' </summary>
    Function UpdateSignals(ByVal sStrategy As String, ByVal dLastUpdated As Date, ByRef dNewSignalsDate As Date, ByRef atSymbols() As tSymbol, ByRef anSignals() As Integer, ByRef nNumSignals As Integer) As Boolean
    Sub ServerSubscribeToStrategies(ByVal strategies As List(Of Integer))
    Sub ServerUnsubscribeFromAllStrategies()
    Function GetVoteLineData(ByVal strategyName As String, ByVal symbol As String, ByVal country As String, ByVal symbolType As enuSymbolType, ByVal periodicity As enuPeriodicity, ByVal compression As Short) As Byte()
End Interface

''' <summary>
''' Callback side of the subscription. Each method identifies the strategy by the Integer ID that
''' StrategyName maps back to a name.
''' </summary>
<Guid("1C640B87-5944-4CF8-9DD1-3FC13F063CEA")>
Public Interface IStrategyRunnerSubscriber
    Sub StrategyAdded(ByVal nStrategyId As Integer)
    Sub StrategyRemoved(ByVal nStrategyId As Integer)
    Sub StrategyStatusChanged(ByVal nStrategyId As Integer, ByVal sStatus As String, ByVal sDetails As String)

    ' Sent on the client to let them know that the server has updated the signals in the Result table
    Sub StrategySignalsUpdated(ByVal nStrategyId As Integer)

End Interface
