''' <summary>
''' Fixed COM identifiers for the types this library exposes, one constant per type. A published
''' value must never be edited, because a COM client finds a type by its identifier, not by its
''' name. Renaming the constant is harmless; changing the string is not.
''' </summary>
Module modGUIDs
    ''' <summary>
    ''' Kept apart from every type identifier below, and must not equal any of them. All values in
    ''' this module use the 8-4-4-4-12 hexadecimal form without braces, and a new entry must keep
    ''' that form to be read as a GUID.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "9198B818-EC0F-4440-A0AC-4BFCC96392CE"

    ''' <summary>
    ''' A class and the interface it exposes each need their own identifier, so the two values of a
    ''' pair must differ. Swapping them between the pair's constants changes both registered
    ''' identities at once.
    ''' </summary>
    Friend Const CBaseLibClassId As String = "5E3B13D4-AACE-4D75-8FBD-1EF4978DACE0"
    ''' <summary>
    ''' Friend keeps the name inside this assembly, and Const makes the compiler copy the string
    ''' into every place that uses it. An edited value therefore takes effect only after a rebuild.
    ''' Each value here is 36 characters long: 32 hex digits plus four hyphens, grouped as 8, 4, 4,
    ''' 4 and 12 (8+4+4+4+12 = 32).
    ''' </summary>
    Friend Const CBaseLibInterfaceId As String = "06F01FE1-1FC2-4627-B31D-59A6E5012ACF"


    ''' <summary>
    ''' Constants in this first group end in "GUID" with no underscore, and later groups use
    ''' "_GUID". The suffix only affects the constant's name, never the registered value, so either
    ''' style is fine for new entries.
    ''' </summary>
    Friend Const INSVotingSignalsGUID As String = "BDE4AD67-315E-4308-ADFE-334E3A449A84"
    ''' <summary>
    ''' The vote-line and voting-signals identifiers sit together only for reading. Their values are
    ''' unrelated, and the "INS" or "IOT" prefix belongs to the constant's name alone. Nothing in
    ''' the stored string reflects the prefix, so the name is no guide to which group a value came
    ''' from.
    ''' </summary>
    Friend Const INSVoteLineGUID As String = "148DBFBD-4D03-4B78-B079-B486B12158A5"

    ''' <summary>
    ''' System.Guid parsing ignores the letter case of hex digits, so an upper-case and a lower-case
    ''' copy of one value give the same 128-bit identifier. Writing every entry in upper case keeps
    ''' a plain text search enough to spot a repeated value before adding a new one.
    ''' </summary>
    Friend Const INSIndicatorGUID As String = "53442FA7-B2FD-4D53-9E6E-B9DF770B857A"
    ''' <summary>
    ''' INSStopInfoGUID and TypeStopInfo_GUID in the record group have related names but different
    ''' values. They sit in different groups and name different types, so neither value may be
    ''' copied onto the other.
    ''' </summary>
    Friend Const INSStopInfoGUID As String = "77598A75-493F-498B-B102-A112CAE883A0"

    ''' <summary>
    ''' If two types claimed one value, both would write their registration under the same key, and
    ''' the later one would overwrite the earlier. A new entry gets a freshly generated GUID.
    ''' Altering a digit of an existing string yields something that still parses but was never
    ''' generated.
    ''' </summary>
    Friend Const INSStrategyBlockGUID As String = "818375BD-E9EC-4EED-9F6D-BA6C874E19C3"
    Friend Const INSMeasureGUID As String = "2F1BAF9B-FA12-4B66-AEE6-34AA54D03D6A"

    ''' <summary>
    ''' IOTSystemGUID is distinct from enuSystemClass_GUID and enuSystemPlotType_GUID further down.
    ''' A shared word in two names never implies a shared or derived value.
    ''' </summary>
    Friend Const IOTSystemGUID As String = "63A57A66-5323-4BE4-A529-0DA090684509"


    ''' <summary>
    ''' INSStopsGUID and enuStops_GUID in the enumeration group hold different values. Their names
    ''' differ only in prefix and in the suffix style described above, so check the whole name when
    ''' editing either one.
    ''' </summary>
    Friend Const INSStopsGUID As String = "E4890AE6-319B-4B5D-95C1-AB6A2E441578"


    ''' <summary>
    ''' Nothing in this module ties a constant to its type; that link exists only where other code
    ''' in the assembly refers to the constant by name. Deleting a constant that is still referenced
    ''' stops the build, which shows that some type would lose its identifier.
    ''' </summary>
    Friend Const INSSDKTestingGUID As String = "DCEFC085-3574-4E04-A6D4-ADD20D070C22"
    ''' <summary>
    ''' This is a separate identity from IOTAnalyzeNotify_GUID further down, despite the similar
    ''' name. The two must stay distinct values, and merging them would make two interfaces share
    ''' one identity.
    ''' </summary>
    Friend Const INSAnalyzeNotifyGUID As String = "93D87377-0031-46FF-A61F-48632E646712"

    ''' <summary>
    ''' This is a separate identity from IOTDataNotifyGUID below. Each interface keeps its own value
    ''' even where the names nearly match.
    ''' </summary>
    Friend Const INSDataNotifyGUID As String = "A61F5B60-17E6-4763-9F26-83F5B5449F4F"


    ''' <summary>
    ''' INSCalculationsGUID is unrelated to enuCalculationMethod_GUID and enuCalculationType_GUID in
    ''' the enumeration group. The three values differ and are used independently.
    ''' </summary>
    Friend Const INSCalculationsGUID As String = "5BF89E69-5E7E-44D2-8DDA-31ED11C22C2B"

    ''' <summary>
    ''' The three mouse entries share a word but not a value. Changing one leaves the other two
    ''' alone, and a client that asks for one value never receives a type registered under another.
    ''' </summary>
    Friend Const INSMouseGUID As String = "268E3E91-1630-4252-B2EE-AFE5A53D37EF"
    Friend Const INSMouseCBGUID As String = "4FC5C0B9-490C-4E87-BE70-143D817F81B1"
    Friend Const INSMouseFormGUID As String = "E0E053E0-B385-454E-B085-1FE6256D6358"

    Friend Const INSLoadSaveGUID As String = "2AB19812-9CE7-4A8C-B7F4-4CC481ED4D0C"

    ''' <summary>
    ''' IOTTestingGUID and INSSDKTestingGUID above share a word but hold separate values. Grouping
    ''' by prefix and topic in this module is loose, so search by name before deciding a type has no
    ''' identifier yet.
    ''' </summary>
    Friend Const IOTTestingGUID As String = "28FD62C5-564E-46DA-8CE7-181198F620F8"
    Friend Const IOTVBAScriptNotifyGUID As String = "A011AF68-4ADD-4296-A8D3-F246CC5DAF69"
    Friend Const IOTWalkForwardGUID As String = "9F0C1A44-545D-46E4-B58A-B1D62DB9C058"

    ''' <summary>
    ''' INSBrokerCommGUID is separate from INSBrokerage_GUID and from the IBroker entries in the
    ''' public interface group. Every broker-related name here carries its own value.
    ''' </summary>
    Friend Const INSBrokerCommGUID As String = "0C59951A-C237-4CA5-AF92-1F352B955997"

    ''' <summary>
    ''' IOTDPMgrGUID, IOTDPGUID and INSDPGUID are three different values despite their overlapping
    ''' names. A maintainer adding a fourth "DP" entry should compare against all three.
    ''' </summary>
    Friend Const IOTDPMgrGUID As String = "817D25B6-2937-4218-A44E-B746027A3000"

    ''' <summary>
    ''' INSSymbolGUID, tSymbol_GUID and TypeSymbolInfo_GUID in the record group are three distinct
    ''' values. Each identifies only the type that references it.
    ''' </summary>
    Friend Const INSSymbolGUID As String = "30932ECE-61B4-486A-A07F-3B51D3ADE6B7"
    Friend Const IOTCotGUID As String = "B6F9648B-D9EC-492E-AEB8-F963FC683FD1"
    ''' <summary>
    ''' VB names are not case-sensitive, so "COT" and "Cot" count as the same spelling. These two
    ''' constants differ only because of the extra "CommodityData". A new constant whose name
    ''' differed from an existing one only in letter case would be a duplicate declaration and would
    ''' not compile.
    ''' </summary>
    Friend Const IOTCOTCommodityDataGUID As String = "4DE5E11F-F0FA-42D0-A937-A18946B86510"
    ''' <summary>
    ''' IOTSeasonalityDataGUID is separate from ISeasonalityModuleBase_GUID and from the seasonality
    ''' enumeration entries near the end of the module.
    ''' </summary>
    Friend Const IOTSeasonalityDataGUID As String = "5A23C586-30C1-47C9-B120-C8DA09ED7573"

    Friend Const INSDPGUID As String = "94361264-5B8D-4877-A55D-90F0752500FD"
    ''' <summary>
    ''' A settings or display type named after another type still gets its own identifier. The same
    ''' holds for INSPlottableSettingsGUID below and its plain counterpart.
    ''' </summary>
    Friend Const INSDisplaySettingsGUID As String = "31FD6692-B5CA-4813-A81F-638C2B0AE86A"

    Friend Const INSPlottableGUID As String = "55C60DEA-FC01-4D4F-861C-ABBFDFFE95D6"
    Friend Const INSPlottableSettingsGUID As String = "F0F21B5F-783C-42E9-9A59-12CCF4DBA378"

    ''' <summary>
    ''' Short names like INSINIGUID are used as they stand. Renaming a constant means updating every
    ''' reference in the assembly, but the registered identity stays the same because it comes from
    ''' the string.
    ''' </summary>
    Friend Const INSINIGUID As String = "0111C144-F435-4B47-8155-A55D2E870902"

    Friend Const INSIndicatorLibGUID As String = "8F6CD7A8-BE7D-4DFF-8DB2-68FFA27B2026"

    ''' <summary>
    ''' IOTRTDataGUID has no link to enuRTStatistic_GUID, enuRTStartup_GUID or enuRTStatusCode_GUID
    ''' further down. Shared "RT" letters in names carry no meaning for the values.
    ''' </summary>
    Friend Const IOTRTDataGUID As String = "798F587A-99E3-41E5-8D40-341BBD29461B"
    ''' <summary>
    ''' This must not be confused with INSDataNotifyGUID above. Similar names, separate identities.
    ''' </summary>
    Friend Const IOTDataNotifyGUID As String = "5D426817-347F-4D91-BD59-AE1E011CE99A"
    ''' <summary>
    ''' IOTDataNotifyTicksGUID is a separate identity from IOTDataNotifyGUID just above. A name that
    ''' extends another name does not make its type a sub-part of the other, and the two values are
    ''' unrelated.
    ''' </summary>
    Friend Const IOTDataNotifyTicksGUID As String = "BB75A7B8-5C31-4D87-B448-7CCB5D64B7E5"
    Friend Const IOTDPGUID As String = "4829DA7D-291C-419F-8B8D-B94C04A55AB0"

    ''' <summary>
    ''' Each constant's value is fixed at compile time, so nothing at run time can reassign it. Any
    ''' change to an identifier goes through this file and a rebuild.
    ''' </summary>
    Friend Const INSTradePeriodPCGUID As String = "E209A555-8C0F-4AC4-A7F2-149C5909D52C"


    Friend Const IOTGraphGUID As String = "0A06477F-BA3E-4E61-B118-049E7DAD912D"
    ''' <summary>
    ''' IOTGraphManagerGUID differs from IOTGraphNotify_GUID in the public interface group and from
    ''' the enuGraph entries. A manager, its notify interface and its enumerations each need a value
    ''' of their own.
    ''' </summary>
    Friend Const IOTGraphManagerGUID As String = "1B8D0918-93AC-49D0-BDBC-000418F9CA91"
    ''' <summary>
    ''' IOTCollectionGUID and INSCollection_GUID in the public interface group hold different
    ''' values. Their names look close, but they identify different types and must not be swapped.
    ''' </summary>
    Friend Const IOTCollectionGUID As String = "5D770B63-72DC-4578-8319-1E9DB0C8D7D9"
    Friend Const IOTPictureGUID As String = "A78F5479-7B42-4912-8FB6-829597BA6A9C"

    Friend Const IOTSystemPlotGUID As String = "FA58EF11-C943-4DDB-AA8D-AB3F649B2372"
    ''' <summary>
    ''' A revised interface gets a new identifier next to the earlier one instead of replacing it.
    ''' IOTSystemPlotGUID keeps its value so callers built against the earlier interface still find
    ''' it.
    ''' </summary>
    Friend Const IOTSystemPlotExGUID As String = "3451EB2A-68BF-47E3-B76E-02B722E80749"

    Friend Const IOTSignalsGUID As String = "5D5D2FF6-C14A-4507-BA72-7488EDCA054F"
    ''' <summary>
    ''' The same rule applies here: IOTSignalsGUID stays unchanged beside its extended form.
    ''' </summary>
    Friend Const IOTSignalsExGUID As String = "C3875F7A-D765-4CCC-80E0-48201DAE27A6"

    Friend Const IOTDownloadGUID As String = "734302CE-27F2-4BB6-808D-F59C8B94BF23"
    ''' <summary>
    ''' IOTDownloadGUID keeps its value, and the V2 interface has its own.
    ''' </summary>
    Friend Const IOTDownloadV2GUID As String = "2F39D954-C645-4361-9842-954F42364599"

    Friend Const IOTProcessGUID As String = "AFE5616E-D7C0-40D6-AF51-866A7DB6220C"
    ''' <summary>
    ''' IOTProcessStatusGUID is a separate type's identifier, not a revision of IOTProcessGUID.
    ''' Going by names, only the V2 entry below stands in that relation.
    ''' </summary>
    Friend Const IOTProcessStatusGUID As String = "9EFD34A8-38DA-4F94-B3A1-18A8B03E04CE"
    ''' <summary>
    ''' IOTProcessGUID keeps its value alongside the V2 entry. Adding a version means adding a
    ''' constant, never editing the old one.
    ''' </summary>
    Friend Const IOTProcessV2GUID As String = "B3FF74A4-A06C-4A81-89A9-45182F25C935"

    ''' <summary>
    ''' The "V2" in this name is part of the constant's name only. A client finds the type by the
    ''' string, so the suffix has no effect outside this assembly.
    ''' </summary>
    Friend Const IOTRealTimeV2GUID As String = "5083BBA8-87D9-43B8-B5BB-97F9C7C55EED"
    Friend Const IOTRealTimeClientGUID As String = "11082551-023B-4A5B-9B63-AEADCD4E5E70"

    ''' <summary>
    ''' INSTimeZoneMgrGUID, INSTimeZoneGUID and enuNSTimeZone_GUID in the enumeration group are
    ''' three different values for three types.
    ''' </summary>
    Friend Const INSTimeZoneMgrGUID As String = "F5E59EC2-89A1-4C2E-B8EC-9C7F11F9C9BD"
    Friend Const INSTimeZoneGUID As String = "C8F423C0-89E2-474A-8513-5393C9D7DAB0"

    Friend Const INSChartGUID As String = "66E4DA72-B013-45BA-B313-C5D79D1F38A8"
    ''' <summary>
    ''' A client that implements an events or callback interface answers to the identifier it was
    ''' built with. Changing this value would stop existing event sinks from being matched, even
    ''' though the code here would still compile.
    ''' </summary>
    Friend Const INSChartMenuEventsGUID As String = "85C6F121-19FD-403D-AFC5-F8CABF214174"

    ''' <summary>
    ''' An enumeration identifier placed among the interface identifiers. The grouping in this
    ''' module is only for reading; where a constant sits has no effect on what it identifies.
    ''' </summary>
    Friend Const enuChartRightClickGUID As String = "34463062-ED86-4BAA-9937-482BED0C7AF2"

    '=========================
    ' (Public Interfaces)
    '=========================

    Friend Const IAccount_GUID As String = "170D1B1F-6DA4-4BDE-A78F-38FEC3883080"
    ''' <summary>
    ''' A collection and its element type each carry their own identifier. The same pattern recurs
    ''' for orders, positions, routes, broker clients and order notifications.
    ''' </summary>
    Friend Const IAccountCollection_GUID As String = "2BB1E581-4E7E-48C8-B832-E9BFCAD0896A"
    ''' <summary>
    ''' Events-notify identifiers are matched on the client side when a caller implements them. Like
    ''' the callback entries above, they stay fixed once published.
    ''' </summary>
    Friend Const IAccountEventsNotify_GUID As String = "EFECC646-DE9E-46D6-9541-63F68A2F3BF7"
    Friend Const IAlert_GUID As String = "1469BAF5-E2E3-4D3E-9B0F-781C8714C32B"
    Friend Const IAlertManager_GUID As String = "070D7C0D-513A-408B-B568-D083B1E48BFA"
    Friend Const IAlertNotify_GUID As String = "74B163E3-CCC4-4C7A-8020-B96EA49FF917"
    ''' <summary>
    ''' IFulcrumNotify_GUID sits among the alert entries, though by name it belongs with
    ''' IFulcrum_GUID and IFulcrumManager_GUID further down. Order in this list has no effect, so
    ''' entries can be moved for reading without changing anything.
    ''' </summary>
    Friend Const IFulcrumNotify_GUID As String = "6F67C4B4-3E64-4A90-954B-09B2DEAA99CD"
    Friend Const IAnalyze_GUID As String = "C74ABD82-7F26-44F3-BA19-F08F32E7A7B8"
    Friend Const IAnalyzeManager_GUID As String = "3A8E33AA-63C0-4AFE-B9CB-4FBDC8A7CFC4"
    Friend Const IBrokerClient_GUID As String = "2ABAAAA6-6F76-4041-9FEF-43AFBEC808B8"
    Friend Const IBrokerClientCollection_GUID As String = "93782F9D-5A43-45D9-A7C6-FB75CB900431"
    Friend Const IBrokerEventsNotify_GUID As String = "D5A53FC2-9C19-4120-8089-90035CE5924E"
    Friend Const IBrokerManager_GUID As String = "4514F430-6956-4050-A6E4-17A26B9FE669"
    Friend Const ICIDE_GUID As String = "2F448016-52C2-411B-8430-712803158A56"
    Friend Const ITelvoDexager_GUID As String = "6C1503DD-22D2-457D-A9DE-1CCE780E4873"
    Friend Const IGameControl_GUID As String = "05F8007D-9ABA-4B45-947B-61652B3BDB9B"
    Friend Const ILabControl_GUID As String = "64420505-6956-4F56-AB0F-AE6BF9EB98FE"
    Friend Const INSBrokerage_GUID As String = "A17931CB-8A47-4EBD-BED4-85EAE9BA7352"
    Friend Const INSCollection_GUID As String = "585F8381-1EBC-4F6D-91E4-DD86ECF2B1E2"
    Friend Const INSGenericCallback_GUID As String = "C5F91312-E63C-472A-BBF6-7A729C987533"
    ''' <summary>
    ''' This group holds eight constants whose names begin with "IOrder", including
    ''' IOrderNotificationEventsNotify_GUID further down. Each one has its own value, and related
    ''' names never share one.
    ''' </summary>
    Friend Const IOrder_GUID As String = "044DF87C-C0EB-4255-8D8B-A9BC1B3FD504"
    Friend Const IOrderNotification_GUID As String = "737654D9-B0FC-4D11-87FB-4D6812CEACFF"
    Friend Const IOrderNotificationCollection_GUID As String = "0ADAA9E1-AD33-4900-B2DB-FA30302FC91E"
    Friend Const IOrderSupport_GUID As String = "FDC10A1B-0730-4FD2-A513-4471D0F5785D"
    Friend Const IOrderCollection_GUID As String = "6E0A81C5-02AB-4DA8-B702-40949036BB1A"
    Friend Const IOrderEventsNotify_GUID As String = "6521626D-859D-43C2-8C23-E34B5993FC49"
    Friend Const IOrderHistoryList_GUID As String = "08DAD897-2F42-41BB-976D-5A5534667DEB"
    Friend Const IOTAnalyzeNotify_GUID As String = "D240B1F9-8E1A-42ED-9455-CBFC4FD00C2F"
    Friend Const IOTGraphNotify_GUID As String = "FFD43666-D071-400C-A3C6-D03CC6FFEF8B"
    Friend Const IOTLanbeTro_GUID As String = "E3579DE4-D7A7-4F8A-A948-7D94D1AD650B"
    Friend Const IOTUIDataServer_GUID As String = "24F8DEC7-3B88-473D-AF6F-B2616D7D2A58"
    Friend Const IOTUtility_GUID As String = "0B910A68-2F22-4B62-B04C-39E81BD77D6A"
    Friend Const IOrderNotificationEventsNotify_GUID As String = "6BF65546-4CF1-4648-BE1A-B72F66192BF7"
    ''' <summary>
    ''' The position family (item, manager, collection, history collection and events) uses five
    ''' separate values. A collection variant never reuses its item's identifier.
    ''' </summary>
    Friend Const IPosition_GUID As String = "D235CE53-3DC9-40F5-8F17-A57FBBCA4017"
    Friend Const IPositionManager_GUID As String = "1E1671B2-4C7F-4A92-99E5-170CD243C942"
    Friend Const IPositionCollection_GUID As String = "37F73FC0-56F8-446B-AF34-C12B04B289CA"
    ''' <summary>
    ''' IPositionHistCollection_GUID and IPositionCollection_GUID are two different collection
    ''' identities. Confusing them would register one collection under the other's identifier.
    ''' </summary>
    Friend Const IPositionHistCollection_GUID As String = "63F909D6-FD3C-47ED-B20F-C16C28B0BA6E"
    Friend Const IPositionEventsNotify_GUID As String = "1ED8528D-A866-48C0-9221-9C2964B9C4C5"
    Friend Const IQuoteEventsNotify_GUID As String = "5906A09C-183A-4A68-A557-2316A6A686F5"
    Friend Const IQuoteManager_GUID As String = "66C17B2D-D277-4F79-AF29-D3FC5CFA5672"
    Friend Const IRoute_GUID As String = "24F69234-E4C0-4526-AB26-12FE1DBEB1C5"
    Friend Const IRouteCollection_GUID As String = "79951F63-9500-432C-A32F-1E62CB92C094"
    Friend Const IRTManagerEvents_GUID As String = "77F6EFEF-5547-4FE9-8A6A-A7DD631036D9"
    Friend Const IFulcrum_GUID As String = "2CF69EA7-8E11-4DA6-9643-D191C1C13631"
    Friend Const IFulcrumManager_GUID As String = "0291A89A-5BCA-4DA7-9BD6-536574EA10A1"
    ''' <summary>
    ''' IMoneyZoneModuleBase_GUID, ISeasonalityModuleBase_GUID and IPairTraderModuleBase_GUID share
    ''' the "ModuleBase" ending but hold three unrelated values.
    ''' </summary>
    Friend Const IMoneyZoneModuleBase_GUID As String = "264B8E6F-A5FD-420E-B243-AAC2182AC6FA"
    Friend Const ISeasonalityModuleBase_GUID As String = "D7A0B0A2-5688-4157-B455-57ED8C1D4920"
    Friend Const ITradeCondition_GUID As String = "4A3CAAB3-0BD8-489F-BC09-63AAD8058232"
    ''' <summary>
    ''' The trade-plan family spreads over the plan, its template, manager, order, state, step,
    ''' events and condition types. Each entry here is a separate identity.
    ''' </summary>
    Friend Const ITradePlan_GUID As String = "D1537E2C-D981-474F-A3B1-2740003B8AB2"
    Friend Const ITradePlanTemplate_GUID As String = "1C64414F-96FC-434B-8993-C01693C2D139"
    Friend Const ITradePlanManager_GUID As String = "851AEA5D-73B7-4917-A64B-47A75ECE0EAA"
    ''' <summary>
    ''' Another enumeration identifier sitting in the interface group. Its position here has no
    ''' effect on its value or its use.
    ''' </summary>
    Friend Const enuInvestmentMethod_GUID As String = "652E4731-FC25-4CE5-BF42-08C216E308F1"
    Friend Const ITradePlanOrder_GUID As String = "E0DBD7DA-2295-424D-B69C-76222DFBE27D"
    ''' <summary>
    ''' ITradePlanState_GUID is not the same value as TypeTradePlanState_GUID in the record group.
    ''' One name belongs to this interface group and the other to the record group.
    ''' </summary>
    Friend Const ITradePlanState_GUID As String = "8D98C8C6-D565-4D42-B0F6-C0F8B4D4AD3C"
    Friend Const ITradeStep_GUID As String = "C0FDCA41-4E62-44E2-BA5A-0FCFF4FB6D9D"
    Friend Const IMultiLeg_GUID As String = "A88DCB52-FED8-4035-B884-25285B354A6F"
    Friend Const ITradePlanEventsNotify_GUID As String = "4B33A62A-9DEA-4FB5-95D2-19D8B58484BA"
    Friend Const IWindowInfo_GUID As String = "25A0DB6C-F2B8-4A67-BAE5-8247A414CAB4"
    Friend Const IDataStoreResult_GUID As String = "05CAE9E7-90D5-4541-BE27-1B832DB2D666"
    Friend Const IProfitData_GUID As String = "11140551-80EE-4CA2-9852-4D8B36FD1737"
    Friend Const ICommandProcessor_GUID As String = "5A1A5E2F-9B03-4310-A852-0B54FD95D16F"
    ''' <summary>
    ''' IOTListBoxOwnerDrawn_GUID and enuOwnerDrawn_GUID in the enumeration group are different
    ''' values despite the shared words.
    ''' </summary>
    Friend Const IOTListBoxOwnerDrawn_GUID As String = "CCD9CF6F-337F-4C40-9A75-E82FD1D21DA5"
    Friend Const IWorld_GUID As String = "F8F1D069-DDC2-42B8-B708-C03898E7FBC2"
    ''' <summary>
    ''' ILanraFen_GUID and ILanraFenList_GUID just below are distinct. As with the other item and
    ''' list pairs, they must never be made equal.
    ''' </summary>
    Friend Const ILanraFen_GUID As String = "CDDA1FE4-66C2-43A4-BA13-FD9D0844DF5F"
    Friend Const ILanraFenList_GUID As String = "5FE43835-9977-4B7C-B8D3-AEA8160182AC"
    ''' <summary>
    ''' IDataServer_GUID, IOTUIDataServer_GUID above and IAnalyzeServer_GUID below are three
    ''' different values. A "Server" name gives no hint that values are shared.
    ''' </summary>
    Friend Const IDataServer_GUID As String = "0638E0D6-3095-477C-A714-42F11A82F767"
    ''' <summary>
    ''' The three easy-setup entries (manager, setup and column) each get their own value. A type
    ''' added to this family gets a freshly generated one.
    ''' </summary>
    Friend Const IEasySetupManager_GUID As String = "34772E5C-4578-4255-A71D-DA76A2A8EE9E"
    Friend Const IEasySetup_GUID As String = "D930999E-B7EB-4727-92BA-70B660A1ECA7"
    Friend Const IEasySetupColumn_GUID As String = "88DA67C2-A278-4AEB-9EEC-083287885336"
    Friend Const IDynamicTrendManager_GUID As String = "E6CDE070-018A-4F23-82D9-188C73566448"
    Friend Const IDynamicTrend_GUID As String = "75C544B5-70DB-4521-8FAB-1F48835EF4BA"
    ''' <summary>
    ''' The option family spans seven interface entries here, from contract and manager to the
    ''' search and finder settings. None reuses another's value.
    ''' </summary>
    Friend Const IOptionContract_GUID As String = "72CD48DB-90CB-494A-B961-A63D9CE42712"
    Friend Const IOptionable_GUID As String = "446E53E5-1DB8-44DB-9B28-513F90DD6DE7"
    Friend Const IOptionsManager_GUID As String = "82088944-1C70-4378-B5B2-654CB82C1B28"
    Friend Const IOptionFinderSettings_GUID As String = "66B74DD0-BF50-4091-ACA8-F39C9A0C65A6"
    Friend Const IOptionSearchSettings_GUID As String = "6D761A56-D11D-4FEA-9E06-CFCDD52BF078"
    Friend Const IOptionSearchEquivalency_GUID As String = "98D65775-F3B8-4CCA-8A98-77671F16DCB7"
    Friend Const IOptionSearchDistance_GUID As String = "7789998B-E417-4116-8C22-CC27EE5CFA66"
    ''' <summary>
    ''' IOmniDataDownload_GUID and IOmniDataBatchDownload_GUID are separate from each other and from
    ''' IOTDownloadGUID and IOTDownloadV2GUID in the first group.
    ''' </summary>
    Friend Const IOmniDataDownload_GUID As String = "89BB2E46-116D-4EDF-B8DC-26378E6D090F"
    Friend Const IOmniDataBatchDownload_GUID As String = "A81292EC-3A75-48C2-A459-B494CC45E5C1"
    Friend Const IPairTraderModuleBase_GUID As String = "BD8F8205-01A0-4FFC-A541-89BEA4436D09"
    Friend Const IPeriod_GUID As String = "4B9C6B26-0D88-40AB-9225-6E0342B8143A"
    Friend Const IDSSManager_GUID As String = "FB7525C9-14B3-4D02-9424-4B2984EFB0AA"
    Friend Const IStrategyRunnerManager_GUID As String = "3FA12080-9A1B-4920-936F-4AB93221620B"
    Friend Const IStrategyRunnerSubscriber_GUID As String = "8E1FDAC5-8AC8-4235-8B91-B120C633DC28"
    Friend Const ISDKAuthorize_GUID As String = "58098914-C499-4369-825C-EAF46B0D815C"
    Friend Const IVotingEngineLib_GUID As String = "858446DB-CF9A-4610-9EC8-2843DF798D00"
    Friend Const IITSManager_GUID As String = "F2AB447B-A709-4097-A7FA-090AA4B7F874"
    Friend Const IPositionDatabase_GUID As String = "6EA6E437-4A4E-426B-AAB3-FBEE3285FC27"
    Friend Const IAnalyzeServer_GUID As String = "15E647ED-1E67-49D7-A70D-3BDBDB2E5A15"
    ''' <summary>
    ''' This class and interface pair follows the same rule as the one at the top of the module: two
    ''' distinct values, one for the class and one for its interface.
    ''' </summary>
    Friend Const CSFDataClassID As String = "FA88D7F1-D55D-441E-AF4D-8E475B77EE9E"
    ''' <summary>
    ''' This pair uses an "ID" suffix instead of "_GUID", like the class and interface pair at the
    ''' top of the module. The suffix is naming style only and does not affect the value.
    ''' </summary>
    Friend Const CSFDataInterfaceID As String = "A3270B2E-CAF2-4E41-9F38-31A0E347762F"


    '=========================
    ' (Public Enumerations)
    '=========================

    Friend Const enuAccountValues_GUID As String = "BEA65FD1-94C5-458F-843C-0A9BC3F2F7AF"
    ''' <summary>
    ''' Enumerations exported through COM carry their own identifiers as well. These values must
    ''' stay as fixed as the interface values, and none may repeat a value from another group.
    ''' </summary>
    Friend Const enuBarPos_GUID As String = "A8E6E3C4-4CB2-465E-BB8A-942AC6A37AF2"
    ''' <summary>
    ''' enuBrokerService_GUID and enuService_GUID further down are two different enumeration
    ''' identities.
    ''' </summary>
    Friend Const enuBrokerService_GUID As String = "5A71ABA4-C868-4D00-ADB7-A6F513473EF8"
    Friend Const enuBasketType_GUID As String = "C54FFDEA-32F9-48D0-A354-5E1A147C29E9"
    Friend Const enuBoxStyle_GUID As String = "A1BD69DB-656D-4820-A583-EBAA08510FE8"
    ''' <summary>
    ''' enuCalculationMethod_GUID, enuCalculationType_GUID and enuDPCalculationType_GUID below are
    ''' three separate values. An edit to one never carries over to the others.
    ''' </summary>
    Friend Const enuCalculationMethod_GUID As String = "0184C3C7-592C-4197-83F3-D8AE5B1E497C"
    Friend Const enuBrokerHistory_GUID As String = "0B2E6F68-DCDF-490B-B30A-A709A4AB3D75"
    Friend Const enuCalculationType_GUID As String = "A2DE580E-3140-47EB-9533-F1427D2F342E"
    Friend Const enuChartColorScheme_GUID As String = "EB445D03-D7A1-4C78-819F-9B05CB64D9A5"
    Friend Const enuChartField_GUID As String = "16CFC7D5-E9C4-4EE4-A850-0DF3971AFB2A"
    Friend Const enuDataChangedType_GUID As String = "5491B28E-EBAE-41EC-AC92-64147B351648"
    Friend Const enuDPCalculationType_GUID As String = "4DB30F72-FE1E-4C01-BA13-526C3541A5BC"
    ''' <summary>
    ''' The string identifies the enumeration type as a whole. It says nothing about the numeric
    ''' values of the enumeration's members, which are declared wherever the enumeration itself is
    ''' defined.
    ''' </summary>
    Friend Const enuErrorCode_GUID As String = "36876A0A-F0BB-4ACA-A78D-ED830FD53C5D"
    Friend Const enuFieldType_GUID As String = "A33433B2-CBD9-496C-BFED-8AA5EA4046F2"
    Friend Const enuGraphProp_GUID As String = "F0BA3E1A-165F-493D-A612-97037BA02660"
    Friend Const enuGraphType_GUID As String = "2EC041F8-0111-4FA3-BA6C-89828A1AEE24"
    Friend Const enuAITrain_GUID As String = "25AB6703-0EA8-43E0-A542-07EBB83F113B"
    Friend Const enuChartType_GUID As String = "FED940F3-1F4C-4D10-A65E-42D394B7065F"
    Friend Const enuTargetMethod_GUID As String = "C22DD976-BDAA-46E3-99EB-462E4679E048"
    Friend Const enuTargetMode_GUID As String = "BC57B329-064C-48C9-8E83-15B29B9F8915"
    ''' <summary>
    ''' enuDirection_GUID is one of several direction enumerations, along with the offset,
    ''' option-finder, pattern and signal-alert ones. Each has its own value.
    ''' </summary>
    Friend Const enuDirection_GUID As String = "3EC94936-9330-4E32-B927-5FC7C3202F0C"
    Friend Const enuDPConfirmation_GUID As String = "CCAAB08B-D765-4D97-9AF1-354F891EB036"
    Friend Const enuField_GUID As String = "19ED3394-BFCC-4EF4-BD2E-E42DD6D317C9"
    Friend Const enuFillStyle_GUID As String = "72942B80-13F6-4B04-9B44-615347259AF5"
    Friend Const enuKeyMasks_GUID As String = "FF439523-3C63-4874-87D5-B6BFF0972411"
    Friend Const enuLineStyle_GUID As String = "DEBFC2F0-A7F9-4E76-9D60-28FCBFEA40F3"
    Friend Const enuLockType_GUID As String = "61C70E2F-4AA6-4950-8339-1B344FE64184"
    Friend Const enuIndicatorType_GUID As String = "8315F1B8-FF0A-4ECF-A0FB-5189E33065AB"
    Friend Const enuLineFlags_GUID As String = "B98DEA4D-BA34-4C8B-8ACC-7B6B8F1F4B39"
    ''' <summary>
    ''' A few entries here start with "enum" and not "enu". The prefix is part of the constant's
    ''' name only and does not mark a different kind of identifier.
    ''' </summary>
    Friend Const enumAcceptableSignals_GUID As String = "9D4CF9AA-70DD-4E9F-9733-DA863B8FE98F"
    Friend Const enumCalculationArrayType_GUID As String = "CEF3E4C4-DCDC-4ED6-A0FE-1B9E87D91FCC"
    Friend Const enumNotifyPriority_GUID As String = "A067057E-4B03-4B47-90DA-ACDFC6D2567B"
    Friend Const enuMode_GUID As String = "EE744A4B-6BD7-45B4-9E08-F8E3C6742D76"
    Friend Const enuMouseButtons_GUID As String = "0E4D7818-5000-4754-BB5C-0C291FC2F74A"
    Friend Const enumShutdownMethod_GUID As String = "13536FEF-BD58-4F02-93DD-146A8B649453"
    Friend Const enuNeuralNetworkPass_GUID As String = "4ED53164-2704-4BBF-BA0C-BD010151A86F"
    Friend Const enuAnalyzedStrategies_GUID As String = "FD018112-B69A-4066-B063-524E2F60112F"
    Friend Const enuOrderModification_GUID As String = "FF347E6E-F054-4831-8768-6710A6AF8873"
    Friend Const enuOrderTransactions_GUID As String = "D14A6D60-F906-4D82-B936-803F2848ADB8"
    Friend Const enuMousePointers_GUID As String = "1B2CE11A-9122-49EB-A76A-82B762B91D6C"
    Friend Const enumVBAScriptType_GUID As String = "48CA737A-DFE2-4F98-8D81-3FB2F8AC18C1"
    ''' <summary>
    ''' enuNSTimeZone_GUID is a separate value from INSTimeZoneGUID and INSTimeZoneMgrGUID in the
    ''' first group.
    ''' </summary>
    Friend Const enuNSTimeZone_GUID As String = "3DAF9437-06E5-43E3-8022-9F72B9CAD87E"
    Friend Const enuParamType_GUID As String = "03C9E1CE-DEF7-40F4-B606-B2C07E748810"
    Friend Const enuPatternPower_GUID As String = "E6127D70-8A40-4C05-9F49-941638027852"
    Friend Const enuPCDChartZone_GUID As String = "F9A94F4F-2F05-4934-A02E-0A77BB69A52A"
    Friend Const enuPCDGraphMode_GUID As String = "8EA373D5-1EF4-4429-8E60-A8828530D54D"
    ''' <summary>
    ''' enuPeriodicity_GUID differs from enuSeasonalityPeriodicity_GUID further down. The longer
    ''' name is a separate type, not a variant of this one.
    ''' </summary>
    Friend Const enuPeriodicity_GUID As String = "4FDC053B-8755-4A9F-AE98-806BF823B809"
    Friend Const enuPlotScale_GUID As String = "9BA6A5A3-19DF-48D7-8777-14B31E7D0983"
    Friend Const enuPriceScalePosition_GUID As String = "BFA28090-B8A0-4389-8F22-5D0E1146E1ED"
    ''' <summary>
    ''' Several priority enumerations appear in this module: this one, the notify, event and
    ''' symbol-test ones. All four carry distinct values.
    ''' </summary>
    Friend Const enuPriority_GUID As String = "C7D456FE-9AB3-4C31-96C6-053126684715"
    Friend Const enuReportTypes_GUID As String = "023CCD1D-A8BA-4010-B4F3-F49BECB2B856"
    Friend Const enuPlaceOrderResult_GUID As String = "F0AA0CAF-8053-4A11-994F-F1E7DF8A2DCB"
    Friend Const enuPCDDrawMode_GUID As String = "FC947FA8-6D18-4F05-9E70-EF5A766AD8BD"
    Friend Const enuPlotType_GUID As String = "380D1B37-9CD0-461C-9D1B-A2DF69FE812C"
    Friend Const enuRecalcChart_GUID As String = "974643E0-E6D1-42EE-A02B-B9F065655A20"
    Friend Const enuRTStatistic_GUID As String = "1D2CDEA9-0704-4412-B272-D73E5D4B6BC8"
    Friend Const enuService_GUID As String = "54CC2C3F-1347-4016-B09F-9F6CC6A45029"
    Friend Const enuSignalSign_GUID As String = "ACB02417-AE44-4E0E-A570-F0E8CE8C4831"
    Friend Const enuSymbolClass_GUID As String = "EA09CACF-7860-4E78-909B-DBBF08885544"
    Friend Const enuSystemClass_GUID As String = "14142091-D7F1-41BE-B543-5CC0FFF30047"
    Friend Const enuTerm_GUID As String = "DD4C21BB-E863-4D08-8FC9-0E97CAB4519F"
    Friend Const enuSystemSignalsMethod_GUID As String = "35DC5C4D-82F1-45B2-A543-E6CD75B5C69A"
    Friend Const enuTextAlign_GUID As String = "D0F45DFA-8DD0-497A-8156-C9E2047D69B1"
    Friend Const enuTrackType_GUID As String = "D8A58CBC-86E6-4E35-BE87-8134D3FB57B4"
    Friend Const enuVotingStrategy_GUID As String = "C70FC745-F111-443E-B410-AA21B25D8A54"
    Friend Const enuZOrder_GUID As String = "59AFC412-CB41-4996-99F5-4124153FC181"
    Friend Const enuOrderTimeFrame_GUID As String = "A0A2DD07-0983-4D23-9508-0DAC50125597"
    Friend Const enuPatternDirection_GUID As String = "F78ABA61-A8BD-43DB-9511-2D80CB2D1473"
    Friend Const enuPatternType_GUID As String = "149AB1B4-D4BF-4F3C-8B48-E402F30EF21C"
    Friend Const enuPCDPalette_GUID As String = "8D801C2F-11DB-4E41-8DC5-EC6D61624603"
    Friend Const enuPriceUnit_GUID As String = "C77DD26E-1C83-4010-9D83-238B5BAB260C"
    Friend Const enuMoneyZoneUnit_GUID As String = "EA1BE653-4135-431F-A9F5-71B2A0FCA06C"
    Friend Const enuMoneyZoneHistorical_GUID As String = "7C944145-4052-43F4-8B4B-1A46C993EDF9"
    Friend Const enuRTStartup_GUID As String = "72E0A6FB-D06F-48C9-A037-61324343125D"
    ''' <summary>
    ''' enuSignals_GUID, enumAcceptableSignals_GUID above and IOTSignalsGUID in the first group are
    ''' three unrelated values.
    ''' </summary>
    Friend Const enuSignals_GUID As String = "E80BA552-F3D6-4E5E-9959-E10657A943B6"
    Friend Const enuSymbolType_GUID As String = "449DEA2E-91DF-436C-9A1F-16A48A3C9D35"
    Friend Const enuSystemPlotType_GUID As String = "E4CB2B55-123C-4A1A-917D-9AE57F422E34"
    Friend Const enuTextFormat_GUID As String = "8643A8B1-9FC3-4D1B-80D1-66B57C367686"
    Friend Const enuVBACompileProject_GUID As String = "12A00941-631E-464A-9BD0-48A47298AD61"
    ''' <summary>
    ''' ScrollDirection_GUID has no prefix at all. Since the name stays inside this assembly, its
    ''' style does not affect what clients see.
    ''' </summary>
    Friend Const ScrollDirection_GUID As String = "6F650330-3742-41F9-9E56-C2DA1B780815"
    Friend Const enuRTStatusCode_GUID As String = "9DB0AD84-C138-468C-93BE-69E18B6FC825"
    Friend Const enuStops_GUID As String = "F30211F9-822A-4B58-80A5-852F7FC25006"
    Friend Const enuSystemPalette_GUID As String = "866E6CBA-7662-475F-983E-2643EC28E5CB"
    Friend Const enuTestPeriodType_GUID As String = "2F035E33-5F64-45FF-9476-16D9D92B9226"
    ''' <summary>
    ''' Unit enumerations recur across the module (unit type, price, offset, position and money-zone
    ''' units), and each has its own identifier.
    ''' </summary>
    Friend Const enuUnitType_GUID As String = "245CD8EB-3FED-412F-9E34-484AD51E0DB1"

    ''' <summary>
    ''' The name does not follow the "enu" or "Type" pattern of its neighbours. The constant's name
    ''' is only used inside this assembly, so its style has no effect on the registered identity.
    ''' </summary>
    Friend Const GivenProperty_GUID As String = "C0746A6C-9FF4-48E1-BCDA-F9FDC4FC7E93"
    Friend Const enuGlobalCurrencyIndicator_GUID As String = "F30D4176-D661-4243-9C57-8049D1338858"

    ''' <summary>
    ''' A blank line starts a second run of enumeration entries under the same heading. The break is
    ''' only visual and does not start a new group in any technical sense.
    ''' </summary>
    Friend Const enuAccountType_GUID As String = "5CE0C79C-AA55-4CA5-B866-B5DC88CBA192"
    Friend Const enuAlertStatus_GUID As String = "189B0BA8-4305-466D-B7B9-DB51EE0E8A9D"
    Friend Const enuAlertType_GUID As String = "4A251074-3465-49D6-AEE3-16B1748ED56A"
    Friend Const enuAnalysisChangedType_GUID As String = "73B48BE7-09F5-434F-A0E4-D177D9347038"
    Friend Const enuCheckState_GUID As String = "EA344488-69AF-4766-86AD-8B08D52C65A2"
    Friend Const enuCommissionReference_GUID As String = "8A632CCF-709A-46AD-8F86-52F72C1549D5"
    Friend Const enuBadTicksFilter_GUID As String = "5346F01F-6150-4867-9984-4A57313749F6"
    Friend Const enuOptionsSimData_GUID As String = "E26FBF7D-BEDC-4F58-81DA-F4CB7DE96509"
    Friend Const enuTemplateTarget_GUID As String = "0078AD87-0807-46F0-B326-54198EC1934F"
    Friend Const enuOptionsClass_GUID As String = "AB031E75-4584-48B1-AB4F-0CC0B3CB25F4"
    Friend Const enuConditionType_GUID As String = "BF9E0875-B91A-4B8F-BC8C-5F95D4C5F43C"
    Friend Const enuEntryType_GUID As String = "F509E6CF-1226-404D-98D1-831560CC76E9"
    Friend Const enuMarketSide_GUID As String = "EECA6474-31DB-4BFB-B4E6-D087F35A2BC8"
    ''' <summary>
    ''' The four Fulcrum enumerations that start here (trade rule, armed rule, trade condition and
    ''' state) are separate from enuFulcrumProp_GUID in the record group.
    ''' </summary>
    Friend Const enuFulcrumTradeRule_GUID As String = "7847071A-5BE7-45CC-9B46-D3D7A695B588"
    Friend Const enuFulcrumArmedRule_GUID As String = "7FF36642-4EC6-400A-981D-E0095DF38BAC"
    Friend Const enuFulcrumTradeCondition_GUID As String = "79B75703-B731-40DF-A547-46855614A6FF"
    Friend Const enuFulcrumState_GUID As String = "051915C7-27CA-4A11-BC99-E1C47C19A495"
    ''' <summary>
    ''' The order enumerations for action, event, type and class hold four distinct values,
    ''' unrelated to the IOrder interface entries.
    ''' </summary>
    Friend Const enuOrderAction_GUID As String = "FCDEFE17-D976-4B05-BD6E-3447BD6D977F"
    Friend Const enuOrderEvent_GUID As String = "A2CDF262-85A0-416A-9453-BDD56F449694"
    Friend Const enuOrderType_GUID As String = "A63C9E0C-CAAC-410F-865D-EC0451289961"
    Friend Const enuOrderClass_GUID As String = "18651097-6A97-4682-886D-91329C36F18F"
    Friend Const enuOffsetDirection_GUID As String = "3B93D740-C0FD-4FE8-BF57-7F5432796386"
    Friend Const enuOffsetUnit_GUID As String = "38D1B48B-AC27-4509-AD4B-2CC8F98C2DF8"
    Friend Const enuSDKCollectionType_GUID As String = "584CB00A-A3FB-48E5-9257-2433AF0EF795"
    Friend Const enuTaxType_GUID As String = "F40C415A-B52E-4EAB-8195-58008BC72EDC"
    Friend Const enuTimeInForce_GUID As String = "AF6479F6-A671-44C1-BEB5-4703CC0AF8B2"
    Friend Const enuTransactionType_GUID As String = "C904420B-268C-40A0-9E8A-2127049D513E"
    Friend Const enuTSType_GUID As String = "18D1A282-5A44-4B7B-94BF-506B7E7234D2"
    Friend Const enuValidationError_GUID As String = "15540CAC-AD75-4E23-8862-B21B0C297486"
    Friend Const enuVirtualType_GUID As String = "F6F3F42E-7FC9-411F-B3B4-C6311BEDDE13"
    Friend Const enuSimulationPeriod_GUID As String = "13D39F8C-3E13-4708-B8D6-D3B787627FE5"
    Friend Const enuSymbolSource_GUID As String = "4A8E6AA0-9C6A-4D0B-9C72-0F51CDE33056"
    Friend Const enuAllocationMode_GUID As String = "3353515E-D8E9-447C-AFF5-77C8B01ACB63"
    Friend Const enuOptimizationGoal_GUID As String = "FBA5F39F-0F8F-41F0-AF7D-D517686B5D4D"
    Friend Const enuPositionUnit_GUID As String = "3F4732D2-E81A-4B12-8F77-409FEA00A54F"
    ''' <summary>
    ''' enuCommandId_GUID and ICommandProcessor_GUID in the interface group are different values. An
    ''' enumeration and an interface about the same topic never share one.
    ''' </summary>
    Friend Const enuCommandId_GUID As String = "714DDB44-B180-4AE6-9785-7D53302C28CE"
    Friend Const enuDrawCommand_GUID As String = "43FD6B2E-6C55-4C1E-93B5-CDACD9C1AE34"
    Friend Const enuProfileMode_GUID As String = "08809A52-80C2-4569-B107-C9B548046125"
    Friend Const enuProfileType_GUID As String = "14C59846-2130-4E7E-8805-EC8C3EF20268"
    Friend Const enuEntryCalcOptions_GUID As String = "22BB6C31-A18E-434B-9A3B-E2298EC2A2CB"
    Friend Const enuOwnerDrawn_GUID As String = "E61287BD-B9FD-42EC-88BC-735B9AF0891E"
    Friend Const enuScanList_GUID As String = "5A9ED268-9D95-4169-BA08-DCA669D3C60C"
    Friend Const enuSymbolCommand_GUID As String = "384F13F7-A514-4DB9-92EA-934175F1874D"
    Friend Const enuSymbolTestPriority_GUID As String = "1859275D-AD21-48AB-BA97-53B30259CCE2"
    Friend Const enuProcessRequire_GUID As String = "8256AEAC-D0FD-45B0-977D-0EE94BFD1ECB"
    Friend Const enuOptionTargetType_GUID As String = "D93C64CB-EFE1-43A7-B012-35D4CC6A28D2"
    Friend Const enuOptionFinderDirection_GUID As String = "76575E19-73F4-49FF-920D-8584E87A5E49"
    Friend Const enuOptionLabelJustify_GUID As String = "E4CAEB5D-1470-49CA-BC11-28206C7BD467"
    Friend Const enuOptionSearchObjective_GUID As String = "C1087666-6534-446B-86E5-55D24471F19B"
    Friend Const enuLegOperator_GUID As String = "4CD5A99B-2A46-4615-B338-EF199CAE3A4A"
    Friend Const enuReleaseType_GUID As String = "73BC7371-75FC-472F-BBF3-5C8D981049CE"
    ''' <summary>
    ''' New enumeration entries can be added anywhere in this group. Position has no effect, but the
    ''' value must be freshly generated and checked against every other value in the module.
    ''' </summary>
    Friend Const enuLeverageMode_GUID As String = "5BC1F167-DAFB-412F-BC3E-1CC1B655CBD5"

    '=========================
    ' (Public UDTs)
    '=========================

    Friend Const TSTATS_GUID As String = "F190BA2D-F9AF-4C4D-8F55-A01E97D0E824"
    ''' <summary>
    ''' Identifiers for the record types exposed through COM. Like every other value here, each one
    ''' must be unique across the whole module, not just within this group.
    ''' </summary>
    Friend Const tTrendLine_GUID As String = "30D152E1-3187-48BA-ACD3-715914481BBB"
    Friend Const TypeOrderRec_GUID As String = "E114ED83-8903-4DD5-B503-03C22501FE93"
    Friend Const TypePatternData_GUID As String = "E84DAF9B-1961-447B-B48F-1D60670E6EE6"
    Friend Const TypePlotTemplate_GUID As String = "16C2B2ED-9304-4092-AEC7-0390B641C9F6"
    Friend Const TypeSymbolInfo_GUID As String = "EBC36FD8-4A4B-444D-B933-6D4503376CDD"
    Friend Const TypeResult_GUID As String = "B4CBC549-3F3D-415B-BA0C-A1D7629349B7"
    Friend Const TypePatternResult_GUID As String = "8BA0E75C-7E2F-4B1F-9BFD-E0D2F8E32238"
    Friend Const TypeAnalyzeSettings_GUID As String = "FECD185B-987A-422E-92C8-59880FF2D96D"
    ''' <summary>
    ''' Record names here begin with "t", "T", "Type" or "type". The constant's name can follow any
    ''' of these styles without changing the registered value.
    ''' </summary>
    Friend Const tSymbol_GUID As String = "5322EDD9-D06A-43DA-8C39-87780BE71B11"
    Friend Const TypeSysStats_GUID As String = "8702082A-3E8C-40E7-A00E-B8D2DE2C9947"
    Friend Const TypeTradeCommissions_GUID As String = "80CD8A9C-7B6C-4822-883C-4AF51A2D9912"
    Friend Const TypeAccountTransaction_GUID As String = "B14C2A59-2FE4-4201-B410-5A50751040A3"
    Friend Const TypeAccountCommission_GUID As String = "C00AF573-6929-44EC-B963-E37AF1E206E5"
    Friend Const TypeLevel2Quote_GUID As String = "271D934B-E6CF-412E-9144-49C9722A8F82"
    Friend Const TypePositionTransaction_GUID As String = "E04B5BB7-897E-48D6-BFC9-71AA9FBDE21F"
    Friend Const TypeQuote_GUID As String = "2D441C71-D81D-43F9-A466-99897B193767"
    ''' <summary>
    ''' TypeTradePlanState_GUID and its Virtual, Fulcrum and Order variants below are four different
    ''' values. A variant never reuses the base record's identifier.
    ''' </summary>
    Friend Const TypeTradePlanState_GUID As String = "1828390D-2224-43BD-A197-33ACBA5C36E9"
    Friend Const TypeTradePlanStateVirtual_GUID As String = "7A13832F-5229-4248-A9F9-85F4F88CF488"
    Friend Const TypeTradePlanStateFulcrum_GUID As String = "D7EC2F7E-837D-48A6-9EE4-717858714505"
    Friend Const TypeTradePlanStateOrder_GUID As String = "AEDCD0E7-301A-494F-949C-2B76678ECD42"
    Friend Const TypeTSQuote_GUID As String = "5204FE44-12BC-4C32-AB08-3F4667F77571"
    Friend Const TypePlaceOrderDetails_GUID As String = "1B4ABD06-EB7C-4587-ADA9-43591D7B6B71"
    Friend Const TypeExitInfo_GUID As String = "47FE0B2F-4B2A-48A9-935E-A6D5401A343D"
    Friend Const TypeStopInfo_GUID As String = "87692719-4E15-48CC-94F7-DCC4A3DD7973"
    Friend Const TypeSimulationParams_GUID As String = "71E0BF41-C133-44B1-A9EA-319E11AE84F2"
    ''' <summary>
    ''' The five hot-strategy-finder records (settings, stats, results, bin and run results) each
    ''' carry their own value. TypeStrategyRecord_GUID in between is unrelated to them.
    ''' </summary>
    Friend Const TypeHotStrategyFinderSettings_GUID As String = "757EF789-0692-4955-97C8-0CB27EE9B38D"
    Friend Const TypeStrategyRecord_GUID As String = "96B8D71C-334B-446E-90B6-E8553C1DE8B1"
    Friend Const TypeHotStrategyFinderStats_GUID As String = "3C7F2F64-E1F6-4C4C-8AD2-1449CAA99695"
    Friend Const TypeHotStrategyFinderResults_GUID As String = "CB3E7399-C53F-4B31-94B1-76297A7B7181"
    Friend Const TypeHotStrategyFinderBin_GUID As String = "A98C849C-4EA2-4EE6-B9BD-256DF11CFFFE"
    Friend Const TypeHotStrategyFinderRunResults_GUID As String = "2573751D-BB38-4085-992D-73401008D4A4"
    ''' <summary>
    ''' tScale_GUID and TypeUserScale_GUID differ in value. A user-defined variant of a record gets
    ''' its own identifier.
    ''' </summary>
    Friend Const tScale_GUID As String = "A32AA15A-4A2C-418D-BB6F-D9A9B5991ABE"
    Friend Const TypeUserScale_GUID As String = "6054B8AD-59A1-48BD-A07C-E8D4A568526F"
    ''' <summary>
    ''' Class-style names listed among the record identifiers. Their place in this group does not
    ''' change what they identify.
    ''' </summary>
    Friend Const COrderStrategy_GUID As String = "441ADBE6-7A96-4CF2-98AC-F4C33D6A4BBD"
    Friend Const COrderTradePlan_GUID As String = "9E725112-19FC-4C29-A864-3C95D6B958E5"
    Friend Const CEquityParameters_GUID As String = "A177659B-72CF-4F01-9738-7E0FA18D684B"
    Friend Const CEquityOrder_GUID As String = "28754F68-F6E2-463C-A87F-547D8D15B0BF"
    Friend Const CEquityStatistics_GUID As String = "67732AF6-46A7-499C-AE5B-5598188B17A5"
    Friend Const CEquityRunDetails_GUID As String = "453B8106-7C32-4B7B-9C3C-BBF68D0DD08E"
    Friend Const CEntryDetails_GUID As String = "EA469B34-A7EB-48EB-83EF-347F40B051F7"
    Friend Const CChromosome_GUID As String = "E185E8C7-95E7-497C-9944-5EF7E0E927C8"
    ''' <summary>
    ''' CPNFBox_GUID and CPNFColumn_GUID just below are two separate values, one for each name.
    ''' </summary>
    Friend Const CPNFBox_GUID As String = "78F27BDE-DDE1-4400-8F63-FD5649B5BDDD"
    Friend Const CPNFColumn_GUID As String = "9113C466-9E24-4684-ABE6-684F8A4F06BC"
    ''' <summary>
    ''' Enumeration identifiers are mixed into the record group from here on. They are still
    ''' separate identities and follow the same no-edit, no-duplicate rule.
    ''' </summary>
    Friend Const enuGroupVotingMethod_GUID As String = "D0FA23EE-6AE5-4C82-84FF-A3F33D0467BE"
    ''' <summary>
    ''' TypeGroupTraderSettings_GUID is a separate value from enuGroupVotingMethod_GUID just above.
    ''' The record and the enumeration share only the "Group" word in their names.
    ''' </summary>
    Friend Const TypeGroupTraderSettings_GUID As String = "623D9FD3-5489-4F8F-B4F4-45FDD88DAB81"
    Friend Const enuTrendlineProp_GUID As String = "F5D982C4-30C0-45C3-8379-38E0C31F78C9"
    Friend Const enuFulcrumProp_GUID As String = "C67C0637-3E16-41B3-A26A-8DD688097D3D"
    Friend Const TypePoint_GUID As String = "F9C4CD4C-CB8B-41EC-9F4D-00650A653711"
    ''' <summary>
    ''' The name t_RTFieldChange_GUID, underscore included, must match each reference in the
    ''' assembly. Renaming it changes only those references, never the value.
    ''' </summary>
    Friend Const t_RTFieldChange_GUID As String = "25B5B4EE-5F60-4B95-8B98-0530849097DE"
    Friend Const TypeBarInfo_GUID As String = "A30B5F06-96A3-4717-9D37-EE6E042D8237"
    Friend Const TypeQuoteInfo_GUID As String = "5F7726B2-0CBC-4EA8-8C80-58FC028F4FF1"
    Friend Const enuChartSpeed_GUID As String = "D025DBD2-EC03-4683-932C-313C6F1C4DAB"
    Friend Const enumRunType_GUID As String = "1BAB67B2-09E7-4C8E-895C-639AB32A2677"
    Friend Const enuTradeTypes_GUID As String = "7A6167C7-7EA5-45CF-A5B2-705E0846FDAC"
    Friend Const enuListRunOptions_GUID As String = "6E09B3F0-D982-4A15-82D5-982E858D5F8F"
    Friend Const enuStrategyExitType_GUID As String = "84708895-AE9F-47C0-A08C-B9F2E6393268"
    Friend Const enuStrategyOptimizationType_GUID As String = "A4DA25B4-F8FB-4BD0-A119-20455D68F080"
    Friend Const enuPortSimCompareField_GUID As String = "4D240713-81F2-4F9D-BB77-933130285176"
    ''' <summary>
    ''' typePortSimCompareField_GUID and enuPortSimCompareField_GUID above differ in value. One name
    ''' is a record and the other an enumeration, built on the same base word.
    ''' </summary>
    Friend Const typePortSimCompareField_GUID As String = "48A86264-FACA-4461-9B79-305889B3E069"
    Friend Const enuPivotPointType_GUID As String = "09D55D7A-3128-41AA-AF1F-9A286E2592B4"
    ''' <summary>
    ''' TypeSortRecord_GUID and enuSortType_GUID just below are separate values for the record and
    ''' the enumeration.
    ''' </summary>
    Friend Const TypeSortRecord_GUID As String = "F0679F0A-88DA-432B-8DEE-B633D1242C73"
    Friend Const enuSortType_GUID As String = "DD6B20A1-7CF7-4CE0-8FAC-4F385B81F804"
    Friend Const enuPrice_GUID As String = "474627FC-F8DD-424C-AF04-DCDAFA3CE1E4"
    Friend Const enuFLGrid_GUID As String = "2B072654-D322-4C1F-81F0-5B47D8682FEE"
    Friend Const enuDeleteData_GUID As String = "8665ACAC-F6EA-43BE-8A5E-9A2017B06AE2"
    Friend Const enuImportType_GUID As String = "5E79DF83-BCB2-4C57-8A90-3289F81A3169"
    Friend Const enuSignalAlertDirection_GUID As String = "9A540D26-5CE8-4749-ABD7-F0B67414C97C"
    ''' <summary>
    ''' The name is used as it stands. It differs from TypePatternData_GUID and
    ''' TypePatternResult_GUID in both spelling and value, and references must use this exact
    ''' spelling.
    ''' </summary>
    Friend Const TypePatterinfo_GUID As String = "5C171E1D-B6D4-4062-AD64-60F518117375"
    Friend Const TypeCCSymbol_GUID As String = "56A20D80-CB65-40A0-ACEE-CE545B3F16D6"
    Friend Const enuPitchforkProp_GUID As String = "682336B4-03AC-4F56-BC49-7A8EAC330792"
    Friend Const enuOutRangeProp_GUID As String = "36F96610-6584-4FDE-AC4F-2BF2D386E9DE"
    Friend Const TypeOptionCurvesInfo_GUID As String = "A2A021D7-2ECE-460D-B42D-D87D8B9416EC"
    Friend Const TypeThrottleTrade_GUID As String = "883DBF07-A042-4492-B40C-965F7BB9F1B7"
    Friend Const enuFLColumnClass_GUID As String = "38E87CA5-6C8C-4BBC-878C-3EB4B6C605E6"
    Friend Const enuHigherTimeframesMethod_GUID As String = "F54E7648-B8D6-4E8F-BF8B-6A6D7F6A0ACA"
    Friend Const enuTradingSession_GUID As String = "625D7C0F-399D-4E2A-A3F1-544F33E17661"
    Friend Const enuOptionType_GUID As String = "BBF4A8D9-AE69-47B3-BC6B-5258F3E8529F"
    Friend Const enuModelingDataUpdate_GUID As String = "BDDBEAFF-7B64-4D0F-AFC3-78665D366946"
    Friend Const enuNTBCalcPrice_GUID As String = "BF23ECA2-DEC0-4841-BF64-3DA0A3E5B698"
    ''' <summary>
    ''' The two seasonality enumerations, one for periodicity and one for the floating period, have
    ''' different values from each other and from IOTSeasonalityDataGUID.
    ''' </summary>
    Friend Const enuSeasonalityPeriodicity_GUID As String = "0D363842-3D72-462E-8C5C-6F7F3C7C2B89"
    Friend Const enuSeasonalityFloatingPeriod_GUID As String = "DCC31B6C-41B7-49F7-9CE3-7551E9068597"
    Friend Const enuEventPriority_GUID As String = "F6053FF5-6F25-4B65-9CD1-BC5DA4307D9A"
    Friend Const enuSectorPlacement_GUID As String = "D1795E19-91CD-45E6-ADE9-28593C66447F"
    Friend Const enuFundamentalHistoricalField_GUID As String = "EE92FA26-905F-4705-A28C-5D26EB2A84B6"
    Friend Const enuOmniScanListType_GUID As String = "CAEE8CF9-E907-4651-9702-0654938C6048"
    ''' <summary>
    ''' enuTestPeriod_GUID and enuTestPeriodType_GUID in the enumeration group are two different
    ''' values despite the near-identical names.
    ''' </summary>
    Friend Const enuTestPeriod_GUID As String = "F51AE30B-E334-4B25-A697-24C7592D2A64"

    '=========================
    ' (Public UserControls)
    '=========================

    Friend Const ctlBase_GUID As String = "BA060FF9-4E1D-4A75-B096-34718961F08A"
    ''' <summary>
    ''' User controls exposed through COM. Each control's identifier must stay fixed for containers
    ''' that already host it to keep finding it.
    ''' </summary>
    Friend Const ctlNSListViewExtended_GUID As String = "5836E620-D4FD-4AA4-9FE3-D00FE7E17434"
    ''' <summary>
    ''' ctlVB6UserControlBase_GUID and ctlBase_GUID above are different values. Each control keeps
    ''' its own identifier, and a control added later needs a newly generated one.
    ''' </summary>
    Friend Const ctlVB6UserControlBase_GUID As String = "7D7001F9-6442-4623-8C20-F13792A7C435"

    '=========================
    ' (Public Forms)
    '=========================

    '--- frmMsgBox -----------------
    Friend Const frmMsgBoxClassID As String = "948F038B-7D40-46B3-BDEC-54F7B0CDA4DB"
    ''' <summary>
    ''' The message-box form is exposed with three identifiers: one for the class, this one for its
    ''' interface, and one for its events. All three must differ from one another and from every
    ''' other value in the module.
    ''' </summary>
    Friend Const frmMsgBoxInterfaceID As String = "C9C0CAAF-5B0F-4AB0-A1DD-590BAE28755E"
    ''' <summary>
    ''' The events interface is a separate identity from the class interface above. Reusing either
    ''' value here would make the two collide.
    ''' </summary>
    Friend Const frmMsgBoxEventID As String = "E479CCEA-0929-43CB-B9E9-EB67780BB86B"

End Module
