' Declares the COM-visible contract for a strategy runner manager and its subscriber callbacks. A
' caller initializes with a user and password, connects, and subscribes an
' IStrategyRunnerSubscriber; the returned Integer is later handed back to unsubscribe. Strategies
' are addressed by name or by Integer id, and signals come back as parallel ByRef arrays.
' enuResearchConstants is declared only when COMPILED is not defined.
#If COMPILED Then
	Imports OTInterfaces2015
#End If

Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

''' <exclude />
<Guid("1F16A7AD-6479-46A1-8DC2-F8BC9E0322F0")> _
Public Interface IStrategyRunnerManager
	Sub Initialize(ByVal user As String, ByVal password As String)
	Sub Connect()
	Sub Disconnect()
	''' <summary>
	''' Returns an Integer that UnsubscribeFromStrategyNotifications takes back as nCookie.
	''' </summary>
	Function SubscribeToStrategyNotifications(ByVal oSubscriber As IStrategyRunnerSubscriber) As Integer
	Sub UnsubscribeFromStrategyNotifications(ByVal nCookie As Integer)
	Function IsServerStrategy(ByVal sStrategy As String) As Boolean
	Function StrategyId(ByVal sStrategyName As String) As Integer
	Function StrategyName(ByVal nStrategyId As Integer) As String

	Sub UploadStrategy(ByVal strategyPath As String, ByVal strategyName As String, ByVal profilePath As String, ByVal vbaPath As String, ByVal xmlStrategyInfo As String)

	Function GetStrategiesInfo(ByRef atStrategies As TypeStrategyRecord()) As Integer
	Function GetStrategyInfo(ByVal nStrategyId As Integer, ByRef tStrategyInfo As TypeStrategyRecord) As Boolean

       ''' <summary>
       ''' Fills atSymbols and anSignals as parallel ByRef arrays and returns the signal date
       ''' through dSignalsDate. The function result is an Integer.
       ''' </summary>
       Function GetSignals(ByVal sStrategy As String, ByRef atSymbols As tSymbol(), ByRef anSignals As Integer(), ByRef dSignalsDate As Date) As Integer

       ''' <summary>
       ''' Takes the last-updated date and returns a Boolean. The new signals, their date and their
       ''' count nNumSignals come back through ByRef arguments.
       ''' </summary>
       Function UpdateSignals(ByVal sStrategy As String, ByVal dLastUpdated As Date, ByRef dNewSignalsDate As Date, ByRef atSymbols As tSymbol(), ByRef anSignals As Integer(), ByRef nNumSignals As Integer) As Boolean

	Sub ServerSubscribeToStrategies(ByVal strategies As List(Of Integer))
	Sub ServerUnsubscribeFromAllStrategies()

       ''' <summary>
       ''' Returns raw bytes; their format is not described by this contract.
       ''' </summary>
       Function GetVoteLineData(ByVal strategyName As String, ByVal symbol As String, ByVal country As String, ByVal symbolType As enuSymbolType, ByVal periodicity As enuPeriodicity, ByVal compression As Short) As Byte()

End Interface
''' <exclude />
<Guid("A5FA3209-AFBB-4C8B-B125-AC64CD3D3C18")> _
Public Interface IStrategyRunnerSubscriber
	Sub StrategyAdded(ByVal nStrategyId As Integer)
	Sub StrategyRemoved(ByVal nStrategyId As Integer)
	Sub StrategyStatusChanged(ByVal nStrategyId As Integer, ByVal sStatus As String, ByVal sDetails As String)
	Sub StrategySignalsUpdated(ByVal nStrategyId As Integer)
End Interface

#If Not COMPILED Then
''' <exclude />
Public Enum enuResearchConstants
	''' <summary>
	''' enuMaxLegs = 7 exists only in builds where COMPILED is not defined.
	''' </summary>
	enuMaxLegs = 7
End Enum
#End If
