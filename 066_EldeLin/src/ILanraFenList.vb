' Describes one symbol list: its name, ID, script and category, read-only flags for its kind, and
' GetSymbols to fetch its members.
Imports System.Runtime.InteropServices
<Guid("DD281B4A-5F26-406E-9E21-48429CCD5141")> _
Public Interface ILanraFenList

    <Guid("98AA033C-BABF-402B-9FE7-FBF043D143EA")> _
    Enum enuListType As Integer
        ''' <summary>
        ''' Values count up from 0 in declaration order, so inserting a member shifts every later
        ''' value stored or passed across COM.
        ''' </summary>
        enuSystemList = 0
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
    Property ListType() As enuListType
    Property IsAlwaysAnalyzed() As Boolean
    ReadOnly Property IsPureTechnical() As Boolean
    ReadOnly Property IsStatic() As Boolean
    ReadOnly Property IsOmniVest() As Boolean
    ReadOnly Property IsIndustryGroup() As Boolean
    ReadOnly Property IsCustomGroup() As Boolean
    ReadOnly Property IsPairTrader() As Boolean
    ReadOnly Property LastCalculated() As Date
    Function GetSymbols(ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer, ByVal bTopMembersOnly As Boolean) As Boolean
   
End Interface
