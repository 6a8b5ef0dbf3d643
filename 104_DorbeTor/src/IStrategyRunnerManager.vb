' Client contract for a strategy server session, with credentials supplied in Initialize
' separately from Connect and Disconnect. Strategies are addressed by name or by numeric id, with
' StrategyId and StrategyName mapping between the two. Listeners register through
' SubscribeToStrategyNotifications, which returns an integer cookie that
' UnsubscribeFromStrategyNotifications takes back, so the caller must keep it. Bulk results come
' back through ByRef arrays, usually with a count as the return value.
Imports System.Runtime.InteropServices

<Guid("A79DCDE3-4F25-4CC2-9BCC-6A25F043EA63")> _
Public Interface IStrategyRunnerManager
    Sub Initialize(ByVal user As String, ByVal password As String)
    Sub Connect()
    Sub Disconnect()
    Function SubscribeToStrategyNotifications(ByVal oSubscriber As IStrategyRunnerSubscriber) As Integer
    Sub UnsubscribeFromStrategyNotifications(ByVal nCookie As Integer)
    Function IsServerStrategy(ByVal sStrategy As String) As Boolean
    Function StrategyId(ByVal sStrategyName As String) As Integer
    Function MyStrategyExists(ByVal sStrategyName As String) As Boolean
    Function StrategyName(ByVal nStrategyId As Integer) As String
    Function UploadStrategy(ByVal applicationName As String, ByVal strategyPath As String, ByVal strategyName As String, ByVal listStrategies As List(Of String), ByVal methodName As String, ByVal sOmniVestStrategyName As String, ByVal sOmniVestPortfolioName As String, ByVal profilePath As String, ByVal vbaPath As String, ByVal uploadAllVBAFiles As Boolean, ByVal asUserSelectedFiles() As String, ByVal xmlStrategyInfo As String, ByVal bRunOnServer As Boolean, ByVal bUserShared As Boolean) As Integer
    Function DeleteUserSharedStrategy(ByVal nStrategyId As Integer) As Boolean
    Sub DownloadStrategy()
    ''' <summary>
    ''' atStrategies is ByRef, so the implementation can resize or replace the caller's array; the
    ''' integer result carries the count.
    ''' </summary>
    Function GetStrategiesInfo(ByRef atStrategies() As TypeStrategyRecord) As Integer
    Function GetStrategyInfo(ByVal nStrategyId As Integer, ByRef tStrategyInfo As TypeStrategyRecord) As Boolean
    ''' <summary>
    ''' Symbols and signals come back as two ByRef arrays, together with the date the signals apply
    ''' to.
    ''' </summary>
    Function GetSignals(ByVal sStrategy As String, ByRef atSymbols() As tSymbol, ByRef anSignals() As Integer, ByRef dSignalsDate As Date) As Integer
    ''' <summary>
    ''' Takes the last known update date and hands back a new date, symbols and signals through
    ''' ByRef. The result is Boolean rather than a count, so nNumSignals carries the count.
    ''' </summary>
    Function UpdateSignals(ByVal sStrategy As String, ByVal dLastUpdated As Date, ByRef dNewSignalsDate As Date, ByRef atSymbols() As tSymbol, ByRef anSignals() As Integer, ByRef nNumSignals As Integer) As Boolean
    Sub ServerSubscribeToStrategies(ByVal strategies As List(Of Integer))
    Sub ServerUnsubscribeFromAllStrategies()
    Function GetVoteLineData(ByVal strategyName As String, ByVal symbol As String, ByVal country As String, ByVal symbolType As enuSymbolType, ByVal periodicity As enuPeriodicity, ByVal compression As Short) As Byte()
End Interface
