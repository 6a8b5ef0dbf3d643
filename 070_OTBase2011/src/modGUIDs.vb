''' <summary>
''' Holds the GUID strings for a long list of named items as Friend String constants, grouped under
''' heading comments. The module has no methods, fields or state. Each member is a compile-time
''' constant that the compiler copies into every place that reads it, so the order of declaration
''' and any order of use make no difference. Module members can be reached without the module name,
''' so a reference such as CBaseLibClassId works unqualified anywhere in the project. The values use
''' the hyphenated 8-4-4-4-12 hex layout without braces, which System.Guid parses directly.
''' </summary>
Module modGUIDs
	'*******************************************************************************
	'Module:  modGUIDs
	'
	'This module is used to add GUIDs to the project without making a
	'reference to - and thus compiling - all of the modules of the 'project.
	'*******************************************************************************
	
	'Interface for the Base Library
	Friend Const ASSEMBLY_GUID As String = "427AC4C5-BBB4-4429-98E9-CD7695CF0522"
    ''' <summary>
    ''' Class and interface identifiers here form a pair with different values. Both are plain
    ''' Strings, so the compiler cannot tell them apart, and passing CBaseLibClassId where the
    ''' interface id is expected still builds without complaint.
    ''' </summary>
    Friend Const CBaseLibClassId As String = "2E88FF3D-3DB8-4C73-96D5-9BE1B440A9A9"
    ''' <summary>
    ''' ASSEMBLY_GUID above sits in the same flat list. Like every member here it is only text until
    ''' some code reads it, and nothing in this module ties it to the assembly itself.
    ''' </summary>
    Friend Const CBaseLibInterfaceId As String = "0F1DE7D1-0D1B-4833-82EF-A977A2B693EB"

    'OTBase2011
    Friend Const INSVotingSignalsGUID As String = "0CA752A2-1119-47A7-8ED8-6A67AE3091F4"
    ''' <summary>
    ''' Declaration order inside the module has no effect on any value. Entries may be regrouped or
    ''' sorted under the heading comments without changing behaviour; only the identifier and the
    ''' quoted text matter.
    ''' </summary>
    Friend Const INSVoteLineGUID As String = "A1680601-95D4-412C-BE8A-786B2CD21F28"
    Friend Const INSIndicatorGUID As String = "E7DCF8F2-8294-451F-9C09-9C55E636ED0A"
    ''' <summary>
    ''' INSStopInfoGUID and TypeStopInfo_GUID further down hold different values, as do INSStopsGUID
    ''' and enuStops_GUID. Pick by the exact identifier, not by the shared word in the name.
    ''' </summary>
    Friend Const INSStopInfoGUID As String = "05EC946A-8A5E-4229-A4A8-9BCD9FCD29F2"
    Friend Const INSStrategyBlockGUID As String = "297B6BFC-7D8D-457E-AC4A-7791CCFE35A0"
    Friend Const INSMeasureGUID As String = "7FEBA987-6692-49DD-99CD-2008594DDBDC"
    'OTDataMgr
    Friend Const IOTSystemGUID As String = "72299103-13CC-4E09-B035-D6EBC45C9A49"
    ''' <summary>
    ''' Friend limits every constant to this assembly. Another project that needs the same
    ''' identifier cannot import it from here, so it has to declare its own copy, and that copy must
    ''' be kept textually identical by hand.
    ''' </summary>
    Friend Const INSStopsGUID As String = "0369AFD3-CA85-4800-ADFB-A73A85516E23"
    Friend Const INSSDKTestingGUID As String = "9CCE0F22-826C-46F8-9437-46AF791B182F"
    '
    Friend Const INSAnalyzeNotifyGUID As String = "72D1C981-5A72-4730-B6B2-A82211908E1F"
    '
    Friend Const INSDataNotifyGUID As String = "B59758F6-3CC1-40D1-8750-06D50E9D6BD4"
    '
    Friend Const INSCalculationsGUID As String = "776CC3B4-0AD4-429D-ACF0-E69155986319"
    'The following three GUIDs have been copied but preserved
    Friend Const INSMouseGUID As String = "55CD1982-1FE7-4489-AD51-EE8D4B8E3CB8"
    ''' <summary>
    ''' Editing the text of any constant raises no compiler error. Code in this assembly picks up
    ''' the new value on the next build, but any copy of the old string held outside the assembly
    ''' keeps the old value and stops matching.
    ''' </summary>
    Friend Const INSMouseCBGUID As String = "D522AA33-BB72-4FB3-9B8A-8890FF6AB952"
    Friend Const INSMouseFormGUID As String = "9A9AA27E-6E32-4223-822A-65DA3909C689"
	'New SDK Interface for the Load Save MSD branch class.
    Friend Const INSLoadSaveGUID As String = "39714AF6-E752-44BA-92BB-652A2E080C47"
    'Testing Interface
    Friend Const IOTTestingGUID As String = "0C5D8167-EF69-4DA2-B9D8-F9B3235CDAAF"
    'VBA Notification Interface
    Friend Const IOTVBAScriptNotifyGUID As String = "8A6A1ABC-DAD1-4591-9918-12EB161A328D"
    'Walk Forward interface
    Friend Const IOTWalkForwardGUID As String = "CF8E7E06-6588-4AF8-B90E-D5AE0594136F"
    ''' <summary>
    ''' A new entry needs a newly generated value rather than an edited copy of a neighbour. Two
    ''' constants with equal text would be indistinguishable to any code that compares or parses
    ''' them.
    ''' </summary>
    Friend Const INSBrokerCommGUID As String = "9D9036CB-3901-42B1-A081-C809D7A87BED"
    'INMDataProcessingManager used for managing the data processsing.
    Friend Const IOTDPMgrGUID As String = "1E15D94A-9684-49C0-B3F4-5A032F8A6923"
    'Symbol Management
    Friend Const INSSymbolGUID As String = "12C1F611-8027-4B38-B08D-0AEC1E6D9E93"
    ''' <summary>
    ''' Names in this module mix suffix styles (GUID, _GUID, ClassId, ClassID) and prefixes (INS,
    ''' IOT, I, enu, Type). The style carries no meaning at run time, so a search for an entry
    ''' should try more than one spelling.
    ''' </summary>
    Friend Const IOTCotGUID As String = "A6F5091F-12A7-4E3B-B621-BDAFA8D71FA7"
    Friend Const IOTCOTCommodityDataGUID As String = "F0F2A5AA-B285-47A3-8147-F6A1FEA4AC6D"
    Friend Const IOTSeasonalityDataGUID As String = "0F25DB87-EC91-4755-B062-D6534C4DC7D2"

    'Interface for Data Process
    Friend Const INSDPGUID As String = "936F406D-C32F-4BEB-9DF8-798EE7CF3533"
    'Planned INSDisplaySettings, INSPlottable and INSPlottableSettings
    Friend Const INSDisplaySettingsGUID As String = "284EE427-5D26-42FF-A452-6FA8760E7F80"
    ''' <summary>
    ''' A Const has no storage that must be initialised at run time and is only substituted where it
    ''' is named. An entry that nothing references therefore adds no work when the program runs.
    ''' </summary>
    Friend Const INSPlottableGUID As String = "787B23FD-86BF-4F4B-80B1-09F1D18818E6"
    Friend Const INSPlottableSettingsGUID As String = "B0E16EAB-B65C-4A8B-AADA-673ED087C778"
    Friend Const INSINIGUID As String = "21B27049-0F3D-4D04-9378-0069AE646F7C"
    Friend Const INSIndicatorLibGUID As String = "63700F24-FA44-44F6-AF4E-2BAFEA829E2B"
    '
    'Real Time data.
    Friend Const IOTRTDataGUID As String = "FC4DA201-58FA-42CA-80FF-0E8092EF3F67"
    ''' <summary>
    ''' IOTDataNotifyGUID and INSDataNotifyGUID above share the DataNotify wording but hold
    ''' different values, as do IOTDPGUID and INSDPGUID. Choosing the wrong prefix compiles silently
    ''' because every member is a String.
    ''' </summary>
    Friend Const IOTDataNotifyGUID As String = "B7646F57-650C-4916-A1A9-3C6A7737D351"
    Friend Const IOTDataNotifyTicksGUID As String = "4B162D3C-FF83-41FF-A088-A4A84C6EB1E8"
    Friend Const IOTDPGUID As String = "77F7CFFC-D6DA-4821-B003-D92F1227C9D2"
    'OT Trade Period
    Friend Const INSTradePeriodPCGUID As String = "AD5587C2-349E-48B4-AB99-7E33DB8C3CB9"
    'Graphs
    Friend Const IOTGraphGUID As String = "8B17FB8B-56A8-48E5-9E91-C19170815B21"
    ''' <summary>
    ''' IOTGraphGUID, IOTGraphManagerGUID and IOTGraphNotify_GUID further down are three different
    ''' values with overlapping names. The one passed must match the exact identifier the receiving
    ''' code expects.
    ''' </summary>
    Friend Const IOTGraphManagerGUID As String = "F167D2E0-2AE1-4C6C-9373-CDDB6C7A1AF1"
    Friend Const IOTCollectionGUID As String = "A5A28689-4D45-4B19-AC7C-4B76D0E5EB9C"
    Friend Const IOTPictureGUID As String = "D9A59C4D-1FC6-4572-999C-54B5793FD022"
    'Analyze Complex Support.
    Friend Const IOTSystemPlotGUID As String = "EFA94379-85A6-420F-9D8A-EA260917DA9A"
    ''' <summary>
    ''' IOTSystemPlotExGUID is a separate value from IOTSystemPlotGUID, and the same holds for the
    ''' Signals and SignalsEx pair below. An Ex identifier cannot be derived from its base name or
    ''' its base value.
    ''' </summary>
    Friend Const IOTSystemPlotExGUID As String = "D18F59F5-1933-4867-81B0-41174DA33410"
    'ICharter Signals Management
    Friend Const IOTSignalsGUID As String = "B63713B1-1568-4BD1-96FE-09B3659787F0"
    Friend Const IOTSignalsExGUID As String = "B887AF1A-542F-420F-AD6A-F7460799330E"
    '
    Friend Const IOTDownloadGUID As String = "B2F83E20-79F9-4247-9BF2-F30816CE3C4A"
    ''' <summary>
    ''' IOTProcessGUID, IOTProcessStatusGUID and IOTProcessV2GUID are independent values. The V2
    ''' constant is its own identifier and does not alias the earlier one, so both remain valid
    ''' references.
    ''' </summary>
    Friend Const IOTProcessGUID As String = "C9D0BC4A-C75E-41D7-A1EA-DBC7745E5076"
    Friend Const IOTProcessStatusGUID As String = "DF35D199-181E-4A34-822A-EACC45DC34E0"
    Friend Const IOTProcessV2GUID As String = "B568066B-A39E-428D-A271-5C7262CE7DCC"
    Friend Const IOTRealTimeV2GUID As String = "E196BF08-02A9-4AAA-A4D0-C062EA26DCFB"
    Friend Const IOTRealTimeClientGUID As String = "E0917BA4-5B61-47E8-8281-500848EDB00D"
    '
    ' Time zone management
    Friend Const INSTimeZoneMgrGUID As String = "875C43D8-DD6A-4355-B540-788BEF29D6B7"
    ''' <summary>
    ''' Because these are constants, they may appear as attribute arguments, which accept only
    ''' values fixed at compile time. A Shared ReadOnly field holding the same text would not be
    ''' accepted there.
    ''' </summary>
    Friend Const INSTimeZoneGUID As String = "09D2BAE7-C058-4318-BCBC-039770F244FE"
    '
    'Chart Interface control
    Friend Const INSChartGUID As String = "864FA57D-AB43-4A01-B2DA-8D0D5C5CB7B3"
    Friend Const INSChartMenuEventsGUID As String = "80031A17-C96D-4FFE-948D-A707D83DDFB0"
    ''' <summary>
    ''' enuChartRightClickGUID uses the enu prefix seen in the long block below, yet it sits with
    ''' the chart entries. To find an entry, search by identifier rather than by heading.
    ''' </summary>
    Friend Const enuChartRightClickGUID As String = "7C2558E9-7110-4B0E-B845-9EA7C48F1C89"

    'OTGAMELib
    Friend Const IAccount_GUID As String = "B5702EA3-A035-4DEC-84CA-C30FAA36D7C1"
    ''' <summary>
    ''' The OTGAMELib block uses the underscore suffix _GUID, unlike most names above. VB
    ''' identifiers are case-insensitive, so IAccount_GUID and iaccount_guid name the same constant,
    ''' but the underscore must be kept.
    ''' </summary>
    Friend Const IAccountCollection_GUID As String = "3C02FD9E-6329-4DE3-9D61-2AC358C8389B"
    Friend Const IAccountEventsNotify_GUID As String = "ABF8C2F9-81B0-4545-B119-B6E85F03E1CD"
    Friend Const IAlert_GUID As String = "7063F0B1-DF8A-4CD6-92DF-4D64EAAFC42D"
    Friend Const IAlertManager_GUID As String = "37DDB666-A394-4B9E-9B4E-C262E4F1FDE8"
    Friend Const IAlertNotify_GUID As String = "C64773B3-A022-469C-93F3-2625090B6C91"
    ''' <summary>
    ''' IFulcrumNotify_GUID, IFulcrum_GUID and IFulcrumManager_GUID below each hold their own value.
    ''' Notify, manager and base names never share text here.
    ''' </summary>
    Friend Const IFulcrumNotify_GUID As String = "BC382FAC-FD66-4213-998C-CA8CA435713D"
    Friend Const IAnalyze_GUID As String = "44693ABD-93E4-44B4-937F-DBCF6F415B98"
    Friend Const IAnalyzeManager_GUID As String = "8B64A181-6F99-41C6-800D-774BE16F3416"
    Friend Const IBrokerClient_GUID As String = "095B6798-FC42-4592-973E-61A9116C70BF"
    Friend Const IBrokerClientCollection_GUID As String = "8A7595C9-B27E-4635-8873-FC600C6575FA"
    Friend Const IBrokerEventsNotify_GUID As String = "E1902B13-F8C3-41D0-9DFA-83D4CC4ECF39"
    Friend Const IBrokerManager_GUID As String = "F5100F1F-4BF0-40AD-BDCA-21DBA42B33D6"
    Friend Const ITelvoDexager_GUID As String = "4153F7C4-FBE6-4C99-B7AE-78BAA03C4A10"
    Friend Const IGameControl_GUID As String = "20BB8C4A-333F-409E-A825-5EC93341C345"
    Friend Const ILabControl_GUID As String = "A9B08B9E-E1FF-4095-B7DD-80AA9984A0AC"
    Friend Const INSBrokerage_GUID As String = "B8BAA28A-FBCC-4053-87EF-D8697CA7594E"
    Friend Const INSCollection_GUID As String = "4D856B1C-2789-43B4-941A-F53BDE88C3C5"
    Friend Const INSGenericCallback_GUID As String = "2BDC3EF3-0467-4092-B792-CB26696376CB"
    Friend Const IOrder_GUID As String = "0752D84C-B70D-4DD2-A178-D33E5AD101C3"
    Friend Const IOrderNotification_GUID As String = "417E6D14-75AD-4DFF-A3FD-CA2BF40E0181"
    Friend Const IOrderNotificationCollection_GUID As String = "D66D7FBD-D652-4DEA-9728-7196ED45D307"
    Friend Const IOrderSupport_GUID As String = "047DB2F4-6037-4BE9-B587-E87BF0D1CA7E"
    Friend Const IOrderCollection_GUID As String = "453D1A69-E5F4-4BDF-9821-179963815C77"
    Friend Const IOrderEventsNotify_GUID As String = "6AD34231-AF4B-4297-B715-F1B8E82F4CEB"
    Friend Const IOrderHistoryList_GUID As String = "735F178E-157C-4D4C-BFE3-DC7F559D7133"
    ''' <summary>
    ''' IOTAnalyzeNotify_GUID and INSAnalyzeNotifyGUID near the top differ in value as well as in
    ''' prefix and suffix. Only the exact identifier decides which text is substituted.
    ''' </summary>
    Friend Const IOTAnalyzeNotify_GUID As String = "2555BE78-5C6B-4C50-B188-2C6279802ACD"
    Friend Const IOTGraphNotify_GUID As String = "709BD428-6000-45D4-906F-596F03D155B7"
    Friend Const IOTLanbeTro_GUID As String = "6676520C-C782-4229-A046-A285A4F902F1"
    Friend Const IOTUIDataServer_GUID As String = "2E886D70-F450-4F04-A877-53863EF1726A"
    Friend Const IOTUtility_GUID As String = "23A0F395-7D38-47D1-B3D8-ED1060CDC027"
    Friend Const IOrderNotificationEventsNotify_GUID As String = "6B1B2893-2A33-4A4C-A33A-7B48A0346D44"
    Friend Const IPosition_GUID As String = "41DAB008-0D7F-4E40-BB05-EF43A800DC8F"
    Friend Const IPositionManager_GUID As String = "7E6B39A2-82DF-487D-AFCD-8DEB231C4B8F"
    Friend Const IPositionCollection_GUID As String = "3CF67C18-9F57-4CBD-A78C-A7A100537AE7"
    Friend Const IPositionHistCollection_GUID As String = "4BB233BE-26C0-44F5-95D7-90B4335CC97E"
    Friend Const IPositionEventsNotify_GUID As String = "801870D9-B0A0-4D50-AC15-EE6222D0107F"
    Friend Const IQuoteEventsNotify_GUID As String = "17A1B591-82AC-40F2-917D-F606C92E835A"
    Friend Const IQuoteManager_GUID As String = "EB4F4744-3AE5-4C4A-82BF-DCCD358B6FC9"
    Friend Const IRoute_GUID As String = "7478CAEE-D05D-48EB-BE37-C123371D5B5A"
    Friend Const IRouteCollection_GUID As String = "38438C28-610E-4216-AD09-62BA844E1501"
    Friend Const IRTManagerEvents_GUID As String = "DCAEA380-1149-42EB-9070-1BB6738B9417"
    Friend Const IFulcrum_GUID As String = "B0054341-F5D9-4937-8BC0-D6E6F5190349"
    Friend Const IFulcrumManager_GUID As String = "47AFF56C-D09C-4D72-90E8-15A77B1B08F6"
    '
    Friend Const IMoneyZoneModuleBase_GUID As String = "183314B5-220E-40C9-9AB1-BAFB938E75E9"
    ''' <summary>
    ''' Removing a constant is reported at build time wherever it is still named in this assembly.
    ''' Changing its value, by contrast, is not.
    ''' </summary>
    Friend Const ISeasonalityModuleBase_GUID As String = "3E0265AB-FF87-4A16-93C9-3729893D0DAD"

    Friend Const ITradeCondition_GUID As String = "7AF5218F-0AEA-4D7B-B0AF-563B8A106E2B"
    Friend Const ITradePlan_GUID As String = "3268950D-D0B3-49DC-B8D2-DE6B27792DFD"
    Friend Const ITradePlanTemplate_GUID As String = "653B6F13-1D47-4532-B68E-9843D3BE79CC"
    Friend Const ITradePlanManager_GUID As String = "FB71EEB1-4B34-4523-916C-022E385F5E89"
    Friend Const ITradePlanOrder_GUID As String = "66165F2B-A827-45D9-95AF-58648A651040"
    ''' <summary>
    ''' ITradePlanState_GUID and TypeTradePlanState_GUID further down are different values. So are
    ''' the Virtual, Fulcrum and Order variants of TypeTradePlanState, which are not built from the
    ''' base value.
    ''' </summary>
    Friend Const ITradePlanState_GUID As String = "A4E0547E-F867-454D-BCF8-9CF901CACE15"
    Friend Const ITradeStep_GUID As String = "D830FD42-5366-4E3C-A19A-B7DC186B504F"
    Friend Const ITradePlanEventsNotify_GUID As String = "312E251B-3D3B-41FC-8D18-5299DEDF9C41"
    Friend Const IWindowInfo_GUID As String = "BEB4BC54-0FC3-4A0C-93F6-EF46EBF5B8D5"
    ''' <summary>
    ''' Every member in this block is declared As String, not As Guid. Code that needs a System.Guid
    ''' has to construct or parse one from the text each time, or cache the result itself.
    ''' </summary>
    Friend Const IDataStoreResult_GUID As String = "275E7BA5-D676-4C3E-9D16-C306B4E0FCDD"
    Friend Const IProfitData_GUID As String = "4CC931BC-29DE-4E54-B691-F81F1E6ADCC3"
    Friend Const ICommandProcessor_GUID As String = "F9B89746-1930-47A3-A800-E59C5427F769"
    Friend Const IOTListBoxOwnerDrawn_GUID As String = "E83DA40B-A391-4D44-83D0-F5FD3869F9EF"
    Friend Const IWorld_GUID As String = "B7BC6AC2-947F-42E5-985E-62913A29CDA2"
    Friend Const ILanraFen_GUID As String = "DC1452AE-CD33-471E-9105-FDB25226CFA4"
    Friend Const IDataServer_GUID As String = "17E06601-94FE-436A-8C67-CB8CC1E9141E"
    Friend Const IEasySetupManager_GUID As String = "4B8D0A72-F2E5-49A6-A372-F236EDC48288"
    Friend Const IEasySetup_GUID As String = "0B5C9464-8038-4C0C-A328-B920E64CF8E6"
    Friend Const IEasySetupColumn_GUID As String = "2301F8F3-27F3-4B28-9071-5D58FB813B5C"
    'Options Interfaces
    Friend Const IOptionContract_GUID As String = "E0A4AEF5-824B-40F5-B0EF-5A43350F0FA3"
    ''' <summary>
    ''' New Guid(IOptionable_GUID) and Guid.Parse accept this braceless hyphenated form. Text with a
    ''' wrong digit count or a non-hex character throws FormatException, so a mistyped value shows
    ''' up at the first parse rather than at build time.
    ''' </summary>
    Friend Const IOptionable_GUID As String = "03EB3D96-4E6A-40FD-95AA-2837E0A175B8"
    Friend Const IOptionsManager_GUID As String = "245DFA62-0FF5-4A4D-B38B-8D8A4972E61F"
    'Omni Historical Data Downloading.
    Friend Const IOmniDataDownload_GUID As String = "45B886A2-51CD-4DBD-A052-BCE46341969C"
    ''' <summary>
    ''' IOmniDataDownload_GUID and IOmniDataBatchDownload_GUID are distinct. The batch identifier is
    ''' not derived from the single-download one.
    ''' </summary>
    Friend Const IOmniDataBatchDownload_GUID As String = "97044FDF-A89C-4FB4-906E-CB8FE73A344E"
    Friend Const IPairTraderModuleBase_GUID As String = "B9748AB1-F310-4EAB-9961-9451ECC92A2F"

    'COrderData class
    Friend Const CSFDataClassID As String = "1A00DC23-629C-4754-88FF-32F825C826E3"
    ''' <summary>
    ''' CSFDataClassID and CSFDataInterfaceID form another class and interface pair with different
    ''' values. The ID suffix is upper case here, but because VB names are case-insensitive,
    ''' CSFDataClassId would name the same constant.
    ''' </summary>
    Friend Const CSFDataInterfaceID As String = "A16F5A13-5201-4207-AEE5-C1764000D7D2"

    ''' <summary>
    ''' From here the list mixes identifiers with enu, enum, Type, t, C and other prefixes. The
    ''' prefix is part of the name only, and nothing in this module checks that a constant is
    ''' applied to the kind of item its prefix suggests.
    ''' </summary>
    Friend Const enuAccountValues_GUID As String = "912350FB-16D8-4A04-9D87-EEC8E2B9BF22"
    Friend Const enuBarPos_GUID As String = "6F7C74A0-F3F3-40E7-A71E-C9AD59982228"
    Friend Const enuBrokerService_GUID As String = "023CAD72-437F-418A-874E-D86C6B64FBD5"
    Friend Const enuBasketType_GUID As String = "F994DB9F-C78C-468D-A931-FFBEE57049B1"
    Friend Const enuBoxStyle_GUID As String = "CAB3B775-9F40-4DBE-AAC8-E782176D6C0B"
    Friend Const enuCalculationMethod_GUID As String = "6EEEA134-2B0C-41CC-80BE-4EA364E6FFD2"
    Friend Const enuBrokerHistory_GUID As String = "F1C7BC8C-4A88-4FF8-A057-F76ECF5A0C1C"
    Friend Const enuCalculationType_GUID As String = "A0C7EFD3-2EEF-4071-8830-03890A74C8E9"
    Friend Const enuChartColorScheme_GUID As String = "17E81035-DB01-4839-AA8B-E0788A8CCC22"
    Friend Const enuChartField_GUID As String = "BD07EC68-E37D-47CE-A8BA-837835196120"
    Friend Const enuDataChangedType_GUID As String = "6358F79D-9D8C-43F8-9E1C-A13DB4ED7367"
    Friend Const enuDPCalculationType_GUID As String = "D0FE3FF7-4F04-40BD-95A8-DFE95538FD2F"
    Friend Const enuErrorCode_GUID As String = "C5046122-5B1F-4404-A518-5604B736883E"
    Friend Const enuFieldType_GUID As String = "0678519E-F031-484A-A3FC-A7296BEFCCFF"
    Friend Const enuGraphProp_GUID As String = "D49A1838-ADD1-4AC3-B695-1460CC5C5089"
    Friend Const enuGraphType_GUID As String = "879375FF-C9AF-4205-9822-507DED8C2DD8"
    Friend Const enuAITrain_GUID As String = "CC37747F-5170-4B73-A0FB-1042969D7093"
    Friend Const enuChartType_GUID As String = "6D097203-1045-4EFE-8AF4-1D493B428950"
    Friend Const enuTargetMethod_GUID As String = "7B4B859A-BD5F-4277-B2B8-3FA7341E228D"
    ''' <summary>
    ''' This value has lower-case hex in its third group. Parsing it as a System.Guid ignores case
    ''' and gives the same identifier as the upper-case form. An ordinal string comparison against
    ''' upper-case text would report a mismatch, so compare through Guid or with a case-insensitive
    ''' comparer.
    ''' </summary>
    Friend Const enuTargetMode_GUID As String = "60F9AF6B-9838-49b4-AF2A-0D71195AFED6"
    Friend Const enuDirection_GUID As String = "750821DD-083C-4E2F-BC77-B8689448109A"
    Friend Const enuDPConfirmation_GUID As String = "705CC215-2632-47CE-A0AB-66A02E93A590"
    Friend Const enuField_GUID As String = "2DF68145-2210-46FC-8E8A-D74002755A80"
    Friend Const enuFillStyle_GUID As String = "28EFA119-38BB-4520-9790-778ACE7E7DEF"
    Friend Const enuKeyMasks_GUID As String = "D94DF79B-BC5A-4CF7-AACE-FB3B6C814983"
    Friend Const enuLineStyle_GUID As String = "5ACC1823-86E3-469E-B8C1-2A173D57085F"
    Friend Const enuLockType_GUID As String = "E0253289-F6DE-4E7C-A198-F71D8DEE46AE"
    Friend Const enuIndicatorType_GUID As String = "89C3DD98-447D-4101-A24F-0FB7728511F0"
    Friend Const enuLineFlags_GUID As String = "9C5AF45E-A0FB-4F0A-B07C-0CAAC3183450"
    ''' <summary>
    ''' The enum and enu prefixes both occur, for example enumAcceptableSignals_GUID beside
    ''' enuLineFlags_GUID. A search for one prefix alone misses entries.
    ''' </summary>
    Friend Const enumAcceptableSignals_GUID As String = "65368E73-7C69-44BC-8945-7688E7E5F28C"
    Friend Const enumCalculationArrayType_GUID As String = "CEC10A1B-0F15-46C8-B511-5A331FE8D784"
    Friend Const enumNotifyPriority_GUID As String = "BA08EC09-6A61-44B8-8E26-07E27C489E89"
    Friend Const enuMode_GUID As String = "FB5C8658-0BCC-4068-95D2-8B83A38CCA3D"
    Friend Const enuMouseButtons_GUID As String = "9DEEDE27-3EDA-4BC1-9684-D8C04B8D84EE"
    Friend Const enumShutdownMethod_GUID As String = "402733DD-0332-4570-A195-6F9EB18B1352"
    Friend Const enuNeuralNetworkPass_GUID As String = "E0C25400-7D28-4F90-94B7-136C1166A0C5"
    Friend Const enuAnalyzedStrategies_GUID As String = "F43CBCBD-FC3D-402C-ADD6-B702851D526C"
    Friend Const enuOrderModification_GUID As String = "12FDDC5A-B924-4463-A91F-295366B798A2"
    Friend Const enuOrderTransactions_GUID As String = "A4D7474C-B117-4BD3-A40F-3EFF5BA6EDA9"
    Friend Const enuMousePointers_GUID As String = "1E4DF2A1-329F-42D1-8774-244954551C6B"
    Friend Const enumVBAScriptType_GUID As String = "80D424C7-98D0-4847-9EC1-C6C7334253B7"
    Friend Const enuNSTimeZone_GUID As String = "4FBF7260-EF60-4F4F-9B34-780267AC8BA1"
    Friend Const enuParamType_GUID As String = "F2235A87-E761-478C-9588-8A8DB06384AB"
    Friend Const enuPatternPower_GUID As String = "7C616380-2521-4ACF-BB3F-D7D5C71BB59C"
    Friend Const enuPCDChartZone_GUID As String = "F3AAC0C6-F6A7-4FEA-AB05-03C6783DF867"
    Friend Const enuPCDGraphMode_GUID As String = "4E359E2A-4647-4564-8499-DC9410221EBC"
    Friend Const enuPeriodicity_GUID As String = "32DE2302-519D-452A-B7AE-0EEFF98EE40E"
    Friend Const enuPlotScale_GUID As String = "CCC97648-3067-42DD-8CFC-2B0A2C846812"
    Friend Const enuPriceScalePosition_GUID As String = "3C290164-D1C4-4546-98F8-C5182833282E"
    Friend Const enuPriority_GUID As String = "D0ED8032-5495-46A9-AB20-6CD5B70DC38A"
    Friend Const enuReportTypes_GUID As String = "6918798C-16A3-4242-8FBD-1E8ACA972DBB"
    Friend Const enuPlaceOrderResult_GUID As String = "4377644F-2916-493B-898A-650FC39083A4"
    Friend Const enuPCDDrawMode_GUID As String = "06F752CF-5860-451C-9B77-E4E115C6F293"
    Friend Const enuPlotType_GUID As String = "3E8C5425-1CCA-4D40-A050-F8F90865B0F7"
    Friend Const enuRecalcChart_GUID As String = "C5BBED11-067B-42D3-8BB4-D8F070F85A9C"
    Friend Const enuRTStatistic_GUID As String = "709D836A-1ABF-48D5-9F78-F61E7401C355"
    Friend Const enuService_GUID As String = "803BC57F-56F6-4B25-B401-334ABE8B8F9B"
    Friend Const enuSignalSign_GUID As String = "55A5BF1D-E0EE-4542-AA7D-CADFFB802C7F"
    Friend Const enuSymbolClass_GUID As String = "8DD7ABE1-AE9E-4EFA-AA5F-7674C36F90D9"
    Friend Const enuSystemClass_GUID As String = "901EDD1F-C3F8-45E1-90C5-F2E2CDFB591C"
    Friend Const enuTerm_GUID As String = "2FF51C13-6081-4033-92A4-D01FB92232B6"
    Friend Const enuSystemSignalsMethod_GUID As String = "D607053C-D5FC-4B2C-AAB9-B748257384B4"
    Friend Const enuTextAlign_GUID As String = "A0220D23-1FBB-4BD1-B956-E50A79EA22B9"
    Friend Const enuTrackType_GUID As String = "CE18A38D-184A-4F9B-8BE9-223F75C4BDB3"
    Friend Const enuVotingStrategy_GUID As String = "42F9BE2C-B895-4B28-B351-991FA26253E0"
    Friend Const enuZOrder_GUID As String = "7FD911F8-38C1-45C8-9BB5-60B8939ED36E"
    Friend Const enuOrderTimeFrame_GUID As String = "CA085B08-564F-4DF1-8048-4C7FA390C898"
    Friend Const enuPatternDirection_GUID As String = "CDDE4383-2A8B-45DC-817C-9C2DFE45C88E"
    Friend Const enuPatternType_GUID As String = "A5EC5A81-8F18-4D42-87FE-FD85299C8123"
    Friend Const enuPCDPalette_GUID As String = "4045B1C2-1D40-4DB3-AB3D-19A43DBE2C39"
    Friend Const enuPriceUnit_GUID As String = "B63AB5E5-4BBD-483B-8384-534BB9AA0750"
    Friend Const enuMoneyZoneUnit_GUID As String = "1A29B30A-B60D-40D0-A501-0454A4DDC0E6"
    Friend Const enuMoneyZoneHistorical_GUID As String = "A70C9807-FE85-463E-99EF-2FEBF88928A9"
    Friend Const enuRTStartup_GUID As String = "C03EB627-FE86-4E50-87AC-2EEE0DD49E17"
    Friend Const enuSignals_GUID As String = "1445058A-7553-4D03-B52B-C714786C0BD0"
    Friend Const enuSymbolType_GUID As String = "F7888B76-8F65-47C1-9407-C4F5B634C409"
    Friend Const enuSystemPlotType_GUID As String = "2EF23541-B475-4BEA-8938-0AE02565828B"
    Friend Const enuTextFormat_GUID As String = "E6623C5F-ACFD-4594-8B77-F2088420B344"
    Friend Const enuVBACompileProject_GUID As String = "7BCFBEF4-9F66-41C8-B9F3-A254FAB1EA54"
    ''' <summary>
    ''' ScrollDirection_GUID, and GivenProperty_GUID below, carry no enu or Type prefix, unlike
    ''' their neighbours. Any reference must use these names exactly as declared.
    ''' </summary>
    Friend Const ScrollDirection_GUID As String = "616F9063-1CEE-4945-A494-90B542876A8F"
    Friend Const enuRTStatusCode_GUID As String = "8508592E-35AF-41B8-9CDB-A89EC230440D"
    Friend Const enuStops_GUID As String = "67C0964F-4BCC-44FE-9ED7-5D6978FCA50A"
    Friend Const enuSystemPalette_GUID As String = "4219E5A5-E5A8-49AB-BB56-7D1DCB66FDD5"
    Friend Const enuTestPeriodType_GUID As String = "1C278C53-4E79-4313-8CF1-F1D9C0E3CD43"
    Friend Const enuUnitType_GUID As String = "75FF8D96-6522-4601-B0A3-FC55B04B31DD"
    Friend Const GivenProperty_GUID As String = "30A86D74-EE4E-4538-A78F-45DA11B6F359"
    Friend Const enuGlobalCurrencyIndicator_GUID As String = "B542B2C5-36A8-463F-8CB1-2B704C2B1177"
    Friend Const enuAccountType_GUID As String = "591A2994-4FF8-4732-949C-9DB9532D86CF"
    Friend Const enuAlertStatus_GUID As String = "E470C4A4-2F95-4E67-8C85-58C41461777D"
    Friend Const enuAlertType_GUID As String = "A7EFA9BE-DDB6-48CB-B701-ECD79C9057BE"
    Friend Const enuAnalysisChangedType_GUID As String = "0DC3C6AA-9120-4609-80AD-B534B711C936"
    Friend Const enuCheckState_GUID As String = "06644DEF-2ED4-4F92-BDFC-93535A25E91C"
    Friend Const enuCommissionReference_GUID As String = "81F0A886-B6F7-4EB9-8331-2B47D2F9DA21"
    Friend Const enuBadTicksFilter_GUID As String = "23409E8D-9AF7-49AB-91D2-9542D7B01233"
    Friend Const enuTemplateTarget_GUID As String = "524DE8B5-69A4-471C-8E4E-B414B7E5E618"
    Friend Const enuOptionsClass_GUID As String = "0FCCDFDE-E6FC-4418-A40A-C3F062B4FF23"
    Friend Const enuConditionType_GUID As String = "C48EC26E-0E60-4A82-AFE4-764865D89E06"
    Friend Const enuEntryType_GUID As String = "C40BCF33-4E14-4932-9112-C0E23A34A4AF"
    Friend Const enuMarketSide_GUID As String = "4BFEBED1-6098-4927-8762-6BDA3CC2583A"
    Friend Const enuFulcrumTradeRule_GUID As String = "CE1D3151-F85F-42C3-8F5B-0348EF251CE4"
    Friend Const enuFulcrumArmedRule_GUID As String = "5AE6EB19-0F98-4151-BF57-34B789C9B1C0"
    Friend Const enuFulcrumTradeCondition_GUID As String = "29856775-2121-4A47-9ED2-7ABAE2125E33"
    Friend Const enuFulcrumState_GUID As String = "3E7BD7EC-1567-4712-B69D-91F7F154AA27"
    Friend Const enuOrderAction_GUID As String = "4B6221AE-0BD0-4102-A2B5-4EE7A5FBA6CB"
    Friend Const enuOrderEvent_GUID As String = "1847D45A-D314-4094-87FA-8991C913BCBE"
    Friend Const enuOrderType_GUID As String = "DACEA523-4157-44EB-B9C5-6FD44744B6A9"
    Friend Const enuOrderClass_GUID As String = "9C86B567-FDFA-45DF-86C5-0B1774CC06FD"
    Friend Const enuOffsetDirection_GUID As String = "7392334A-3F49-4E4A-AA46-E2307F5FABBA"
    ''' <summary>
    ''' enuOffsetDirection_GUID and enuOffsetUnit_GUID, like enuOrderAction_GUID,
    ''' enuOrderEvent_GUID, enuOrderType_GUID and enuOrderClass_GUID above, share a stem but not a
    ''' value.
    ''' </summary>
    Friend Const enuOffsetUnit_GUID As String = "AAF16252-791C-4BEF-9475-B7FD73EF3C59"
    Friend Const enuSDKCollectionType_GUID As String = "1086B47F-C68A-4AC2-B28C-E714AF00CA39"
    Friend Const enuTaxType_GUID As String = "93DFECF6-12B4-4A6D-A745-1FB6902CA7C0"
    Friend Const enuTimeInForce_GUID As String = "03817595-BFBD-4DFE-95EC-593E267E6AB2"
    Friend Const enuTransactionType_GUID As String = "2E2BA482-0D2E-4C50-8D53-8E284A7FB920"
    Friend Const enuTSType_GUID As String = "684CCC68-B2F2-4ACE-B38B-E4D9FF7892EB"
    Friend Const enuValidationError_GUID As String = "F1AB7F20-3389-4296-A078-D5644171B514"
    Friend Const enuVirtualType_GUID As String = "94249500-B7F8-4BC2-ADDD-50C4872EEE8C"
    Friend Const enuSimulationPeriod_GUID As String = "2288D33C-9F93-4F00-A349-30E6AD0C6749"
    Friend Const enuSymbolSource_GUID As String = "159464B1-900A-4243-B762-73A2AF4E2132"
    Friend Const enuAllocationMode_GUID As String = "FD16C330-8226-4E25-9F2E-2EC8D9B30258"
    Friend Const enuPositionUnit_GUID As String = "1683E5D8-A99C-4015-85CD-B27A884E10A2"
    Friend Const enuCommandId_GUID As String = "4182CD57-A606-404D-8C76-1130797A8696"
    Friend Const enuDrawCommand_GUID As String = "24AEEF67-7CFD-4638-A8AC-00586806CB1D"
    Friend Const enuProfileMode_GUID As String = "380EA3D9-731B-47EC-A305-6BEE0EB7D33A"
    Friend Const enuProfileType_GUID As String = "7C4F95A3-14D0-4B51-A0EA-DC0A122B9184"
    Friend Const enuEntryCalcOptions_GUID As String = "97EB6884-FE3F-4991-ACCE-D0A2BEBD4CB6"
    Friend Const enuOwnerDrawn_GUID As String = "4671BD05-43DF-4451-98BD-5208DE5472E6"
    Friend Const enuScanList_GUID As String = "CA137DEC-CB8B-4B26-AC5D-18EFF18F7731"
    Friend Const enuSymbolCommand_GUID As String = "2A7D073F-BFFE-4F71-A991-A3F0B72C1C1D"
    Friend Const enuSymbolTestPriority_GUID As String = "B61D1F4F-69EE-46C0-9078-791F8E9DC05A"
    Friend Const enuProcessRequire_GUID As String = "0790A244-AFF6-469B-8820-D7F15765E269"
    Friend Const enuReleaseType_GUID As String = "5F45AC92-16CE-46AE-9679-59BF40942AE1"
    ''' <summary>
    ''' Identifiers compare case-insensitively. A new constant whose name differs from an existing
    ''' one only in case, such as tstats_GUID beside TSTATS_GUID, is a duplicate declaration and
    ''' will not compile.
    ''' </summary>
    Friend Const TSTATS_GUID As String = "80CF13F9-547B-4972-A068-591FD1BD1FEB"
    Friend Const tTrendLine_GUID As String = "A835BFC1-7F8E-4745-87D1-0ED4D2DB8054"
    Friend Const TypeOrderRec_GUID As String = "39CB7174-6BB0-4A7B-89FA-4DB1EFC723B3"
    Friend Const TypePatternData_GUID As String = "7DB468A9-9F07-4E4A-ABC6-6D11B63FBA75"
    Friend Const TypePlotTemplate_GUID As String = "33379A47-A785-4697-A835-FC3C6DB35ADB"
    Friend Const TypeSymbolInfo_GUID As String = "C1537DD9-F328-44B2-BBC7-95BB216E7392"
    Friend Const TypeResult_GUID As String = "D2903972-C369-4BAA-86FB-92FD7555F1E2"
    Friend Const TypePatternResult_GUID As String = "933D905E-B0E6-40EA-B50F-C91821180225"
    Friend Const TypeAnalyzeSettings_GUID As String = "ACB8988D-0F9B-49DB-A63D-E2C5FED6EA2D"
    Friend Const tSymbol_GUID As String = "E80FB11C-840B-4904-930F-F97288F11AD4"
    Friend Const TypeSysStats_GUID As String = "98AD3004-90A3-45C1-99A2-A1C04DD30F9B"
    Friend Const TypeTradeCommissions_GUID As String = "20C9BE34-989D-4D79-A55A-43840D0DAB49"
    Friend Const TypeAccountTransaction_GUID As String = "03206449-50E8-4719-8336-C879D97C8F98"
    Friend Const TypeAccountCommission_GUID As String = "82079750-E439-49AF-98C2-EA666E2B5244"
    Friend Const TypeLevel2Quote_GUID As String = "14BD1253-3C04-48E5-AEC6-4AE1BA873484"
    Friend Const TypePositionTransaction_GUID As String = "688072C4-FB68-4676-9EB6-0A799D255DB1"
    Friend Const TypeQuote_GUID As String = "552FB15E-DC45-4662-9E3A-7E8531BBB594"
    Friend Const TypeTradePlanState_GUID As String = "9B122C61-EEB6-444A-A832-7617903F292B"
    Friend Const TypeTradePlanStateVirtual_GUID As String = "B296F7E0-02BF-4DFC-8064-B9A2E082D9AE"
    Friend Const TypeTradePlanStateFulcrum_GUID As String = "AA6FD1C0-E5F5-4925-A4E7-08B7F2FC2F9D"
    Friend Const TypeTradePlanStateOrder_GUID As String = "FB1A9D9A-B690-41A6-A5F7-29C9A165CBB9"
    Friend Const TypeTSQuote_GUID As String = "9E276D6D-4C03-47CF-A131-5821B75C6C05"
    Friend Const TypePlaceOrderDetails_GUID As String = "0BB82160-D847-40E3-966A-3DD4BE432651"
    Friend Const TypeExitInfo_GUID As String = "B4D0D171-63A5-4DB0-AEAF-C6FBDF825274"
    Friend Const TypeStopInfo_GUID As String = "46149D2F-1D75-4011-9CFB-D247F1D66DC0"
    Friend Const TypeSimulationParams_GUID As String = "337233AF-A68C-4B39-B33F-68DFE2C23168"
    Friend Const TypeHotStrategyFinderSettings_GUID As String = "A675BEE8-7BA0-411D-B608-4BC5693062B3"
    Friend Const TypeStrategyRecord_GUID As String = "7439E0D4-AB5B-4A4D-A95F-4FF49F9F1246"
    Friend Const TypeHotStrategyFinderStats_GUID As String = "AD65DC57-F0BF-4A0C-AB48-CF3912398FE7"
    Friend Const TypeHotStrategyFinderResults_GUID As String = "FC5915B6-F1BA-4935-8A21-5747154A9BD3"
    Friend Const TypeHotStrategyFinderBin_GUID As String = "47035284-A330-4E0D-8116-E63B485B0F06"
    Friend Const TypeHotStrategyFinderRunResults_GUID As String = "1A0EF763-361A-4185-984F-82FAB42BF8B5"
    Friend Const tScale_GUID As String = "B8EF95AE-53ED-406A-8142-A8B4C361D2F1"
    Friend Const TypeUserScale_GUID As String = "5D0F5A3B-B317-406F-AEB9-9F3D61860032"
    ''' <summary>
    ''' The C-prefixed constants from here on sit in the same flat list as the enumeration and
    ''' record entries. The module imposes no grouping beyond layout, so any constant can be
    ''' referenced from any code in the assembly.
    ''' </summary>
    Friend Const COrderStrategy_GUID As String = "32B405F3-B8C8-4798-A8D9-2DA7531BF009"
    Friend Const COrderTradePlan_GUID As String = "16187FA5-3AE8-42D5-A620-44BE0D582B7E"
    Friend Const CEquityParameters_GUID As String = "833969ED-3EDC-412A-92C0-6703EDE1F3C4"
    Friend Const CEquityOrder_GUID As String = "E1EF1A9C-A619-4755-B33C-32B2A28DCFB0"
    Friend Const CEquityStatistics_GUID As String = "4B257816-F684-423C-A195-752F9FC08350"
    Friend Const CEquityRunDetails_GUID As String = "EC98CDF9-5BBA-4211-8C03-6A80223D9F15"
    Friend Const CEntryDetails_GUID As String = "EF473132-41F4-4335-84E6-413E8FB50A10"
    Friend Const CChromosome_GUID As String = "8FA92CEC-18A0-4FA6-BBF3-CA3D3B3519F2"
    Friend Const CPNFBox_GUID As String = "EF929119-AC3F-4387-8C8A-9FC114D5E074"
    Friend Const CPNFColumn_GUID As String = "39D299F3-C2D8-4528-913B-688F822CFD1B"
    Friend Const enuGroupVotingMethod_GUID As String = "AE51C0E6-2E79-4636-82B9-14CDADBB4E0F"
    Friend Const TypeGroupTraderSettings_GUID As String = "ACD4B327-FF45-4DCD-9B8C-53BCED859FB5"
    Friend Const enuTrendlineProp_GUID As String = "2B0688A7-F3B9-4BF4-BC05-D93998454B71"
    Friend Const enuFulcrumProp_GUID As String = "388AB03B-E53B-4CFB-8C51-E2B92A08DAB5"
    Friend Const TypePoint_GUID As String = "021D028D-DFE0-4741-A2A6-6762D379F62A"
    ''' <summary>
    ''' t_RTFieldChange_GUID carries an underscore after its prefix, unlike tSymbol_GUID and
    ''' tScale_GUID. The spelling must be copied exactly when referenced.
    ''' </summary>
    Friend Const t_RTFieldChange_GUID As String = "ECC2802C-65BF-41B1-9AC4-70DC25565F88"
    Friend Const TypeBarInfo_GUID As String = "6E7E9461-90F0-490F-B23D-178733829273"
    Friend Const TypeQuoteInfo_GUID As String = "63A6EA2D-6E53-4778-9904-45C8B3860D21"
    Friend Const enuChartSpeed_GUID As String = "671E9F88-B72B-460B-A78D-D2001B25A3FD"
    Friend Const enumRunType_GUID As String = "4B779A07-3B39-4901-9CA7-15D292898BF8"
    Friend Const enuTradeTypes_GUID As String = "D005637F-83C7-45AB-ACE0-64A98F18505B"
    Friend Const enuListRunOptions_GUID As String = "933B2F54-8742-4200-9C2C-96A92D9105D9"
    Friend Const enuStrategyExitType_GUID As String = "371577FC-33CE-4909-AEA1-8315EE0951AA"
    Friend Const enuStrategyOptimizationType_GUID As String = "3417FADD-68AF-460E-9318-8AFDF1010BF6"
    Friend Const enuPortSimCompareField_GUID As String = "A8CF94C5-B920-401D-A8B7-63FB1EFD6962"
    ''' <summary>
    ''' enuPortSimCompareField_GUID and typePortSimCompareField_GUID differ only in prefix but hold
    ''' different values. Swapping one for the other still compiles.
    ''' </summary>
    Friend Const typePortSimCompareField_GUID As String = "0575F837-75F0-4594-AE95-700BE2052D7E"
    Friend Const enuPivotPointType_GUID As String = "2F2ADB87-D837-46FB-AF0A-E7AC70D532E1"
    Friend Const TypeSortRecord_GUID As String = "3BFC8F74-F9DE-4B1A-AF5A-620614ABDD46"
    Friend Const enuSortType_GUID As String = "123B1046-59A8-4749-84DC-C2EC6729E37E"
    Friend Const enuPrice_GUID As String = "DDD28E8A-9420-46C5-9623-4E048F7B3E68"
    Friend Const enuFLGrid_GUID As String = "B65157AE-8810-422B-8D19-B8F2D077675C"
    Friend Const enuDeleteData_GUID As String = "2E1E827B-56BE-4215-A9A8-0BDDC237908D"
    Friend Const enuImportType_GUID As String = "B5553524-3847-406B-864B-AD431EFF1805"
    Friend Const enuSignalAlertDirection_GUID As String = "9CC2E6C2-519D-489D-B22D-10C555867891"
    ''' <summary>
    ''' TypePatterinfo_GUID is referenced by this exact spelling. TypePatternData_GUID and
    ''' TypePatternResult_GUID above are separate values with no link to it.
    ''' </summary>
    Friend Const TypePatterinfo_GUID As String = "31D446DB-6D76-4B41-B865-55C2D3BEAFE5"
    Friend Const TypeCCSymbol_GUID As String = "DA368ACC-571C-443B-B967-9664C469BB8C"
    Friend Const enuPitchforkProp_GUID As String = "0284E449-9B47-424A-A1A7-A76E0E94A661"
    Friend Const enuOutRangeProp_GUID As String = "F2238EAB-CC45-4422-B5B5-759F261B387C"
    Friend Const TypeOptionCurvesInfo_GUID As String = "BD371919-74F4-4C70-A99E-9E76DD3E7153"
    Friend Const enuFLColumnClass_GUID As String = "8A03DEFA-8226-4971-B508-9E791039CA34"
    ''' <summary>
    ''' This value and the next one also contain lower-case hex in their third group. The same case
    ''' rule as for enuTargetMode_GUID applies whenever they are matched as text rather than parsed.
    ''' </summary>
    Friend Const enuHigherTimeframesMethod_GUID As String = "9EA872D1-F6F8-449b-8C5C-0773EE6AD95E"
    Friend Const enuTradingSession_GUID As String = "D423C662-58E4-4ec3-BB14-19CE1DA2AB89"

    'NSOTLib
    Friend Const ctlBase_GUID As String = "3DEA1C94-B7E1-40CA-A7AC-48E9C799F045"
    ''' <summary>
    ''' ctlBase_GUID, ctlNSListViewExtended_GUID and ctlVB6UserControlBase_GUID are three separate
    ''' values. Nothing in this module links one control entry to another.
    ''' </summary>
    Friend Const ctlNSListViewExtended_GUID As String = "E565B602-4537-4C2A-B634-548D67123B81"
    ''' <summary>
    ''' New entries can be added anywhere before End Module. A value only takes effect where some
    ''' code in the assembly names the constant.
    ''' </summary>
    Friend Const ctlVB6UserControlBase_GUID As String = "CE446760-8BAD-4785-A509-11D371A776F4"
End Module
