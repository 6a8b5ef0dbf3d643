' Owns the named easy setups and a shared color palette. Setups are loaded from a path, saved,
' compiled and edited, and found by name through the indexer or TryGetSetup. GetColorIndex maps a
' color to a palette index, and GetColor and GetColorGDI map an index back to a color.
' ExtractDrawInfo and ExtractTooltipInfo decode a setup data string for the active timeframe.
Imports System.Runtime.InteropServices

<Guid("34772E5C-4578-4255-A71D-DA76A2A8EE9E")> _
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
    Sub Dispose()
    Function Edit() As Boolean
    Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean
    Function GetColorIndex(ByVal nColor As Integer) As Integer
    Function GetColor(ByVal nColorIndex As Integer) As Integer
    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer
    ''' <summary>
    ''' Fetches the formula of one rule into sFormula, picked by setup name, column and rule
    ''' priority.
    ''' </summary>
    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByRef anColors() As Integer, ByRef abCurrentTimeframe() As Boolean) As Integer
    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String

End Interface
