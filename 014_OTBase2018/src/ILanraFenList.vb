' Describes one list handed out by the ILanraFen service: its name, id, script, analysis flag and
' kind. The kind enum is nested, so callers write ILanraFenList.enuListType.
Imports System.Runtime.InteropServices

<Guid("5FE43835-9977-4B7C-B8D3-AEA8160182AC")> _
Public Interface ILanraFenList
  <Guid("CAEE8CF9-E907-4651-9702-0654938C6048")> _
  Enum enuListType
    enuSystemList = 0
    enuCustomList = 1
    enuIndustryGroupList = 2
    enuStaticSymbolList = 3
    enuCustomGroup = 4
    enuPairTrader = 5
    enuOmniVest = 6
  End Enum

  Property Name() As String
  Property Id() As String
  Property Script() As String
  Property IsAlwaysAnalyzed() As Boolean
  Property ListType() As enuListType
End Interface
