' Declares the application's fixed identifier strings as Friend string constants in one module,
' grouped under heading comments by the kind of piece each one names. Module members are shared,
' so any code in this assembly can name them without an instance and without qualifying them by
' the module name, while Friend keeps them out of reach of other assemblies. Nothing here runs or
' holds state, so there is no initialization order and no call sequence to respect. Each entry is
' a Const, so a use site receives the literal itself, and places that need a constant expression,
' such as an attribute argument, can take one. Option Strict Off permits implicit narrowing
' elsewhere in the file, but every entry is declared As String and set from a string literal, so
' no conversion touches any value.
Option Strict Off
Option Explicit On
''' <summary>
''' Every value in this module is a fixed identifier that other components use to register and find
''' a piece of the application. Changing an existing string makes builds that hold the old value
''' disagree with builds that hold the new one. Existing entries therefore keep their values, and a
''' new entry gets a freshly generated value rather than one copied or edited from another line.
''' </summary>
Module modGUIDs

'For base only
Friend Const ASSEMBLY_GUID As String = "EF5F8058-2B76-422B-AB7F-B39794FB4287"
''' <summary>
''' All entries use one form: 8-4-4-4-12 upper-case hex digits joined by hyphens, with no braces.
''' Any code that compares these values as plain strings sees a different case or added braces as a
''' different identifier, even where System.Guid would treat the two as equal.
''' </summary>
Friend Const CBaseLibClassId As String = "A793CC3E-1FB2-4D62-B2A1-81EF10806FF1"
''' <summary>
''' The class id above and this interface id are separate values and are not interchangeable. Each
''' must stay under the name it has, because code that asks for the interface by this constant
''' expects exactly this string.
''' </summary>
Friend Const CBaseLibInterfaceId As String = "7F89DDDF-5C08-47C8-B5EB-DEAD6E7FC7FB"

'Ordinary Interfaces
Friend Const INSVotingSignalsGUID As String = "19D06201-58E4-4CDC-8750-B62591D6C71F"
''' <summary>
''' INSVoteLineGUID and INSVotingSignalsGUID share a stem but are two identifiers with two values; a
''' lookup for the vote line must use this name and not the voting signals one.
''' </summary>
Friend Const INSVoteLineGUID As String = "C35ECD01-8B9E-49A2-9E16-6C1018C5B7A7"

''' <summary>
''' The blank line above only separates groups for reading, and the compiler ignores it; the values
''' below continue the same INS and IOT interface list.
''' </summary>
Friend Const INSIndicatorGUID As String = "C296E7D8-CC0B-435C-8DCC-3768AFD0A69A"
Friend Const INSStopInfoGUID As String = "758AFBEB-E52F-48B7-9DFF-BABE808A2B14"
Friend Const INSStrategyBlockGUID As String = "4C886F7A-BFB3-43CA-BB2A-2A2B01F95FF7"
Friend Const INSMeasureGUID As String = "18C98457-CC4E-4811-A3AC-605025350813"
''' <summary>
''' IOTSystemGUID sits among INS-prefixed names. The prefix is part of the identifier only, so
''' placing an IOT entry here changes neither its value nor how it is found.
''' </summary>
Friend Const IOTSystemGUID As String = "E3D75734-8A28-4ED5-93C2-0B50601F806A"
Friend Const INSStopsGUID As String = "528EA025-6062-445F-8076-98DE53C52064"
''' <summary>
''' The testing entries are separate: INSSDKTestingGUID here and IOTTestingGUID further down hold
''' different values, and neither stands in for the other.
''' </summary>
Friend Const INSSDKTestingGUID As String = "0F187FCE-4113-4B14-B01D-ABFF95FFD01A"
''' <summary>
''' This value differs from IOTAnalyzeNotify_GUID. The two are separate entries despite the shared
''' stem.
''' </summary>
Friend Const INSAnalyzeNotifyGUID As String = "420499C2-02E7-4C04-8D00-02EF25576692"
''' <summary>
''' INSDataNotifyGUID and IOTDataNotifyGUID hold different values, and so do INSDPGUID and
''' IOTDPGUID. The INS and IOT prefixes name separate identifiers, so a lookup has to use the exact
''' constant and not one with a similar name.
''' </summary>
Friend Const INSDataNotifyGUID As String = "606F2399-FA93-493D-851F-AA7C1882ADFB"
''' <summary>
''' INSCalculationsGUID is one value; entries whose names end in Calculation or CalculationType
''' further down are separate identifiers with values of their own.
''' </summary>
Friend Const INSCalculationsGUID As String = "D2C2C68B-5B6F-440A-9EF1-041CAD28A14E"

''' <summary>
''' The mouse, mouse callback and mouse form entries are three separate identifiers.
''' </summary>
Friend Const INSMouseGUID As String = "65565A6D-0A9B-486F-AAE3-BD9AF9968F89"
Friend Const INSMouseCBGUID As String = "1DDBC0FE-6A54-4388-A2E8-D33E1957096A"
Friend Const INSMouseFormGUID As String = "87CB3222-5C99-4947-8A43-3AD524FC0785"
''' <summary>
''' INSLoadSaveGUID is a single entry; it is not split into separate load and save values.
''' </summary>
Friend Const INSLoadSaveGUID As String = "CDB1F672-419C-4000-81FB-958C3750EA9B"
Friend Const IOTTestingGUID As String = "3D6EA9BF-C34B-4907-9C41-2A81105052A6"
Friend Const IOTVBAScriptNotifyGUID As String = "784315AC-9D50-4051-A945-3E5938DE7EA3"
''' <summary>
''' Both leading zeros are part of this value. The whole string is kept as written, so any
''' comparison or storage must treat it as text and not as a number that could lose those digits.
''' </summary>
Friend Const IOTWalkForwardGUID As String = "0004F2E4-854C-4B8D-AD94-8D5913A9CEAA"
Friend Const INSBrokerCommGUID As String = "91912D9B-D2C6-450E-A8D5-1050F13BA94E"
''' <summary>
''' IOTDPMgrGUID and IOTDPGUID are distinct entries, and both also differ from INSDPGUID, so three
''' names with the DP stem hold three different values.
''' </summary>
Friend Const IOTDPMgrGUID As String = "732CF58D-8EE4-4DAB-B841-6FE093BD16C3"
Friend Const INSSymbolGUID As String = "951588AC-2C14-40DF-8AAC-C9461F2CAF31"

Friend Const IOTCotGUID As String = "20F01903-2F83-494F-A6A7-B64FCFAEBD80"
''' <summary>
''' IOTCOTCommodityDataGUID and IOTCotGUID spell the shared stem in different letter case. Visual
''' Basic names ignore case, so only the extra CommodityData text keeps these two names apart; a new
''' name that differed from an existing one only in case would be a duplicate declaration and would
''' not compile.
''' </summary>
Friend Const IOTCOTCommodityDataGUID As String = "61E776F8-43A2-41A0-B2E3-B1959B2AFB91"
''' <summary>
''' IOTSeasonalityDataGUID is separate from ISeasonalityModuleBase_GUID and from the seasonality
''' enumerator entries further down; each keeps its own value.
''' </summary>
Friend Const IOTSeasonalityDataGUID As String = "219F5359-1878-4E4A-A6B9-9CEC28CE458E"
Friend Const INSDPGUID As String = "C1CE4434-7723-4F69-ADCD-AD71CEC9630B"

Friend Const INSDisplaySettingsGUID As String = "EC863D68-790D-4B82-9FD4-E82FF3BC739C"
''' <summary>
''' INSPlottableGUID and INSPlottableSettingsGUID, two lines below, are two separate identifiers;
''' the settings entry is not derived from this one.
''' </summary>
Friend Const INSPlottableGUID As String = "D5E87E62-BEAD-4A6F-9799-0268B0FCA511"

Friend Const INSPlottableSettingsGUID As String = "95063CB5-5493-4A4B-84A8-FB3A9E4273FF"

Friend Const INSINIGUID As String = "469D5E13-3643-4F41-990E-C32288299FE5"
''' <summary>
''' INSIndicatorLibGUID differs from INSIndicatorGUID, so code that asks for the library by name
''' expects exactly this string.
''' </summary>
Friend Const INSIndicatorLibGUID As String = "2960EFA2-0AC1-4AF4-9E43-CBC2C9E29127"

Friend Const IOTRTDataGUID As String = "4B11135D-B1A3-44A2-AF49-A27D0E05F3CF"
Friend Const IOTDataNotifyGUID As String = "A0B5C971-E76F-4DC6-BB60-F297E97E3D12"
''' <summary>
''' IOTDataNotifyTicksGUID is its own identifier next to IOTDataNotifyGUID, not a variant of the
''' same value, so each needs its exact constant.
''' </summary>
Friend Const IOTDataNotifyTicksGUID As String = "AAD46871-FEC6-43F1-85CA-72C191872E2B"
Friend Const IOTDPGUID As String = "E6EA6063-F5A6-4676-8302-186852F274E9"
Friend Const INSTradePeriodPCGUID As String = "D0B84989-566A-4E9E-8D4D-EA52E972F10D"
Friend Const IOTGraphGUID As String = "C06A0B9C-91E1-4D48-AEBF-93C7A1400CC5"
''' <summary>
''' IOTGraphManagerGUID and IOTGraphGUID hold different values, as does IOTGraphNotify_GUID further
''' down.
''' </summary>
Friend Const IOTGraphManagerGUID As String = "6407A418-A994-4C34-8DC7-19724FB1BAF9"
''' <summary>
''' IOTCollectionGUID differs from INSCollection_GUID further down; the INS and IOT prefixes name
''' separate identifiers here as elsewhere.
''' </summary>
Friend Const IOTCollectionGUID As String = "1EF4AA50-B6AA-446A-A413-6C611985E969"
Friend Const IOTPictureGUID As String = "0799D65D-C162-48B5-BD46-DC2D6B074E4E"
Friend Const IOTSystemPlotGUID As String = "06640120-6A30-4805-883E-36C882F88879"
''' <summary>
''' The Ex entry is its own identifier beside IOTSystemPlotGUID and does not replace it. Both values
''' stay, and the same holds for IOTSignalsExGUID beside IOTSignalsGUID.
''' </summary>
Friend Const IOTSystemPlotExGUID As String = "02AAE8BD-4961-4269-A03E-BC7D0C61BE64"
Friend Const IOTSignalsGUID As String = "FF353513-7C1B-4F6E-8000-95C6530B8001"
Friend Const IOTSignalsExGUID As String = "9EE12442-56A7-4387-88B1-563B5526CD76"
''' <summary>
''' IOTDownloadGUID stands apart from the IOmniDataDownload_GUID and IOmniDataBatchDownload_GUID
''' entries further down, which hold values of their own.
''' </summary>
Friend Const IOTDownloadGUID As String = "787A1B18-68FF-470B-8DB5-7780E6C7662B"
Friend Const IOTProcessGUID As String = "FCD57DEC-2D2A-4854-8D72-9CFDBD8F2C77"
''' <summary>
''' IOTProcessStatusGUID is separate from IOTProcessGUID and from IOTProcessV2GUID, so there are
''' three process-related values in all.
''' </summary>
Friend Const IOTProcessStatusGUID As String = "9DCA7BF0-C833-47B4-B3E5-5673B02B58C9"
''' <summary>
''' IOTProcessV2GUID is distinct from IOTProcessGUID. Adding a V2 entry leaves the earlier
''' identifier in place.
''' </summary>
Friend Const IOTProcessV2GUID As String = "C8373BD2-03B6-467D-AFFF-98BBACEAD60B"
Friend Const IOTRealTimeV2GUID As String = "0AEA4764-F76A-469C-97C4-F337910A8303"
''' <summary>
''' IOTRealTimeClientGUID and IOTRealTimeV2GUID are two values, and IRTManagerEvents_GUID further
''' down is a third; none substitutes for another.
''' </summary>
Friend Const IOTRealTimeClientGUID As String = "C4784029-4212-4769-A4B3-B98ED6C82510"
Friend Const INSTimeZoneMgrGUID As String = "3A822E71-8CFC-4EB2-AB20-1B9DDE536054"
''' <summary>
''' INSTimeZoneGUID is the single time zone entry, INSTimeZoneMgrGUID the manager entry, and
''' enuNSTimeZone_GUID further down a third, separate value.
''' </summary>
Friend Const INSTimeZoneGUID As String = "B7F71000-AC82-4B74-B8E4-8B2A4F1450F0"
Friend Const INSChartGUID As String = "A852AFED-36CF-4154-B70F-653DA9503682"
''' <summary>
''' INSChartMenuEventsGUID is separate from INSChartGUID, so menu event code asks for this value
''' rather than the chart's.
''' </summary>
Friend Const INSChartMenuEventsGUID As String = "20346488-5E28-475B-91D3-B2D3D5FE5AC7"
''' <summary>
''' This entry sits among the interface identifiers. Where an entry is placed in this module only
''' groups it for reading and has no effect on its value or how it is found.
''' </summary>
Friend Const enuChartRightClickGUID As String = "ECA25F52-7511-42A1-AAEE-E7A56FA92614"

''' <summary>
''' From here, most names end in _GUID instead of GUID. The suffix is only part of the name and has
''' no effect on the value. Code in this assembly refers to each name exactly as written, so
''' renaming entries to one style breaks those references.
''' </summary>
Friend Const IAccount_GUID As String = "CCA4D2D2-065A-4941-874D-19EF9DF6E64A"
''' <summary>
''' Each collection entry in this run has its own value apart from the single-item entry it sits
''' beside, so IAccountCollection_GUID cannot stand in for IAccount_GUID.
''' </summary>
Friend Const IAccountCollection_GUID As String = "46F9AAE4-D691-4010-B630-0C1ADF6B015A"
Friend Const IAccountEventsNotify_GUID As String = "6C7E3FEB-AD00-4139-BBD1-6FC3095DE431"
Friend Const IAlert_GUID As String = "87DDF1D2-C45A-4CB8-8556-67C7888F19BD"
Friend Const IAlertManager_GUID As String = "8882A6CC-5B35-42DF-B3B6-B3437ECA6393"
Friend Const IAlertNotify_GUID As String = "32BEEE28-8403-4858-8F5D-00BB34DA482E"
''' <summary>
''' IFulcrumNotify_GUID sits among the IAnalyze names, while IFulcrum_GUID and IFulcrumManager_GUID
''' appear further down. Entries are not kept in alphabetical order, so finding one means searching
''' by name rather than relying on its position.
''' </summary>
Friend Const IFulcrumNotify_GUID As String = "42F22FB0-477F-40C0-9A05-133C7DCE8D8E"
Friend Const IAnalyze_GUID As String = "33BEA567-1E32-4954-A271-730BABC17943"
Friend Const IAnalyzeManager_GUID As String = "FF8DDEDC-3F3D-4C9D-AFCB-31B8BCBCE022"
Friend Const IBrokerClient_GUID As String = "181A6DD5-69C3-4719-B945-050CB7F44F66"
Friend Const IBrokerClientCollection_GUID As String = "FFA10C53-79DE-4AF0-A2BA-DC4E56FD7F95"
Friend Const IBrokerEventsNotify_GUID As String = "E62DBF4A-462C-44A5-9FCD-238C75288883"
Friend Const IBrokerManager_GUID As String = "D1F63CC3-585A-4D3A-9A5C-B401DCA525E0"
''' <summary>
''' ITelvoDexager_GUID is referred to by exactly this name; changing its spelling breaks every
''' reference to it in this assembly.
''' </summary>
Friend Const ITelvoDexager_GUID As String = "95D6D14C-C6DB-4342-BAAD-8192916F7984"
Friend Const IGameControl_GUID As String = "A5DCAAF0-B9EB-40DB-A1FF-F7DAD03EC355"
Friend Const ILabControl_GUID As String = "322FD80B-9CBC-4274-A759-F4AC4AD4A5EA"
Friend Const INSBrokerage_GUID As String = "8D972EDB-A300-4B6F-AF0E-FA0E585A2B05"
Friend Const INSCollection_GUID As String = "3B7622A0-DE57-4BBC-9F68-67BB8A2E575F"
Friend Const INSGenericCallback_GUID As String = "9E6E3B60-8C11-4BE9-8B6A-B7F65603639B"
Friend Const IOrder_GUID As String = "22DCFC5D-ECB6-487C-9651-ADF16296E76E"
Friend Const IOrderNotification_GUID As String = "CA0B8CF5-D1F9-4E89-9B75-BD2FE270DB0B"
''' <summary>
''' IOrderNotificationCollection_GUID differs from both IOrderNotification_GUID and
''' IOrderCollection_GUID, two lines below; the three order entries are not interchangeable.
''' </summary>
Friend Const IOrderNotificationCollection_GUID As String = "AE103317-4D13-40BF-B51A-5C1D5A03BE9A"
Friend Const IOrderSupport_GUID As String = "6538424C-18CB-4A14-910C-89698131521F"
Friend Const IOrderCollection_GUID As String = "90E65CE1-F4F1-4247-8E08-35FAF89A9242"
Friend Const IOrderEventsNotify_GUID As String = "84B525BE-C86C-4FE2-94AC-C6E545F4E183"
Friend Const IOrderHistoryList_GUID As String = "99CB08DF-2F75-4B60-BD90-66F329B086EB"
Friend Const IOTAnalyzeNotify_GUID As String = "E314E866-1319-4DCB-93D1-BAF0FBC6F758"
Friend Const IOTGraphNotify_GUID As String = "6186DBD5-598B-4210-9CD3-663B9CF9FA2E"
''' <summary>
''' IOTLanbeTro_GUID is used under exactly this name, and renaming it breaks references in this
''' assembly just as for any other entry.
''' </summary>
Friend Const IOTLanbeTro_GUID As String = "E1DCA6C2-58D4-4654-B2E1-DABF8DAC7CFB"
Friend Const IOTUIDataServer_GUID As String = "8FF20AA2-B0F7-4933-9B4E-098415546B7A"
Friend Const IOTUtility_GUID As String = "4B7BEB49-C3B4-40E4-9C44-171DDB082788"
''' <summary>
''' IOrderNotificationEventsNotify_GUID and IOrderEventsNotify_GUID are two values, so
''' order-notification events and order events are looked up by different strings.
''' </summary>
Friend Const IOrderNotificationEventsNotify_GUID As String = "1474A066-FC94-4B38-8B84-36A97A81EC55"
Friend Const IPosition_GUID As String = "BB6EE48A-15C2-4BF6-9305-DFFD26BF8592"
Friend Const IPositionManager_GUID As String = "8B0F151C-88A8-4037-AAA2-4DE281DCE741"
Friend Const IPositionCollection_GUID As String = "403C4293-E9DB-4B3E-A5C7-363CB5670937"
''' <summary>
''' IPositionHistCollection_GUID is separate from IPositionCollection_GUID; each collection keeps
''' its own value.
''' </summary>
Friend Const IPositionHistCollection_GUID As String = "24E59C2F-3A4E-403C-9EBB-1F62DF1E75E7"
Friend Const IPositionEventsNotify_GUID As String = "C4232F51-5DA3-4B63-AFD3-63293C5166FC"
Friend Const IQuoteEventsNotify_GUID As String = "EA71707A-4F09-4970-884B-E1DA5B66F47F"
Friend Const IQuoteManager_GUID As String = "3FC493B5-BB19-404B-8560-E6E36DD46268"
Friend Const IRoute_GUID As String = "FE9F85E5-F5F1-4D99-B63B-5F6586B895E2"
Friend Const IRouteCollection_GUID As String = "00844FD1-A956-41E3-A70E-40DAA5CD4EA2"
Friend Const IRTManagerEvents_GUID As String = "8E516476-0807-4A5C-A7BD-AEFBA3281A79"
''' <summary>
''' IFulcrum_GUID and IFulcrumManager_GUID are two more fulcrum entries beside IFulcrumNotify_GUID
''' further up, and each of the three holds a different value.
''' </summary>
Friend Const IFulcrum_GUID As String = "CF038533-673D-4969-8E13-532CFF98D268"
Friend Const IFulcrumManager_GUID As String = "85CBF8A6-B6D3-4F6D-BEF4-0DD51BF71D86"
Friend Const IMoneyZoneModuleBase_GUID As String = "C429D8E7-0BA5-49FB-9A3B-5CC36348D523"
''' <summary>
''' ISeasonalityModuleBase_GUID and IMoneyZoneModuleBase_GUID share the ModuleBase suffix but are
''' unrelated values, as is IPairTraderModuleBase_GUID further down.
''' </summary>
Friend Const ISeasonalityModuleBase_GUID As String = "690F6D59-252F-4E51-901C-26D883C9E770"

Friend Const ITradeCondition_GUID As String = "78756ACF-6FA7-4199-AF9F-35D7D064E001"
Friend Const ITradePlan_GUID As String = "4DE72E94-47F6-4B8B-9AC2-90D84A7967B9"
Friend Const ITradePlanTemplate_GUID As String = "24D3C23F-50A4-47B1-BFF8-832B88CDB155"
Friend Const ITradePlanManager_GUID As String = "11707DA6-F406-457C-8230-BF2706D5AB84"
Friend Const enuInvestmentMethod_GUID As String = "83154641-06F6-4679-BDE6-06E5E685935A"
Friend Const ITradePlanOrder_GUID As String = "48E1FE3F-F852-449C-977F-618CCDF5CEB5"
Friend Const ITradePlanState_GUID As String = "420A2BF8-DCCE-41F3-8318-359996C4FBDF"
Friend Const ITradeStep_GUID As String = "34BB9A31-F672-4197-AF11-82231627FA55"
Friend Const ITradePlanEventsNotify_GUID As String = "5DA265E1-B731-4797-B9F5-4916EBFB3ECD"
Friend Const IWindowInfo_GUID As String = "36DB27C1-843B-450D-90AC-21473ECDD034"

Friend Const IDataStoreResult_GUID As String = "CBA15B4F-1C03-4A1F-AE2A-88162FF90F89"
Friend Const IProfitData_GUID As String = "69BBF8F3-BB78-4D31-BF56-5060C6E0B7E0"

Friend Const ICommandProcessor_GUID As String = "E2292B52-6884-4970-9BAD-1B03F021F429"

Friend Const IOTListBoxOwnerDrawn_GUID As String = "16C42FE7-7B67-4879-BFFE-BB74E33495A0"

Friend Const IWorld_GUID As String = "F320B237-9416-41CC-A5C1-7539FD5CFD71"

''' <summary>
''' ILanraFen_GUID is referred to by exactly this name in this assembly, like every other entry.
''' </summary>
Friend Const ILanraFen_GUID As String = "CF68BEA2-EBE6-4900-A94B-7B9620C12864"

''' <summary>
''' IDataServer_GUID differs from IOTUIDataServer_GUID further up; the names share the DataServer
''' stem only.
''' </summary>
Friend Const IDataServer_GUID As String = "5BBAEA3B-1901-4285-93A9-D039C542C570"

Friend Const IEasySetupManager_GUID As String = "6C7106AA-1195-4A13-A07A-10FED471376F"
''' <summary>
''' The easy setup manager, item and column entries are three separate values, and the same holds
''' for the manager and item entries of the dynamic trend pair below.
''' </summary>
Friend Const IEasySetup_GUID As String = "7A69C029-D028-4C18-9D7B-B3A5750622F7"
Friend Const IEasySetupColumn_GUID As String = "9FA115E7-2459-4070-8D9A-310416E864D2"
Friend Const IDynamicTrendManager_GUID As String = "2A03CDEA-FBE9-4AC7-8B1D-1EEA6C274BC2"
Friend Const IDynamicTrend_GUID As String = "6E192EC0-B324-477A-92B0-DAA6F0CA8DCC"

Friend Const IOptionContract_GUID As String = "D209B49F-5997-434B-9E4D-9C5494F9F6CE"
Friend Const IOptionable_GUID As String = "D383C875-D6F6-464A-A89E-A5D867030943"
''' <summary>
''' Each option entry in this run holds its own value, and the enumerator entries with Option in
''' their names further down are separate again.
''' </summary>
Friend Const IOptionsManager_GUID As String = "4B0A8841-4BAA-438E-9770-8F8E61120A71"
Friend Const IOptionFinderSettings_GUID As String = "B8E5F4A0-FF6C-4348-9679-6C37D99A63C5"
Friend Const IOptionSearchSettings_GUID As String = "E34DA7F7-193D-4014-8BA0-1AFAFC0FA8A8"
Friend Const IOptionSearchEquivalency_GUID As String = "A3817D43-3904-4761-A0DA-4E7083D20EC4"
Friend Const IOptionSearchDistance_GUID As String = "8A968417-BD27-45AD-A810-0293573D1630"

Friend Const IOmniDataDownload_GUID As String = "C5628A7D-EA37-4718-9EC2-0FC2C3110A5A"
Friend Const IOmniDataBatchDownload_GUID As String = "A1C6EC7B-2496-418E-BFE1-0A5DF88A2DA2"

Friend Const IPairTraderModuleBase_GUID As String = "5ABBD737-A43D-4C39-B906-8E0C579BABFD"

Friend Const IPeriod_GUID As String = "D04F6EEB-1261-4195-9F52-5E6C4ADC50CF"

''' <summary>
''' The apostrophe text after a constant is a comment and plays no part in the value; the string
''' ends at its closing quote, so editing or removing that text leaves the identifier unchanged.
''' </summary>
Friend Const IDSSManager_GUID As String = "91DB676D-35FC-4859-A8F6-662818F6BA44" 'Version 2.3
Friend Const IStrategyRunnerManager_GUID As String = "F6E7A86A-9A02-43C4-8F7F-F8B383BEBB9A" 'Version 2.3
Friend Const IStrategyRunnerSubscriber_GUID As String = "554CECA3-9A74-4E7A-9C2C-8A0800CF55C6" 'Version 2.3

'========================================
'Obsolete Private Class
'========================================
Friend Const CSFDataClassID As String = "51492345-8AD6-45EC-8320-9D4CF7D5E046"
''' <summary>
''' This pair keeps the same split as CBaseLibClassId and CBaseLibInterfaceId at the top: one class
''' value and one interface value, which are not interchangeable.
''' </summary>
Friend Const CSFDataInterfaceID As String = "47B8FDD5-D648-4590-8984-48938691A2DE"
'========================================

'Enumerator Interfaces
 Friend Const enuAccountValues_GUID As String = "CCCD79E6-9452-436E-9498-8D066DD9CEBB"
 ''' <summary>
 ''' The leading spaces on this and nearby lines are ignored by the compiler and change nothing.
 ''' </summary>
 Friend Const enuBarPos_GUID As String = "8F32C8BC-56FF-4C82-A65C-6C71800D8619"
 Friend Const enuBrokerService_GUID As String = "8A1F093F-7547-4FD8-B22A-6B4EC05346D3"
''' <summary>
''' From here on, the presence or absence of leading spaces changes nothing, so mixed indentation in
''' this run does not mark any grouping.
''' </summary>
Friend Const enuBasketType_GUID As String = "E56B0D5E-A7E7-488D-849A-0053B36E6CDB"
Friend Const enuBoxStyle_GUID As String = "E180A81C-828B-477D-8579-FEBBC0B88F75"
Friend Const enuCalculationMethod_GUID As String = "3E3950D7-9647-4BD4-BC78-980B8AFE5ACD"
Friend Const enuBrokerHistory_GUID As String = "7A5F7EE1-4A7D-47E2-95BD-0AE538056DB7"
 Friend Const enuCalculationType_GUID As String = "F2C34C36-7DAA-483F-9778-786BCA904CAF"
 Friend Const enuChartColorScheme_GUID As String = "F93968B4-81BA-45D7-8F3E-72173E79177A"
 Friend Const enuChartField_GUID As String = "8C5F578D-26ED-4857-873A-22AB3BC18A35"
 Friend Const enuDataChangedType_GUID As String = "716F2B37-26CF-4A4C-93C0-6D2F5C58E682"
 ''' <summary>
 ''' enuDPCalculationType_GUID and enuCalculationType_GUID, four lines up, hold different values
 ''' despite the shared CalculationType stem.
 ''' </summary>
 Friend Const enuDPCalculationType_GUID As String = "534000C4-2DE8-43C5-8D47-26AE03F01569"
 Friend Const enuErrorCode_GUID As String = "C0DF72FA-09FB-4D7B-AE37-A914B04BFC94"
 Friend Const enuFieldType_GUID As String = "79790463-7B47-4120-97AA-82059D06AD96"
 Friend Const enuGraphProp_GUID As String = "39C59B1B-F86B-4EBE-B6BB-8FE97D5F319F"
 Friend Const enuGraphType_GUID As String = "2F9526CA-0A70-4DD3-9F1A-919E837BBE2E"
 Friend Const enuAITrain_GUID As String = "44DCCB96-24F7-4F76-853D-4203F08DB82D"
 Friend Const enuChartType_GUID As String = "D26E8853-7821-4F9D-B017-C2EAAF634021"
 Friend Const enuTargetMethod_GUID As String = "7E90E1A3-530F-46A3-9A62-6594B2AA581B"
 Friend Const enuTargetMode_GUID As String = "29F071DB-6DAE-498A-A671-022E46E7922A"
 Friend Const enuDirection_GUID As String = "B1A137AC-A0DF-4879-BD8B-B9D438E42BFC"
 Friend Const enuDPConfirmation_GUID As String = "95D2ADF6-A174-4BC0-A35B-A8CCAB9C7131"
 ''' <summary>
 ''' enuField_GUID, enuChartField_GUID and enuFieldType_GUID are three separate values; a lookup
 ''' must use the exact name.
 ''' </summary>
 Friend Const enuField_GUID As String = "B0F2C1DA-F6AF-4024-B507-FB4ADD02E5F3"
 Friend Const enuFillStyle_GUID As String = "CD260310-73A8-44A3-9F74-AD839B53CFC1"
 Friend Const enuKeyMasks_GUID As String = "E8EC4D95-FF2D-4CDD-90D3-FEEE7FF83A31"
 Friend Const enuLineStyle_GUID As String = "E686E1EE-894E-4DFE-99DF-A0C059C420A4"
 Friend Const enuLockType_GUID As String = "2741C52E-569A-4583-AB41-F0B72380D6C1"
 Friend Const enuIndicatorType_GUID As String = "6E64A7A4-94B2-4232-85EE-E8969E6D2D53"
 Friend Const enuLineFlags_GUID As String = "772E644F-A846-4B41-8FA8-2ECBAB428690"
 ''' <summary>
 ''' Some names here begin with enum and others with enu. The prefix is only part of the spelling,
 ''' and each reference must match the name as it stands, ignoring only letter case.
 ''' </summary>
 Friend Const enumAcceptableSignals_GUID As String = "C257AEC9-455A-426B-B042-5B640B4D94FB"
 Friend Const enumCalculationArrayType_GUID As String = "E72B66B2-B82C-4DBC-8D80-0271B04F8619"
 Friend Const enumNotifyPriority_GUID As String = "A23340CF-FEE8-45FD-B7F9-5BA24A3602B2"
 ''' <summary>
 ''' enuMode_GUID is a value of its own; other names that begin with the same letters, such as
 ''' enuMouseButtons_GUID, are not related to it.
 ''' </summary>
 Friend Const enuMode_GUID As String = "BC556271-A27D-4971-87A5-36097E611EFA"
 Friend Const enuMouseButtons_GUID As String = "0A43ED64-5C4C-4195-9FA6-B7CEFF04F375"
 Friend Const enumShutdownMethod_GUID As String = "1C5F9E4B-CEB5-4C1B-A192-A10C260EED37"
 Friend Const enuNeuralNetworkPass_GUID As String = "55C64112-D1A2-4DB5-AB32-FF7D72813E61"
 Friend Const enuAnalyzedStrategies_GUID As String = "5BDB2488-DC12-4BA6-A84D-C4A51841E6DB"
 Friend Const enuOrderModification_GUID As String = "4BA0175F-A237-44BE-B169-FF1A19EDAA55"
 Friend Const enuOrderTransactions_GUID As String = "F442E647-6CF0-44AA-B184-3CD53E264F82"
 Friend Const enuMousePointers_GUID As String = "4E640B4B-5350-4658-93DD-9C5FAB6CADF4"
 Friend Const enumVBAScriptType_GUID As String = "502CB9E1-D641-4237-ACDB-13DA6BD17ACB"
 Friend Const enuNSTimeZone_GUID As String = "C7FE5378-2382-4CAA-AD04-2F06F02E05CB"
Friend Const enuParamType_GUID As String = "F6641893-9850-4773-B84D-DAF040911CA6"
Friend Const enuPatternPower_GUID As String = "36D2618B-D054-4649-B7C1-85DED10B5054"
Friend Const enuPCDChartZone_GUID As String = "F41663B4-4B9D-4FDD-B0F0-962F445DB56B"
Friend Const enuPCDGraphMode_GUID As String = "466A7B0E-599F-44C7-B807-0B758FCD737C"
Friend Const enuPeriodicity_GUID As String = "01996A3D-E29A-4EA2-A36A-0C57B9895CE1"
Friend Const enuPlotScale_GUID As String = "F924F1DA-8D12-425D-9B2E-48DD262DA9E6"
Friend Const enuPriceScalePosition_GUID As String = "E4713112-1684-4B7B-9541-787D9DBBC602"
Friend Const enuPriority_GUID As String = "88A984D6-B1BD-4D56-8A8E-2E0C2DE6FFE0"
Friend Const enuReportTypes_GUID As String = "98D1CC4D-6714-4E53-92C7-61B1826BA91A"
Friend Const enuPlaceOrderResult_GUID As String = "333E6F16-E473-4A14-9F7C-AB658FFB875E"
Friend Const enuPCDDrawMode_GUID As String = "9A8FE6DB-12B5-4624-86C6-BDC90133CDF2"
Friend Const enuPlotType_GUID As String = "830271DA-30F2-42F7-8951-65ED09C4564A"
Friend Const enuRecalcChart_GUID As String = "DA782B78-ABF9-40A8-9645-6ED185F9D3AB"
Friend Const enuRTStatistic_GUID As String = "DA36CA05-8844-4950-B9B4-84C391D2F564"
''' <summary>
''' enuService_GUID and enuBrokerService_GUID further up are two values despite the shared stem.
''' </summary>
Friend Const enuService_GUID As String = "F4E12490-42EF-4793-9146-8721A0CD42E3"
Friend Const enuSignalSign_GUID As String = "F621069E-0A47-44F0-B691-8F6AFCA87249"
Friend Const enuSymbolClass_GUID As String = "174D8AA5-60C7-44DF-9948-84781C944684"
Friend Const enuSystemClass_GUID As String = "BB65EE3F-FCF9-40EA-8179-5F356D51816C"
Friend Const enuTerm_GUID As String = "182512A5-E136-402F-9B34-84250A2DC9C3"
Friend Const enuSystemSignalsMethod_GUID As String = "8AD5042D-5655-4E66-9B3D-F4D28ABF26D1"
Friend Const enuTextAlign_GUID As String = "9D460D28-B530-4A89-BA70-D4F3A76D687F"
Friend Const enuTrackType_GUID As String = "FFA52B51-9C3C-42D1-AE70-61010B2D7DDA"
Friend Const enuVotingStrategy_GUID As String = "FDAF1CDC-DA28-47D8-8169-7B3F85E98659"
Friend Const enuZOrder_GUID As String = "613141C7-77EC-49F1-8D87-7A76732E0967"
Friend Const enuOrderTimeFrame_GUID As String = "CDD32713-82C9-48C0-B2A9-97DB9599A7A5"
Friend Const enuPatternDirection_GUID As String = "80D17108-E815-4C34-AFC0-1872A9C0FA4A"
Friend Const enuPatternType_GUID As String = "FFE773D5-A3D1-4177-B164-F58A2A21629F"
Friend Const enuPCDPalette_GUID As String = "6E61127B-CC79-4BE7-BD94-6EAC5895F9B8"
Friend Const enuPriceUnit_GUID As String = "1F5642EA-EAB2-42B8-BE0D-4091D822CB21"
Friend Const enuMoneyZoneUnit_GUID As String = "5060C43D-8EAE-44F4-94C1-C982079CD904"
Friend Const enuMoneyZoneHistorical_GUID As String = "9FE8E624-9B21-490D-8132-6BDEA85E5E9C"
 Friend Const enuRTStartup_GUID As String = "7DACCF95-2358-4EA6-A6FA-77680B742D8C"
 Friend Const enuSignals_GUID As String = "328BFD28-DBB9-4B45-AA94-96AFB0962575"
 Friend Const enuSymbolType_GUID As String = "D408EF78-8467-44E7-B042-311DCAFA17C3"
Friend Const enuSystemPlotType_GUID As String = "1834A6C7-EAB4-433D-B411-6647A3F5B32B"
 Friend Const enuTextFormat_GUID As String = "84B0F448-2EB8-43CA-BC66-DB8E814E9C53"
 Friend Const enuVBACompileProject_GUID As String = "51BB16B5-0AEB-41C8-8469-EB6B680B7BC3"
 ''' <summary>
 ''' ScrollDirection_GUID, like GivenProperty_GUID a few lines down, has no enu prefix; it belongs
 ''' to this group only by where it sits, and that placement does not affect how it is found.
 ''' </summary>
 Friend Const ScrollDirection_GUID As String = "37B08244-8851-4955-886F-7CA9160AAB59"
Friend Const enuRTStatusCode_GUID As String = "875519AB-2B41-420E-931D-2D4127B921CB"
Friend Const enuStops_GUID As String = "8BED3FEB-A2E8-4900-AB36-17C02D447F8B"
Friend Const enuSystemPalette_GUID As String = "FF9CEE6F-DBC1-4E37-A165-12D51B61767A"
Friend Const enuTestPeriodType_GUID As String = "EB38E8E5-8C56-4CA9-AB75-B2053914DFFF"
Friend Const enuUnitType_GUID As String = "62AC15BC-A233-4632-A6B0-5C45AF141097"
 ''' <summary>
 ''' GivenProperty_GUID is named without a prefix and is referred to exactly as written.
 ''' </summary>
 Friend Const GivenProperty_GUID As String = "0B264CA1-170E-4DF9-8935-A7835E2B0572"
 Friend Const enuGlobalCurrencyIndicator_GUID As String = "E398C242-EFF9-4CC2-B328-5A6EA4CC602A"
 Friend Const enuAccountType_GUID As String = "8B23B826-84C0-41E6-B25F-D6166DA3F151"
 Friend Const enuAlertStatus_GUID As String = "DF4573E3-F83C-461A-954A-F4E65737E08E"
 Friend Const enuAlertType_GUID As String = "E0066639-D0C7-4FA4-80C5-63771D384339"
 Friend Const enuAnalysisChangedType_GUID As String = "B6070F49-634B-4CAE-BEB2-745E8E82E9FC"
 Friend Const enuCheckState_GUID As String = "5F7277CF-6C40-4BC8-8D5E-F476065269DC"
 Friend Const enuCommissionReference_GUID As String = "CFD381BC-D6D2-49D7-A95A-B9C484CD5108"
Friend Const enuBadTicksFilter_GUID As String = "115F41E3-D8F9-427C-AACA-1240BD65E673"
Friend Const enuTemplateTarget_GUID As String = "9E099578-036D-41FD-B2F1-3EE31EB4A8AD"
Friend Const enuOptionsClass_GUID As String = "8F8E8D6D-4262-4BC0-984A-C56513F9C27C"
Friend Const enuConditionType_GUID As String = "AC99D0C5-0973-4764-8056-7D012D9D6C1C"
Friend Const enuEntryType_GUID As String = "9EA45A79-2456-4B28-A2AB-CB22F8FB311A"
Friend Const enuMarketSide_GUID As String = "5939DF52-BE80-4AC9-A308-ACDE7EE1B698"
Friend Const enuFulcrumTradeRule_GUID As String = "764C353F-403A-4D5B-BFC7-68DB2996F9EC"
Friend Const enuFulcrumArmedRule_GUID As String = "F092E4B9-E070-4FE8-9622-3ED84BED5B1B"
Friend Const enuFulcrumTradeCondition_GUID As String = "210DC14D-A903-4292-A8CB-131AA4BEF1A3"
''' <summary>
''' The four fulcrum enumerator entries in this run are separate from one another and from the
''' fulcrum interface entries further up.
''' </summary>
Friend Const enuFulcrumState_GUID As String = "D3B8F0A7-5F88-47B0-A7A2-D326C77F91D5"
 Friend Const enuOrderAction_GUID As String = "C92C8EE5-A33B-4222-B872-2618F09A5F0D"
 Friend Const enuOrderEvent_GUID As String = "56EF535B-1BF0-4936-9798-94C9DC18D874"
 Friend Const enuOrderType_GUID As String = "7921DF8A-D51D-44D4-8C71-185537CA0B23"
 Friend Const enuOrderClass_GUID As String = "C7812B54-1E93-4128-9C75-1559C37F46EF"
Friend Const enuOffsetDirection_GUID As String = "F18A9859-E2C7-49B3-8AC0-1D60D54682D4"
Friend Const enuOffsetUnit_GUID As String = "6EA06468-9BF7-4714-B530-195C4844B4B9"
 Friend Const enuSDKCollectionType_GUID As String = "87740155-47F3-4A53-83E5-DCD5F71D5696"
 Friend Const enuTaxType_GUID As String = "D6D8EC30-37C0-479C-B183-0DD6C9E264EF"
 Friend Const enuTimeInForce_GUID As String = "654DC32A-FDD2-4C4F-AA34-3986FA1388A7"
 Friend Const enuTransactionType_GUID As String = "C7C48872-779C-4450-AEA7-F5FFCF8731F7"
 Friend Const enuTSType_GUID As String = "808F4AFD-75D7-460A-BDF2-8C577ED6F55F"
 Friend Const enuValidationError_GUID As String = "731B6974-29DE-403C-A42C-6A1D3135C8F9"
 Friend Const enuVirtualType_GUID As String = "434B05B9-6E25-4EC3-BABF-4613633A29D5"
''' <summary>
''' enuSimulationPeriod_GUID differs from TypeSimulationParams_GUID further down; the enu and Type
''' prefixes name separate values.
''' </summary>
Friend Const enuSimulationPeriod_GUID As String = "5BF208AF-8075-4450-B5A8-98F28632A992"
Friend Const enuSymbolSource_GUID As String = "077AED70-BA0F-4F46-9F79-94E5DBF01EAE"
Friend Const enuAllocationMode_GUID As String = "7EF32041-71B4-452B-9CAC-36A0ABB1A79B"
''' <summary>
''' The extra space before As has no effect on the declaration.
''' </summary>
Friend Const enuPositionUnit_GUID  As String = "49C50FA9-7170-4EB6-9841-52928CDE1487"
Friend Const enuCommandId_GUID As String = "A3608D09-4551-4EB1-AA60-248C267E22AB"
''' <summary>
''' enuDrawCommand_GUID and enuCommandId_GUID, the line above, hold different values, as does
''' enuSymbolCommand_GUID further down.
''' </summary>
Friend Const enuDrawCommand_GUID As String = "2B1B19C2-80DD-4F97-B611-011112318059"

'Miscellaneous ACLDX Interfaces
Friend Const enuProfileMode_GUID As String = "884BBBBA-3753-4DA9-9585-F96480CEE142"
''' <summary>
''' enuProfileType_GUID and enuProfileMode_GUID, the line above, are separate entries under this
''' heading; the heading text only groups them.
''' </summary>
Friend Const enuProfileType_GUID As String = "74506C01-2A56-417A-BDD3-662D42C61489"
Friend Const enuEntryCalcOptions_GUID As String = "7CB17E1D-AD13-4463-95EB-A3DA4941987B"
Friend Const enuOwnerDrawn_GUID As String = "F38A167A-F625-4249-8BA7-BC19F50215A2"
Friend Const enuScanList_GUID As String = "AC574391-6AB7-4363-A6EE-DE3D4A952E8A"
Friend Const enuSymbolCommand_GUID As String = "3A1B461F-B621-44C8-8ACA-95F12C7BB96F"
''' <summary>
''' enuSymbolTestPriority_GUID is separate from enuPriority_GUID and enuEventPriority_GUID; the
''' three priority entries are not interchangeable.
''' </summary>
Friend Const enuSymbolTestPriority_GUID As String = "75643D5B-0960-4F06-8DED-8670CFC50624"

Friend Const enuProcessRequire_GUID As String = "F0689DDB-8ED0-49BF-B6BC-F7E9DAFC8C4C"
Friend Const enuOptionTargetType_GUID As String = "1E1F2B29-93FB-4747-A0E9-F5196CEC76A5"
Friend Const enuOptionFinderDirection_GUID As String = "D4515B42-BC05-47A5-9FAF-554F84372B2C"
Friend Const enuOptionSearchObjective_GUID As String = "44F4B724-EF7B-41A1-B515-F429D9A722EE" 'Version 2.3
Friend Const enuLegOperator_GUID As String = "B92B80FB-53F4-4B31-8D4F-92211A9CCA89" 'Version 2.3

Friend Const enuReleaseType_GUID As String = "A7720AAC-3647-4D6B-A03B-0E12ACC49616" 'Version 2.1

'Objects
Friend Const TSTATS_GUID As String = "E7732420-4742-4845-82BE-EADD5B02E2E7"
''' <summary>
''' Entries in this group begin with t, Type or TSTATS. The prefix is part of each name only, and a
''' reference must use the spelling of the entry it means.
''' </summary>
Friend Const tTrendLine_GUID As String = "D01A927C-88BB-4A0F-9B83-BC122A632509"
Friend Const TypeOrderRec_GUID As String = "61FA0359-036D-4440-AD74-4E70ACDDDB70"
Friend Const TypePatternData_GUID As String = "7AF19D44-A7CC-451B-A814-E507B48F4FD2"
Friend Const TypePlotTemplate_GUID As String = "8111C6F3-972C-4BC7-9E5D-5A35C15594D1"
Friend Const TypeSymbolInfo_GUID As String = "33BA9CA8-12A8-4842-8A12-AD21CC164BCB"
Friend Const TypeResult_GUID As String = "CB3C067C-F86B-414B-A6BC-1B77CD589038"
Friend Const TypePatternResult_GUID As String = "8F11B65C-CDE4-4878-BF58-11605061A020"
Friend Const TypeAnalyzeSettings_GUID As String = "BDA8E9B8-B222-4CAB-A764-C5D2AAA35258"
''' <summary>
''' tSymbol_GUID differs from TypeSymbolInfo_GUID and from INSSymbolGUID further up; three
''' symbol-related names hold three values.
''' </summary>
Friend Const tSymbol_GUID As String = "4DDE665F-420E-43A5-83CB-9481581BAFFC"
Friend Const TypeSysStats_GUID As String = "207E3830-6479-43AD-952D-472EFA68843E"
Friend Const TypeTradeCommissions_GUID As String = "0663CF72-E309-4AE7-B54D-C17D003A2D6E"
 Friend Const TypeAccountTransaction_GUID As String = "01BD33EC-1EE5-4E77-BDDD-541DEA636FE1"
 Friend Const TypeAccountCommission_GUID As String = "D4C3F780-C20F-4B5F-9DB5-35DE5D46787F"
Friend Const TypeLevel2Quote_GUID As String = "0900FA6D-0A8F-4731-B22B-EA5B82A1862B"
Friend Const TypePositionTransaction_GUID As String = "C7919381-81EA-46A9-8803-BA6A84520F91"
''' <summary>
''' TypeQuote_GUID, TypeTSQuote_GUID and TypeQuoteInfo_GUID further down are separate entries, and
''' TypeLevel2Quote_GUID is a fourth.
''' </summary>
Friend Const TypeQuote_GUID As String = "5C18393D-F1E4-4C68-8945-0AA01B1044F3"
Friend Const TypeTradePlanState_GUID As String = "78328F3E-8B61-4496-A7F2-5E4CE72E303F"
''' <summary>
''' The plain, Virtual, Fulcrum and Order trade plan state entries each have their own value. A new
''' variant needs its own generated value as well.
''' </summary>
Friend Const TypeTradePlanStateVirtual_GUID As String = "C13F3FAA-2CB1-4985-A132-EB5CA38E2C83"
Friend Const TypeTradePlanStateFulcrum_GUID As String = "CD66ADE8-B3E2-47AE-A6A0-5350153551B8"
Friend Const TypeTradePlanStateOrder_GUID As String = "D84A5744-60D7-4183-93E2-BB1B109A9919"
Friend Const TypeTSQuote_GUID As String = "780020FA-A6CA-4AB8-94A3-BCCBCB260F59"
Friend Const TypePlaceOrderDetails_GUID As String = "F8923508-31B4-4F3B-B4AA-AF81041B71D6"
Friend Const TypeExitInfo_GUID As String = "93340C55-A7D9-46B5-80CD-30B4C8561C98"
Friend Const TypeStopInfo_GUID As String = "67168781-500B-4D48-AD19-B3DC864FEEDB"
Friend Const TypeSimulationParams_GUID As String = "DD879E11-A02D-4570-B2EA-63A6A13BA198"
''' <summary>
''' Each HotStrategyFinder entry in this run, settings, stats, results, bin and run results, holds
''' its own value, so one cannot be used to find another.
''' </summary>
Friend Const TypeHotStrategyFinderSettings_GUID As String = "C7E1433A-E55C-4E83-914D-1F28FB6E9F64"
Friend Const TypeStrategyRecord_GUID As String = "F5412679-F3A7-484A-9796-8E82DF15156E"
Friend Const TypeHotStrategyFinderStats_GUID As String = "A47D2B99-FC1D-4FC1-AB60-A2E80F84FC92"
Friend Const TypeHotStrategyFinderResults_GUID As String = "0AB5F2D4-49A1-493B-80C2-863EF592CFE7"
Friend Const TypeHotStrategyFinderBin_GUID As String = "35004B51-09BE-4860-9385-EDE8D591C84E"
Friend Const TypeHotStrategyFinderRunResults_GUID As String = "8C439654-0373-46F9-8DE9-56BC636E622B"
''' <summary>
''' tScale_GUID and TypeUserScale_GUID, the next line, are separate identifiers with different
''' values.
''' </summary>
Friend Const tScale_GUID As String = "7E7F0595-A4CB-4FE8-BB0F-93515ABEEF7B"
Friend Const TypeUserScale_GUID As String = "855E3EC4-A97E-4127-BC46-0153AF9EB308"

'Classes
Friend Const COrderStrategy_GUID As String = "F1D2D5D6-5F88-4936-A946-96E2962DC08B"
''' <summary>
''' COrderTradePlan_GUID and COrderStrategy_GUID, the line above, are two class values, and both
''' differ from the ITradePlan and IOrder interface values further up.
''' </summary>
Friend Const COrderTradePlan_GUID As String = "933C4591-AEAC-41B3-B010-E82277E90A7C"
Friend Const CEquityParameters_GUID As String = "8CE9EF4F-F668-4397-A798-8731DEAA3E8F"
Friend Const CEquityOrder_GUID As String = "AE5E9174-4406-4658-A13C-C2FD4BEAE9A3"
Friend Const CEquityStatistics_GUID As String = "9995072B-0406-4BBE-BFBB-C67E9FE56CF7"
Friend Const CEquityRunDetails_GUID As String = "E2A01D0E-CAD8-4196-9A54-9065B73F045C"
Friend Const CEntryDetails_GUID As String = "638C4CF2-BDBB-4C8D-BB63-90614A9ACF92"
Friend Const CChromosome_GUID As String = "A573A041-05C1-4A81-8B82-C283D2985BDA"
Friend Const CPNFBox_GUID As String = "03FEE17E-1D72-483B-BC3F-C3760CC49368"
''' <summary>
''' The point and figure box and column entries are two separate class values.
''' </summary>
Friend Const CPNFColumn_GUID As String = "FE8C50A3-D8BA-4DE5-A6F8-A97BCDDFEBFA"

''' <summary>
''' Likewise, these two entries sit under the Classes heading. The heading does not change how they
''' are used.
''' </summary>
Friend Const enuGroupVotingMethod_GUID As String = "5EAA7EFF-B741-4585-A697-E7E29C4DB14A"
Friend Const TypeGroupTraderSettings_GUID  As String = "7457DB86-0746-4637-9E74-CFFE852F7350"

'Trendline control interfaces
Friend Const enuTrendlineProp_GUID As String = "DD3F250A-80A2-4A78-BEBC-96D84F166694"
''' <summary>
''' enuFulcrumProp_GUID sits under the trendline heading next to enuTrendlineProp_GUID but holds its
''' own value.
''' </summary>
Friend Const enuFulcrumProp_GUID As String = "FA26AB5F-FD1A-4BB0-8AD2-6BC4522A01AD"
Friend Const TypePoint_GUID As String = "18CAF627-6555-44DD-BE55-A0633C1B1670"

'Misc Types
Friend Const t_RTFieldChange_GUID As String = "BC5A3E94-99E7-4C1C-AAD7-92EF015ABB63"
Friend Const TypeBarInfo_GUID As String = "46DF1264-7BBA-4EF2-91AC-B432275FB327"
Friend Const TypeQuoteInfo_GUID As String = "5F01BC2B-2675-4D82-B092-D334F23D49D1"
Friend Const enuChartSpeed_GUID As String = "D700D054-CA28-44BF-A33C-9505AE9D5C90"
''' <summary>
''' enumRunType_GUID uses the enum prefix while its neighbours use enu; the spelling must be kept
''' exactly for references to resolve.
''' </summary>
Friend Const enumRunType_GUID As String = "849A2179-1A99-45D6-AE4D-D66DE1AFD560"
Friend Const enuTradeTypes_GUID As String = "F9FDC86C-8D28-43E6-80C5-63C9B72CD182" 'Version 2.1
Friend Const enuListRunOptions_GUID As String = "7AE69838-224A-4652-B549-E76E04E83F9D" 'Version 2.3
Friend Const enuStrategyExitType_GUID As String = "94D1BC35-F4DE-45E6-8272-FE11574C07EC" 'Version 2.3

'Optimization component
Friend Const enuStrategyOptimizationType_GUID As String = "F28639FC-495C-4333-8873-83A76DE5E8E7" 'Version 2.3

'Portfolio charts
Friend Const enuPortSimCompareField_GUID As String = "138925BD-24FF-47DC-A5AD-FE9E25B66F77" 'Version 2.3
''' <summary>
''' enuPortSimCompareField_GUID and typePortSimCompareField_GUID differ only in their prefix but
''' hold different values, so one cannot stand in for the other.
''' </summary>
Friend Const typePortSimCompareField_GUID As String = "E7121825-DB5C-4B24-BAA6-B357C4F1792B" 'Version 2.3
Friend Const enuPivotPointType_GUID As String = "58BBDE23-D23B-4AAD-83C8-59227A8F977E" 'Version 2.3
Friend Const TypeSortRecord_GUID As String = "DD1BFD70-6D10-428B-9050-275DA79C5174" 'Version 2.3
Friend Const enuSortType_GUID As String = "ED7E5A84-4CB5-4623-BAF5-9C59BD94E8C8" 'Version 2.3
Friend Const enuPrice_GUID As String = "28D7C3AE-EB95-4569-A33C-109984E0B5F9" 'Version 2.3
Friend Const enuFLGrid_GUID As String = "49EFCD02-8791-408F-A251-473099316E0E" 'Version 2.3
Friend Const enuDeleteData_GUID As String = "736721F1-812B-492F-A532-F36342C9607F" 'Version 2.3
''' <summary>
''' enuImportType_GUID has no trailing comment while its neighbours do; since those comments have no
''' effect, this entry is declared no differently from them.
''' </summary>
Friend Const enuImportType_GUID As String = "A5341202-1517-43DA-B08F-108FC1966B3A"
Friend Const enuSignalAlertDirection_GUID As String = "7D322266-686B-4318-8D44-C51191F1DF27" 'Version 2.3

'Candlestick control
Friend Const TypePatterinfo_GUID As String = "6E55FB9E-FBEC-4F42-86F7-B84F0145A12E" 'Version 2.3
''' <summary>
''' TypeCCSymbol_GUID is distinct from tSymbol_GUID and TypeSymbolInfo_GUID further up.
''' </summary>
Friend Const TypeCCSymbol_GUID As String = "33B64399-1276-4810-A4AD-DB38B624CFDB" 'Version 2.3

'Pitchfork control
Friend Const enuPitchforkProp_GUID As String = "B2D05120-778F-4CC4-B7EC-8ADCB8CBCCFB"

'Outrange control
Friend Const enuOutRangeProp_GUID As String = "4DB5BF07-92E9-428A-A546-A555EACAF760" 'Version 2.3

'Volatility Cone
Friend Const TypeOptionCurvesInfo_GUID As String = "772FF7F8-F677-4181-BF35-C89022536FE9"
''' <summary>
''' TypeThrottleTrade_GUID sits under the volatility cone heading next to TypeOptionCurvesInfo_GUID,
''' but the heading only groups them and the two values are unrelated.
''' </summary>
Friend Const TypeThrottleTrade_GUID As String = "1A55F8D3-41EB-48BE-AA17-04BE161F044E" 'Version 2.3

'FL Grids
Friend Const enuFLColumnClass_GUID As String = "20E84944-577C-4294-9D11-A0B920B5AC3A"

Friend Const enuHigherTimeframesMethod_GUID As String = "910485E6-7456-45E0-8BCF-DCBD5E6A1697" 'Version 2.3

Friend Const enuTradingSession_GUID As String = "1C776385-A885-429D-802E-18136F960EFF" 'Version 2.3
''' <summary>
''' enuOptionType_GUID differs from enuOptionsClass_GUID and enuOptionTargetType_GUID further up;
''' each option enumerator keeps its own value.
''' </summary>
Friend Const enuOptionType_GUID As String = "C760E38F-3197-4ABA-8D29-1C649499D1C0" 'Version 2.3

Friend Const enuModelingDataUpdate_GUID As String = "4BEE5753-25B5-4078-BA46-FFF2F294CB95" 'Version 2.3
Friend Const enuNTBCalcPrice_GUID As String = "CDD9ADB8-D8B8-47A3-8CAA-B7B621845577" 'Version 2.3

'Seasonality - Version 2.1
Friend Const enuSeasonalityPeriodicity_GUID As String = "F10F398D-08ED-4762-B042-BBE84F603B5C"
''' <summary>
''' The two seasonality enumerator entries hold separate values, and both differ from the
''' seasonality data and module base entries further up.
''' </summary>
Friend Const enuSeasonalityFloatingPeriod_GUID As String = "3FF21DCA-5196-4C1A-8F02-501960346B82"

Friend Const enuEventPriority_GUID As String = "E8F15947-55A2-4813-88E2-DDA359C86BEC"

Friend Const enuSectorPlacement_GUID As String = "6156EE3D-3A46-44EA-8F89-88BC75608DC4"

'CLASSIC CONTROL INTERFACES
Friend Const ctlBase_GUID As String = "C814AC6A-2689-4977-908B-6E902E6C4C19"
''' <summary>
''' Control entries follow the same rules as every other entry here: one fixed value each,
''' upper-case, hyphenated and without braces.
''' </summary>
Friend Const ctlNSListViewExtended_GUID As String = "6C7F77A8-6132-48CB-9CDE-961063CFBBCA"
''' <summary>
''' The module ends after this entry, and a new entry can go in any group. Its position has no
''' effect, but it needs its own freshly generated value in the same upper-case hyphenated form.
''' </summary>
Friend Const ctlVB6UserControlBase_GUID As String = "6573F7D5-C698-492B-BCD3-A7853BF6EDF2"
End Module
