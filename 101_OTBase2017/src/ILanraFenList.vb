' Describes one list for COM clients: its name, ID, script, list type and whether it is always
' analyzed.
Option Strict On

Imports System.Runtime.InteropServices

<GuidAttribute("5752F196-5926-4CB3-91D5-68FE9B9BE0EF")> _
Public Interface ILanraFenList

    <GuidAttribute("17272251-1888-41EE-A11C-0DA0244F05F9")> _
    Enum enuListType
        enuSystemList
        enuCustomList
        enuIndustryGroupList
        enuStaticSymbolList
        enuCustomGroup
        enuPairTrader
        enuOmniVest
    End Enum

    Property Name() As String
    Property Id() As String
    Property Script() As String
    Property IsAlwaysAnalyzed() As Boolean
    Property ListType() As enuListType

End Interface
