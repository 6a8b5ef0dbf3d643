' Declares a client for server-side strategies. Initialize takes user and password credentials,
' and Connect and Disconnect bracket a session. Subscribers register through a cookie-based
' pattern. Strategies are addressed both by name and by Integer id, with StrategyId and
' StrategyName converting between the two; they can be uploaded with their files and settings, and
' queried for info and signals.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("3FA12080-9A1B-4920-936F-4AB93221620B")> _
Public Interface IStrategyRunnerManager

#Region "Public Functions"

    Sub Initialize(ByVal user As String, ByVal password As String)
    Sub Connect()
    Sub Disconnect()
    ''' <summary>
    ''' Returns an Integer cookie that the caller must keep, because
    ''' UnsubscribeFromStrategyNotifications takes that cookie rather than the subscriber object.
    ''' </summary>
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
    ''' Array results come back through ByRef parameters so the callee can size or replace the
    ''' caller's arrays; the Integer or Boolean result is separate from them.
    ''' </summary>
    Function GetStrategiesInfo(ByRef atStrategies() As TypeStrategyRecord) As Integer
    Function GetStrategyInfo(ByVal nStrategyId As Integer, ByRef tStrategyInfo As TypeStrategyRecord) As Boolean
    Function GetSignals(ByVal sStrategy As String, ByRef atSymbols() As tSymbol, ByRef anSignals() As Integer, ByRef dSignalsDate As Date) As Integer
    ''' <summary>
    ''' Takes the caller's last-updated date and hands back a new signals date, symbols, signal
    ''' codes and nNumSignals, all through ByRef parameters, alongside a Boolean result.
    ''' </summary>
    Function UpdateSignals(ByVal sStrategy As String, ByVal dLastUpdated As Date, ByRef dNewSignalsDate As Date, ByRef atSymbols() As tSymbol, ByRef anSignals() As Integer, ByRef nNumSignals As Integer) As Boolean
    Sub ServerSubscribeToStrategies(ByVal strategies As List(Of Integer))
    Sub ServerUnsubscribeFromAllStrategies()
    ''' <summary>
    ''' Vote-line data comes back as a raw Byte array; this interface does not define its layout.
    ''' </summary>
    Function GetVoteLineData(ByVal strategyName As String, ByVal symbol As String, ByVal country As String, ByVal symbolType As enuSymbolType, ByVal periodicity As enuPeriodicity, ByVal compression As Short) As Byte()

#End Region

End Interface
