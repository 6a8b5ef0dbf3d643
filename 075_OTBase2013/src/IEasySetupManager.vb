Option Strict On
Option Explicit On

Imports System.Collections.Generic

''' <summary>
''' Interface to be used for EasySetup Manager
''' </summary>
<System.Runtime.InteropServices.Guid("9700295F-6BEA-4381-9146-DF88904BCAF0")>
Public Interface IEasySetupManager

    Property DefaultSetup() As String

    Property UseDefaultSetupWhenNoSignal() As Boolean

    ''' <summary>
    ''' Read-only here, so only the implementation can change this count.
    ''' </summary>
    ReadOnly Property NumSquaresDefined() As Integer

    ReadOnly Property Setups() As IList(Of IEasySetup)

    Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup

    Sub Load(ByVal sPath As String)

    Sub Save()

    Sub Compile()

    ''' <summary>
    ''' Dispose is declared directly, not through IDisposable, so Using blocks cannot take this
    ''' interface.
    ''' </summary>
    Sub Dispose()

    Function Edit() As Boolean

    ''' <summary>
    ''' The Boolean result is the lookup status; oSetup is ByRef output.
    ''' </summary>
    Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean

    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Periodicity and compression come back ByRef; the Boolean result is the only parse status.
    ''' </summary>
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean

    Function GetColorIndex(ByVal nColor As Integer) As Integer

    ''' <summary>
    ''' GetColor and GetColorGDI take the same index but are separate calls, so their results need
    ''' not be interchangeable.
    ''' </summary>
    Function GetColor(ByVal nColorIndex As Integer) As Integer

    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer

    ''' <summary>
    ''' sFormula is ByRef output; the Boolean result tells whether the setup, column and priority
    ''' gave a formula.
    ''' </summary>
    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean

    ''' <summary>
    ''' extract from a string (sSetupData) the data to draw an easysetup
    ''' </summary>
    ''' <param name="nActivePeriodicity">nCompression and nPeriodicity : the current timeframe</param>
    ''' <param name="sSetupData">the string to parse</param>
    ''' <param name="anColors">the colors to display</param>
    ''' <param name="abCurrentTimeframe">true if the timeframe is the one to analyze</param>
    ''' <returns>The number of cells extracted</returns>
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByRef anColors() As Integer, ByRef abCurrentTimeframe() As Boolean) As Integer

    ''' <summary>
    ''' nSubColIndex picks one cell from the same sSetupData and timeframe that ExtractDrawInfo
    ''' parses.
    ''' </summary>
    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String

End Interface
