''' <summary>
''' Holds the fixed GUID strings that give the assembly and its classes a stable identity, grouped
''' by class. Each group has a class ID and an interface ID, and most groups also have an event ID.
''' The module has no methods or state. Other code reads these Friend constants, and the compiler
''' substitutes them as literal values wherever they are named, so a change takes effect only after
''' a rebuild. Each value is meant to be unique, so a new entry needs a freshly generated GUID
''' rather than an edited copy of an existing one.
''' </summary>
Module modGUIDs
    ''' <summary>
    ''' Identifies the assembly as a whole rather than any one class, and it is the only constant
    ''' here with no class or interface partner.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "51288565-6BAD-4A6A-A8CA-6FC9CFC3E10B"

    'CNSDataLib
    Friend Const CNSDataLibClassId As String = "33D93F94-026D-4091-85B6-2B7C7DD37441"
    ''' <summary>
    ''' Like CLSNSData and CIni below, this group has only a class ID and an interface ID, with no
    ''' event ID.
    ''' </summary>
    Friend Const CNSDataLibInterfaceId As String = "8896973B-44E0-4CC9-BAA4-A58FABA99EDB"
    Friend Const CLSNSDataClassId As String = "2D268000-7224-48C4-AC88-4C9D2382F199"
    Friend Const CLSNSDataInterfaceId As String = "B7FB5A55-2FAB-4C4D-8D47-B213AD1885C3"
    ''' <summary>
    ''' The suffix is spelled ID here but Id elsewhere. VB identifiers ignore case, so the
    ''' difference affects only reading, never references to these names.
    ''' </summary>
    Friend Const CBatchDownloadClassID As String = "375C1F45-D0F6-44EE-B9F0-641B1F232395"
    Friend Const CBatchDownloadInterfaceID As String = "9D226A06-9D25-4942-97F2-092357CBFF98"
    ''' <summary>
    ''' CBatchDownload is the first group in this module to carry an event ID alongside its class
    ''' and interface IDs.
    ''' </summary>
    Friend Const CBatchDownloadEventID As String = "B92C8553-F1DD-4FCC-A87E-9334FB848A12"
    ''' <summary>
    ''' CIni closes the run of groups that have no event ID.
    ''' </summary>
    Friend Const CIniClassId As String = "62C77CCE-BA87-48AC-8509-6902D9856DFD"
    Friend Const CIniInterfaceId As String = "352F7DE9-94DC-4908-BF4D-E3C77B61DF1F"
    ''EOD
    Friend Const CEODNSDataClassId As String = "CD7106C9-D07D-4E24-834A-A7AAC97575A5"
    Friend Const CEODNSDataInterfaceId As String = "BF285AFC-E9EB-494E-B72E-74456D9E311D"
    ''' <summary>
    ''' This name ends in EventsId, with an extra s compared with the EventID names in later groups,
    ''' so code that refers to it must use this exact spelling.
    ''' </summary>
    Friend Const CEODNSDataEventsId As String = "393E7179-ED60-4E25-BD77-170DD6218BD0"
    'ctlLanraFen
    Friend Const ctlLanraFenClassId As String = "5D35C6A5-0A76-42CE-9490-FE8E23F83D47"
    ''' <summary>
    ''' From here through CNSSymbol, each group follows the same three-constant pattern of class ID,
    ''' interface ID and event ID. A new class added in this style needs three new GUIDs, not one.
    ''' </summary>
    Friend Const ctlLanraFenInterfaceId As String = "4BB2F482-5468-427A-BDDB-FB1E58DE7DEE"
    Friend Const ctlLanraFenEventID As String = "57D4B780-2FE8-4436-8456-DC07FFC813C5"
    'CLanraFen
    Friend Const CLanraFenClassId As String = "8543DE50-FBF7-4C01-BEA2-023807329AB3"
    Friend Const CLanraFenInterfaceId As String = "0BC0DB56-76E2-4DE4-AC41-BF84B8C2B5BB"
    Friend Const CLanraFenEventID As String = "C5F9B1C1-EAB0-4E3B-9FB4-FE98AF003FAE"
    'COS_SymbolListMgr
    Friend Const COS_SymbolListMgrClassId As String = "9CBAF920-F089-4B02-B567-0AD1C0C495DF"
    Friend Const COS_SymbolListMgrInterfaceId As String = "E850117D-F192-4862-BF59-418921085B4E"
    Friend Const COS_SymbolListMgrEventID As String = "B03BE0D0-8D8F-4722-9F8D-79328F6A7EA2"
    'COS_SymbolList
    Friend Const COS_SymbolListClassId As String = "A9A5C0A0-9568-4967-9C7D-78D4D79FCEEC"
    Friend Const COS_SymbolListInterfaceId As String = "3F8B67F9-56E1-499F-A609-934284DE15C2"
    Friend Const COS_SymbolListEventID As String = "2DA15293-A4F7-48A7-A92C-18C079F782AA"
    'COS_SymbolListFolder
    Friend Const COS_SymbolListFolderClassId As String = "7BDB6AF1-02D9-4A9E-A2BC-10539270C10E"
    Friend Const COS_SymbolListFolderInterfaceId As String = "D28E93A3-334F-40A9-A614-A4A3ED231153"
    Friend Const COS_SymbolListFolderEventID As String = "8CBE2EFD-134D-4AF3-8958-D5AF86D5AE1C"
    'COS_SymbolListFolderColl
    Friend Const COS_SymbolListFolderCollClassId As String = "06F562AC-1437-4B5E-A26D-D2DB8DF80B77"
    Friend Const COS_SymbolListFolderCollInterfaceId As String = "025FEFB1-19DB-4C08-969D-E044F5CADD32"
    Friend Const COS_SymbolListFolderCollEventID As String = "157F6D76-AC40-4E83-99A6-115595335347"
    'COS_SymbolListColl
    Friend Const COS_SymbolListCollClassId As String = "2EA08B8E-C60A-4C7C-8D3E-AA882650136C"
    Friend Const COS_SymbolListCollInterfaceId As String = "4EEF5346-7C13-4701-AEE9-2A158B274C30"
    Friend Const COS_SymbolListCollEventID As String = "DF3EDA84-F0CF-4F04-BC52-18D2927368F2"
    'COS_CriteriaRule
    Friend Const COS_CriteriaRuleClassId As String = "21D40637-D21D-429D-8927-7374B6DF029E"
    Friend Const COS_CriteriaRuleInterfaceId As String = "C1035200-61C7-486C-886D-EB9103D72FED"
    Friend Const COS_CriteriaRuleEventID As String = "1BDFF12E-D98B-41E6-B970-99DF347564AB"
    'COS_CriteriaRuleColl
    Friend Const COS_CriteriaRuleCollClassId As String = "CDEB0116-7CD8-4D5A-B465-6EF6BB11D5AD"
    Friend Const COS_CriteriaRuleCollInterfaceId As String = "A0EAB86E-0A6F-483D-8227-E6068D210A71"
    Friend Const COS_CriteriaRuleCollEventID As String = "A799B86B-F216-4C0E-A986-1D163A832587"
    'CCustomGroup
    Friend Const CCustomGroupClassId As String = "5CC7A071-AD79-4E40-9021-A2E5911DBECD"
    Friend Const CCustomGroupInterfaceId As String = "463CD0DE-6CC5-4596-A1A7-DF8EABDB5DB8"
    Friend Const CCustomGroupEventID As String = "1BE43E93-60A4-4B6B-A183-45B9127A16BD"
    'CCustomGroupCollection
    Friend Const CCustomGroupCollectionClassId As String = "990C25E3-5D8D-45CB-8737-433871605B83"
    Friend Const CCustomGroupCollectionInterfaceId As String = "CB42C7C3-95E6-4565-962A-6198121FD8CF"
    Friend Const CCustomGroupCollectionEventID As String = "272826E0-36C4-4973-9B21-56950405EC19"
    'CCustomGroupManager
    Friend Const CCustomGroupManagerClassId As String = "90D98A25-DA79-4E6B-801E-F9A8A514C224"
    Friend Const CCustomGroupManagerInterfaceId As String = "FEC40A35-DDD4-4FD5-9B10-A2684156A8AB"
    Friend Const CCustomGroupManagerEventID As String = "9ACEF4B1-2E48-45DF-AA33-916D1CF3A095"
    'CNSSymbol
    Friend Const CNSSymbolClassId As String = "ED71580C-C07D-4C2B-9172-DACD611C54DF"
    Friend Const CNSSymbolInterfaceId As String = "30803157-72B9-444C-AC6C-7B38562DA5A7"
    Friend Const CNSSymbolEventID As String = "2B4859E2-18F2-4F1D-9678-A9CFEE1563D0"

    ''' <summary>
    ''' CSecurity, CSubscription and CSubscriptionCollection keep the three-constant pattern but
    ''' lack the heading comments that the earlier groups carry.
    ''' </summary>
    Friend Const CSecurityClassId As String = "124A6A7A-C0F3-4190-AC30-9839E30D2FCA"
    Friend Const CSecurityInterfaceId As String = "FECFEAFA-2045-44DF-8145-370581EE7D72"
    Friend Const CSecurityEventID As String = "56E2C1ED-A919-4BCF-A622-955C8B7ACA1F"
    Friend Const CSubscriptionClassId As String = "ACCB3024-C410-4549-B9F3-C6C353C103A7"
    Friend Const CSubscriptionInterfaceId As String = "C8599790-DEBE-49FA-AEE0-B4AD35411E44"
    Friend Const CSubscriptionEventID As String = "43D7B64D-C9B4-4455-97FD-1669933AADD0"
    Friend Const CSubscriptionCollectionClassId As String = "FF967C53-2E13-4E7B-929D-B02776C641A2"
    Friend Const CSubscriptionCollectionInterfaceId As String = "6C5A064A-0A20-4BE2-83BB-32458243106A"
    Friend Const CSubscriptionCollectionEventID As String = "E9436222-C6BC-40AA-BCF6-B88FD355CB82"
    ''' <summary>
    ''' This pair uses some lowercase hex digits. GUID parsing ignores letter case, so these strings
    ''' name the same identity as an all-uppercase spelling would.
    ''' </summary>
    Friend Const CActivePatternClassID As String = "41EA86DC-F4D1-4ff8-AD4F-380CCAFBC11C"
    ''' <summary>
    ''' CActivePattern has a class ID and an interface ID but no event ID, matching the earlier
    ''' CNSDataLib, CLSNSData and CIni groups rather than the three-constant groups.
    ''' </summary>
    Friend Const CActivePatternInterfaceID As String = "63AF8AC1-372B-46a8-AE4F-B5BB6CB919F2"
End Module
