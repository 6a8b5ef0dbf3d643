' Declares a client for server-held strategies: it takes credentials, connects, registers
' subscribers by cookie, maps strategy names to ids, uploads strategy files and fetches signals
' and vote line data.
Imports System.Runtime.InteropServices

<Guid("F6E7A86A-9A02-43C4-8F7F-F8B383BEBB9A")> _
Public Interface IStrategyRunnerManager

    Sub Initialize(ByVal user As String, ByVal password As String)
    Sub Connect()
    Sub Disconnect()

    ''' <summary>
    ''' The returned integer is the cookie later passed to UnsubscribeFromStrategyNotifications.
    ''' </summary>
    Function SubscribeToStrategyNotifications(ByVal oSubscriber As IStrategyRunnerSubscriber) As Integer
    Sub UnsubscribeFromStrategyNotifications(ByVal nCookie As Integer)
    Function IsServerStrategy(ByVal sStrategy As String) As Boolean
    Function StrategyId(ByVal sStrategyName As String) As Integer
    Function StrategyName(ByVal nStrategyId As Integer) As String

    Sub UploadStrategy(ByVal strategyPath As String, ByVal profilePath As String, ByVal vbaPath As String, ByVal xmlStrategyInfo As String)
    Function GetStrategiesInfo(ByRef atStrategies() As TypeStrategyRecord) As Integer
    Function GetStrategyInfo(ByVal nStrategyId As Integer, ByRef tStrategyInfo As TypeStrategyRecord) As Boolean

    ''' <summary>
    ''' Symbols and signals return as matching ByRef arrays, with the signals date set through
    ''' dSignalsDate.
    ''' </summary>
    Function GetSignals(ByVal sStrategy As String, ByRef atSymbols() As tSymbol, ByRef anSignals() As Integer, ByRef dSignalsDate As Date) As Integer
    ''' <summary>
    ''' dLastUpdated is the caller's last known signals date; the new date, symbols, signals and
    ''' their count return through the ByRef arguments.
    ''' </summary>
    Function UpdateSignals(ByVal sStrategy As String, ByVal dLastUpdated As Date, ByRef dNewSignalsDate As Date, ByRef atSymbols() As tSymbol, ByRef anSignals() As Integer, ByRef nNumSignals As Integer) As Boolean

    Sub ServerSubscribeToStrategies(ByVal strategies As List(Of Integer))
    Sub ServerUnsubscribeFromAllStrategies()

    Function GetVoteLineData(ByVal strategyName As String, ByVal symbol As String, ByVal country As String, ByVal symbolType As enuSymbolType, ByVal periodicity As enuPeriodicity, ByVal compression As Short) As Byte()
End Interface
