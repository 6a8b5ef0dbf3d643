' Loads, edits, compiles and saves named setups, looks them up by name, converts timeframes to and
' from code strings, maps colors to indexes, and extracts rule formulas, drawing colors and
' tooltip text from setup data.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("4B8D0A72-F2E5-49A6-A372-F236EDC48288")> Public Interface IEasySetupManager
    Property DefaultSetup As String
    Property UseDefaultSetupWhenNoSignal As Boolean
    ReadOnly Property NumSquaresDefined As Integer
    ReadOnly Property Setups() As IList(Of IEasySetup)
    ''' <summary>
    ''' As the Default property, Setup lets callers write oManager("name") in place of
    ''' oManager.Setup("name").
    ''' </summary>
    Default ReadOnly Property Setup(sName As String) As IEasySetup

    Sub Load(sPath As String)
    Sub [Save]()
    Sub Compile()
    ''' <summary>
    ''' Dispose is declared directly rather than by inheriting IDisposable, so a Using block cannot
    ''' take an IEasySetupManager and callers must call Dispose themselves.
    ''' </summary>
    Sub Dispose()
    Function [Edit]() As Boolean

    Function TryGetSetup(sName As String, ByRef oSetup As IEasySetup) As Boolean
    Function CodeTimeframe(nPeriodicity As enuPeriodicity, nCompression As Short) As String
    Function DecodeTimeframe(sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean

    Function GetColorIndex(nColor As Integer) As Integer
    Function GetColor(nColorIndex As Integer) As Integer
    Function GetColorGDI(nColorIndex As Integer) As Integer

    Function GetRuleFormula(sSetupName As String, nColumn As Integer, nRulePriority As Integer, ByRef sFormula As String) As Boolean
    Function ExtractDrawInfo(nActivePeriodicity As enuPeriodicity, nActiveCompression As Integer, sSetupData As String, ByRef anColors() As Integer, ByRef abCurrentTimeframe() As Boolean) As Integer
    Function ExtractTooltipInfo(nActivePeriodicity As enuPeriodicity, nActiveCompression As Integer, sSetupData As String, nSubColIndex As Integer) As String

End Interface
