Imports System.Runtime.InteropServices
''' <summary>
''' The Guid fixes this interface's COM identity. Keep member order stable for COM clients.
''' </summary>
<System.Runtime.InteropServices.Guid("799CF88F-0D9F-4330-96FB-9A7BB178E3AF")> _
Public Interface ILanraFenList
    ''' <summary>
    ''' The values are implicit, 0 to 6. Reordering or inserting an item changes the number of every
    ''' later item, and with it the number any caller receives.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("6EF72B86-7260-43B9-8A15-034A962D812A")> _
    Enum enuListType
        enuSystemList               ' used for both system lists and My Lists
        enuCustomList
        enuIndustryGroupList        ' only used for OmniScanning, NOT in SDK
        enuStaticSymbolList         ' only used for OmniScanning, NOT in SDK
        enuCustomGroup
        enuPairTrader
        enuOmniVest
    End Enum

    'Properties
    Property Name() As String
    Property Id() As String 'Unique Identifier
    Property Script() As String
    Property IsAlwaysAnalyzed As Boolean
    Property ListType() As enuListType
End Interface
