' Loads, edits, compiles and saves named easy setups, which are found through the indexer or
' TryGetSetup, and codes timeframes to strings as the dynamic trend manager does. It also converts
' between colour values, colour indexes and GDI colours, and fetches a rule formula by setup,
' column and priority. It unpacks stored setup data for drawing and tooltips.
Imports System.Runtime.InteropServices

<GuidAttribute("80DC07DC-F4F5-4355-A075-2A42DD7129D2")> _
Public Interface IEasySetupManager
    Property DefaultSetup() As String
    Property GlobalDefaultSetup() As String
    Property UseDefaultSetupWhenNoSignal() As Boolean
    ReadOnly Property NumSquaresDefined() As Integer
    ReadOnly Property Setups() As System.Collections.Generic.IList(Of IEasySetup)
    Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup

    Sub Load(ByVal sPath As String)
    Sub Save()
    Sub Compile()
    ''' <summary>
    ''' As in the trend manager, Dispose is a plain member here, not IDisposable.
    ''' </summary>
    Sub Dispose()
    Function Edit() As Boolean

    Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean

    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean

    Function GetColorIndex(ByVal nColor As Integer) As Integer
    Function GetColor(ByVal nColorIndex As Integer) As Integer
    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer

    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean
    ''' <summary>
    ''' ExtractDrawInfo passes back a colour array and a current-timeframe flag array ByRef,
    ''' alongside an Integer result.
    ''' </summary>
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByRef anColors() As Integer, ByRef abCurrentTimeframe() As Boolean) As Integer
    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String

End Interface
