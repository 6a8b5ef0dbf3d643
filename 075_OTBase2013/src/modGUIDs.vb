''' <summary>
''' Holds a flat table of GUID strings as Friend constants, so code anywhere in this assembly can
''' refer to an identity by name instead of repeating the literal. Nothing here runs. Every member
''' is a compile-time String constant in the hyphenated form without braces, and the compiler copies
''' its text into each place that uses it. No constant depends on another, so there is no shared
''' state and no call order to keep. The rules a maintainer must keep are that each value stays a
''' well-formed GUID and that no two names carry the same value.
''' </summary>
Module modGUIDs


''' <summary>
''' This name uses upper case with an underscore, unlike its neighbours. Because it is a constant
''' expression, it may be passed as an attribute argument, for example to a GuidAttribute applied
''' with the Assembly target, where a variable or computed string would not compile.
''' </summary>
Friend Const ASSEMBLY_GUID As String = "60425160-58B0-4A79-A603-E3191C749FD7"
''' <summary>
''' These two adjacent constants form a class-id and interface-id pair under one base name. The two
''' values differ, and must stay different, so that a class identity and an interface identity never
''' collide. The shape matches the classId, interfaceId argument order that the VB ComClassAttribute
''' constructor takes.
''' </summary>
Friend Const CBaseLibClassId As String = "303EC36D-4C19-4B87-A547-DECE5B352017"
Friend Const CBaseLibInterfaceId As String = "4B6A4E5B-B85A-4812-8DE9-A6EC3A7202D2"
''' <summary>
''' From here to the start of the generated block, names end in GUID with no underscore; later
''' entries use the _GUID suffix instead. The compiler does not check that the text is a valid GUID,
''' so a mistyped digit or misplaced hyphen surfaces only at run time when something parses it, for
''' example New Guid(value), which then throws a FormatException.
''' </summary>
Friend Const INSVotingSignalsGUID As String = "5E52C15C-7ECD-43BA-9E7F-D8702A0E2E83"
Friend Const INSVoteLineGUID As String = "983BEF3B-AD17-4747-A6AC-CD5F864F2CC1"
Friend Const INSIndicatorGUID As String = "55254C70-3A85-4190-947C-1677F2BF49DB"
Friend Const INSStopInfoGUID As String = "68B22EFA-B541-4832-8B9B-28435240205F"
Friend Const INSStrategyBlockGUID As String = "D79CF277-A9D1-4724-AF5F-4D186B312CFF"
Friend Const INSMeasureGUID As String = "46D3B38B-BD7D-46AD-9CB8-4CA2F30154CB"
''' <summary>
''' The prefixes in this section, INS and IOT among them, are used here as they stand. Each suffixed
''' name has a different value, so swapping two values would silently change which identity each
''' name stands for, without any compile error.
''' </summary>
Friend Const IOTSystemGUID As String = "041B4E86-1351-49EF-BA5F-3641C8770D07"
Friend Const INSStopsGUID As String = "3D1A346F-090D-45F7-8D3E-351FC0312570"
Friend Const INSSDKTestingGUID As String = "6F1B9B5C-E509-4BEB-916A-1AA454139C61"
Friend Const INSAnalyzeNotifyGUID As String = "C1C8B001-9D81-4E0F-B517-7F1A4C3B0EF2"
Friend Const INSDataNotifyGUID As String = "7287B960-6514-4B55-9004-35AECB445E08"
Friend Const INSCalculationsGUID As String = "907AB1BA-BB03-4306-A9D8-D435C1D6AF8E"
Friend Const INSMouseGUID As String = "EC199846-263D-47C9-AC1F-925A67DD0146"
Friend Const INSMouseCBGUID As String = "362A93B9-8F58-4C3E-9E1C-67E5D47CC52A"
Friend Const INSMouseFormGUID As String = "4BC3182E-069C-4173-9F37-F64E07266EAF"
''' <summary>
''' VB identifiers are case-insensitive, so a new constant whose name differs from an existing one
''' only by letter case is a duplicate declaration and will not compile. Check the whole module
''' before adding a name like one already here.
''' </summary>
Friend Const INSLoadSaveGUID As String = "EC8F5402-0E98-4F58-A0D4-637ACA8C9D9C"
Friend Const IOTTestingGUID As String = "50DF630A-2E1A-47F0-8CA6-4BA633573332"
Friend Const IOTVBAScriptNotifyGUID As String = "7BE77781-E74A-48B8-9D81-86803183CC86"
Friend Const IOTWalkForwardGUID As String = "F913B9A3-2A99-4DBE-B052-EFD92484AA36"
Friend Const INSBrokerCommGUID As String = "8634BC08-9964-4567-8C40-8D600DA979B2"
Friend Const IOTDPMgrGUID As String = "78141314-29F3-41A1-944A-F9A99DB116F1"
Friend Const INSSymbolGUID As String = "37E97C64-6ACD-4FA6-9A85-AC04C7F137F2"
Friend Const IOTCotGUID As String = "BFB02C5B-AA0D-414C-AF96-0FE3FA33ABA2"
Friend Const IOTCOTCommodityDataGUID As String = "129A1A61-738F-49F2-A255-7F50A6194BAF"
Friend Const IOTSeasonalityDataGUID As String = "FB031F1A-E27B-4A7D-A975-5F54CF729178"
''' <summary>
''' A new entry here needs a freshly generated value, not one copied from a neighbour and edited by
''' a digit. A GUID only serves as an identity if it is unique, and the compiler will not warn about
''' two constants holding the same text.
''' </summary>
Friend Const INSDPGUID As String = "2010DC30-A1DA-40EA-9B54-633A6D3DB445"
Friend Const INSDisplaySettingsGUID As String = "D36942C7-084A-4851-9934-3E643C3D7614"
Friend Const INSPlottableGUID As String = "1B6C1CE6-7A21-4575-B724-16EC2F96349D"
Friend Const INSPlottableSettingsGUID As String = "41FE5B83-7F56-4810-88CD-5B91690D071C"
Friend Const INSINIGUID As String = "EDD0E51E-2A35-4DE9-B0AC-67CF614C1282"
Friend Const INSIndicatorLibGUID As String = "F082B3FF-61A6-44C6-A427-A472B510281B"
Friend Const IOTRTDataGUID As String = "325EBF46-EFEB-4C78-9B3D-3FA9C0324507"
Friend Const IOTDataNotifyGUID As String = "CD9E72E9-D521-4392-B384-75419602C23E"
Friend Const IOTDataNotifyTicksGUID As String = "505A4586-8C17-48F3-AD41-900F65087386"
Friend Const IOTDPGUID As String = "09D4813A-C4B8-45FE-ACD4-25B5D1C67278"
Friend Const INSTradePeriodPCGUID As String = "3001F19D-8FB2-49D1-A5CD-89EDDEC761A6"
''' <summary>
''' The order of declarations carries no meaning: each constant is read by name only, and nothing
''' iterates over the module. New entries can therefore go anywhere in their section without
''' affecting existing users.
''' </summary>
Friend Const IOTGraphGUID As String = "02CBBF7E-237E-44C6-9767-47A6B361C9F2"
Friend Const IOTGraphManagerGUID As String = "C1237D47-98D9-4E26-96F2-2646A8A9AD0C"
Friend Const IOTCollectionGUID As String = "DCAF34AD-DDB8-4234-92E9-5FCF12B7E8B0"
Friend Const IOTPictureGUID As String = "505D3607-8364-4715-B637-8005E701EC9B"
Friend Const IOTSystemPlotGUID As String = "AF9C1314-3C8B-439D-8679-6C550230C34E"
Friend Const IOTSystemPlotExGUID As String = "314EAF40-9D62-4D69-B1D4-54E2605434E9"
Friend Const IOTSignalsGUID As String = "C7BCFB19-A030-4632-88CF-B092BE972015"
Friend Const IOTSignalsExGUID As String = "A15E02CC-9089-4BD4-8CE2-AB156888A850"
Friend Const IOTDownloadGUID As String = "D27134F6-976D-460A-961E-7DD041F62E8A"
Friend Const IOTProcessGUID As String = "3B144968-0E88-4552-ADCB-7C67545A0639"
Friend Const IOTProcessStatusGUID As String = "03F736D3-0160-4A55-B087-001239D7BB7B"
Friend Const IOTProcessV2GUID As String = "98B25688-DB24-4714-AD35-8CBC84A4F3D2"
''' <summary>
''' Names with V2 or Ex endings sit beside their unsuffixed counterparts with separate values. The
''' two are independent identities, so changing one leaves the other untouched.
''' </summary>
Friend Const IOTRealTimeV2GUID As String = "4F9CBDA4-A9B7-4D48-8E42-1FD182D24A87"
Friend Const IOTRealTimeClientGUID As String = "78A27D8B-3825-405F-BE7B-20026768F70C"
Friend Const INSTimeZoneMgrGUID As String = "EFD44F47-A33A-45E3-B0BE-F8123375D0BF"
Friend Const INSTimeZoneGUID As String = "BA475843-C482-4AE7-AFF2-C02DD1E2048B"
Friend Const INSChartGUID As String = "6CC6D7A4-96B9-4258-9B99-08A4527CA2A9"
Friend Const INSChartMenuEventsGUID As String = "7BC84051-4A99-47BA-AE96-1F5500932C58"
''' <summary>
''' This is the last hand-listed entry before the generated block. It already carries the enu prefix
''' that is common inside the block, but it keeps this section's plain GUID suffix.
''' </summary>
Friend Const enuChartRightClickGUID As String = "23B2B599-D864-4F56-9D2A-AAFE83421F7F"
'********** Begin generated code block (199,T) **********
Friend Const IAccount_GUID As String = "5353F1C3-1790-4398-A7A1-14F75DEF3996"
''' <summary>
''' This is the first entry within the markers labelled as generated code. Entries between those
''' markers follow one pattern, base name plus _GUID, and any manual addition here should keep that
''' pattern so the block stays uniform.
''' </summary>
Friend Const IAccountCollection_GUID As String = "5B5DA9BB-0A11-4A15-AF44-F08619CE160B"
Friend Const IAccountEventsNotify_GUID As String = "0BFEFDD2-DA41-47A2-9A3D-AB0B8551A6F4"
Friend Const IAlert_GUID As String = "FB132A90-98BE-4790-80F5-2112D196C547"
Friend Const IAlertManager_GUID As String = "2AF3E134-1200-4399-807B-0C061EEF9598"
Friend Const IAlertNotify_GUID As String = "B51B70DD-CB54-438B-9B08-7318779DD7BE"
Friend Const IFulcrumNotify_GUID As String = "0A9D1848-8E57-4145-8775-905FD4D7C0B7"
Friend Const IAnalyze_GUID As String = "04BD28B1-8783-482E-9719-7B7FB31CD12D"
Friend Const IAnalyzeManager_GUID As String = "F3B0F834-FAE0-4809-9E8F-E04799BD63BD"
Friend Const IBrokerClient_GUID As String = "F4CBB43A-2F37-49DA-BA3A-A4E385D80796"
Friend Const IBrokerClientCollection_GUID As String = "3CE730CA-13DD-439A-AD96-830CE69CE451"
Friend Const IBrokerEventsNotify_GUID As String = "0B5E85F4-5A6C-47B2-B76C-06F0D98F9310"
Friend Const IBrokerManager_GUID As String = "342FC91A-4DBA-49A6-A70A-14349FA8D3DB"
''' <summary>
''' This name is used as it stands. Its value is a constant like every other here, and nothing in
''' the module attaches behaviour to it.
''' </summary>
Friend Const ITelvoDexager_GUID As String = "6B772424-E097-4622-B5E3-5A4F2061D99E"
Friend Const IGameControl_GUID As String = "D52BA23E-B0C5-4BC9-8B08-70A7E9A86613"
Friend Const ILabControl_GUID As String = "518621AF-75B3-473E-8909-765E782FBB17"
Friend Const INSBrokerage_GUID As String = "0721A395-DCD8-49AB-BBE6-D1CCE7F60FD0"
Friend Const INSCollection_GUID As String = "AE091AA5-B643-49CC-A8EB-ABC38785160C"
Friend Const INSGenericCallback_GUID As String = "7F36CBFC-8136-4CC1-AA40-55815A747DCA"
Friend Const IOrder_GUID As String = "2CD257C7-36CB-4DBB-A73A-1C283C4D01B0"
Friend Const IOrderNotification_GUID As String = "72F06F9A-0600-40B0-9CA7-9CC97C0D1A12"
Friend Const IOrderNotificationCollection_GUID As String = "3C4A59CB-8B5A-4B50-9A1A-1E5B219010F7"
Friend Const IOrderSupport_GUID As String = "F7C3403E-E2B7-4B0C-9580-9BA20C8E815A"
Friend Const IOrderCollection_GUID As String = "4F72FA8C-4698-4787-AF36-3D96CF3081E7"
Friend Const IOrderEventsNotify_GUID As String = "3D51A5E5-C19C-4DEB-A5D1-7D9BFA34AE73"
Friend Const IOrderHistoryList_GUID As String = "521AB4BD-2946-4651-9B32-0A5FB63671B0"
''' <summary>
''' This name and the earlier IOTAnalyzeNotifyGUID are separate constants with different values. The
''' suffix spelling is the only visible difference between the names, so be sure which one is meant
''' when referring to either.
''' </summary>
Friend Const IOTAnalyzeNotify_GUID As String = "6532D132-EA9A-4765-8043-F8BA5EF01EF3"
Friend Const IOTGraphNotify_GUID As String = "2C71B0B7-375B-47B3-A6C0-EBAC3D3AFB99"
Friend Const IOTLanbeTro_GUID As String = "1F88EE84-F5B2-4F58-9B74-3320E23D118A"
Friend Const IOTUIDataServer_GUID As String = "DBD32EC5-4578-4D8D-BBFB-FAEE3E308CA3"
Friend Const IOTUtility_GUID As String = "34B905DB-8E75-44EC-A637-19E2EABAD030"
Friend Const IOrderNotificationEventsNotify_GUID As String = "9912FA5F-9CA9-4F25-8AE1-F697E03D17DD"
Friend Const IPosition_GUID As String = "6064508E-9AA8-4958-988E-FA9C4DF25E27"
Friend Const IPositionManager_GUID As String = "764B5D28-A407-4764-ACC7-972821A30D6F"
Friend Const IPositionCollection_GUID As String = "404FF86B-A1AB-49E5-8AC1-42BA034A1D24"
Friend Const IPositionHistCollection_GUID As String = "2759379F-DF2F-4DE6-8968-DEF799D10946"
Friend Const IPositionEventsNotify_GUID As String = "254544AF-D2A8-41AD-95FA-E6D67D113EAC"
Friend Const IQuoteEventsNotify_GUID As String = "6C6BC145-7723-4192-A306-796C1BDE7AF8"
Friend Const IQuoteManager_GUID As String = "5A1C1019-E970-4D9A-ADEF-A2AE3F849BCC"
Friend Const IRoute_GUID As String = "3A7E0E24-F68B-4298-9640-7F7E7D61C72D"
Friend Const IRouteCollection_GUID As String = "66FB3626-B88A-4E8E-817B-C8DC26CB50CC"
Friend Const IRTManagerEvents_GUID As String = "49E3FB6F-E4EC-480B-A4D8-185A137989C3"
Friend Const IFulcrum_GUID As String = "6D2F0176-E3F9-46B8-BED8-66392DA5F040"
Friend Const IFulcrumManager_GUID As String = "8B788820-4F4C-4190-B492-6FDE15C7403E"
Friend Const IMoneyZoneModuleBase_GUID As String = "95A4A483-C271-4BCF-B0FB-AC5AC9451A4D"
Friend Const ISeasonalityModuleBase_GUID As String = "295EE741-FA30-43CE-BC9D-01AEDB8B8AA4"
Friend Const ITradeCondition_GUID As String = "0AFDE520-C59E-413E-B5C8-8A57FDCF1FEB"
Friend Const ITradePlan_GUID As String = "BCD09657-6C9B-44D8-A4BE-640B09218FFD"
Friend Const ITradePlanTemplate_GUID As String = "FFF2C95D-6FD5-4E2F-A3B9-7887BC512B1D"
Friend Const ITradePlanManager_GUID As String = "C5EE821B-94BC-4447-982F-3083BE08E780"
''' <summary>
''' A name with the enu prefix appears here among I-prefixed names. Placement inside the block
''' follows no grouping by prefix, so search by name rather than by position.
''' </summary>
Friend Const enuInvestmentMethod_GUID As String = "8C481053-D133-40E0-9E7C-F04DB3586D8F"
Friend Const ITradePlanOrder_GUID As String = "E446D2A2-9B57-486F-9FCC-C26572982D13"
Friend Const ITradePlanState_GUID As String = "65773DDC-F5B4-4DBA-A95D-09FB084F05E6"
Friend Const ITradeStep_GUID As String = "3511C861-B2D1-4546-B53D-C342ADE2769E"
Friend Const ITradePlanEventsNotify_GUID As String = "A1FD1D87-93AE-4756-8E68-0B24C482949C"
Friend Const IWindowInfo_GUID As String = "1384533D-6F5D-4EE9-A59C-64956634D293"
Friend Const IDataStoreResult_GUID As String = "930EADA0-40A4-409B-8EFE-3F0DBDC15181"
Friend Const IProfitData_GUID As String = "33E3683A-2D7C-469A-85C3-B4A5A7706782"
Friend Const ICommandProcessor_GUID As String = "9B2CF22B-C2DD-4BBF-B574-D7873C72250D"
Friend Const IOTListBoxOwnerDrawn_GUID As String = "C6E46219-A9BB-48FC-AF0C-2182D6B73DAD"
Friend Const IWorld_GUID As String = "BEC0BD58-312D-4695-B369-C81ED1CEB98A"
Friend Const ILanraFen_GUID As String = "59A03B67-39B9-4258-A59C-EBB86E67B9A9"
Friend Const IDataServer_GUID As String = "810A4327-5622-4004-8189-D539460899C2"
Friend Const IEasySetupManager_GUID As String = "9700295F-6BEA-4381-9146-DF88904BCAF0"
Friend Const IEasySetup_GUID As String = "545A0AD5-B674-4EC8-BE1C-6868509691BF"
Friend Const IEasySetupColumn_GUID As String = "5C885E06-560D-4584-AB96-AADC0916E348"
''' <summary>
''' This value and the next one contain lowercase hex digits while the rest are uppercase.
''' System.Guid parsing ignores case, so both parse to the same Guid as their uppercase spelling.
''' Only a plain string comparison against another spelling of the same GUID would see them as
''' different.
''' </summary>
Friend Const IDynamicTrendManager_GUID As String = "04C93D25-789C-42ff-9E6A-D9244E810F59"
Friend Const IDynamicTrend_GUID As String = "B2F54249-C169-40e3-9BCA-21DF987F7A7A"
Friend Const IOptionContract_GUID As String = "B7C1E29F-A82B-46BA-9D49-80D0A73FB2A5"
Friend Const IOptionable_GUID As String = "C227776F-B373-409E-A7E0-3FAC4BEAA279"
Friend Const IOptionsManager_GUID As String = "B6070032-4817-4748-B2E3-0362BEFEBB65"
Friend Const IOptionFinderSettings_GUID As String = "701CD2AB-1E43-44CC-AE7E-834E994EBC52"
Friend Const IOptionSearchSettings_GUID As String = "6BE5CD47-9DC9-41A9-8A58-E0FD1303DF17"
Friend Const IOptionSearchEquivalency_GUID As String = "3C7B28D8-FC78-499E-AD27-41CD9D5205AF"
Friend Const IOptionSearchDistance_GUID As String = "2FD40637-0F12-45D1-B494-EAD9492C7C51"
Friend Const IOmniDataDownload_GUID As String = "2D3D8A3D-10A2-4ABD-AE1C-9A805FB62DC6"
Friend Const IOmniDataBatchDownload_GUID As String = "A93D134F-9E8C-496D-9268-841A9A70B534"
Friend Const IPairTraderModuleBase_GUID As String = "1B08D7B4-22C3-406E-97BC-CF5077347B19"
Friend Const IPeriod_GUID As String = "190F78C3-2498-401C-A887-9B204F79A773"
Friend Const IDSSManager_GUID As String = "5508F09B-1EF1-4252-B60A-E60EBB2E50FF"
''' <summary>
''' This is a second class-id and interface-id pair under one base name. The ID ending here differs
''' in case from the Id ending used by the first pair, but VB treats identifiers without regard to
''' case, so callers may spell it either way.
''' </summary>
Friend Const CSFDataClassID As String = "EC815E9C-597E-4F2C-BDEC-4167F914D0B5"
Friend Const CSFDataInterfaceID As String = "044F5304-24B1-40FB-A078-64BD0D801DDD"
''' <summary>
''' From here on, the block turns mostly to names with the enu or enum prefix, still one _GUID
''' constant per name. Both prefix spellings occur, so check both when looking for an existing entry
''' before adding a new one.
''' </summary>
Friend Const enuAccountValues_GUID As String = "8ADB74D5-F979-48EF-833F-B19D4E602256"
Friend Const enuBarPos_GUID As String = "9ADCAF0A-8878-485D-AD08-E6CC57A2BB65"
Friend Const enuBrokerService_GUID As String = "DDF773E8-D09F-4C18-A7DF-D8A5D7CE39EB"
Friend Const enuBasketType_GUID As String = "4A2A8022-24B1-4738-BD3A-0A44C19020C9"
Friend Const enuBoxStyle_GUID As String = "686688EF-60DC-4D9B-B0A0-8B7C9EC26B9B"
Friend Const enuCalculationMethod_GUID As String = "352FC4A1-F4B0-478C-837A-08BC84DB2D07"
Friend Const enuBrokerHistory_GUID As String = "A2881428-9914-46E7-AD7A-2C1A41C55DE5"
Friend Const enuCalculationType_GUID As String = "BAD034B6-DA8E-432E-9393-CC117E357524"
Friend Const enuChartColorScheme_GUID As String = "0EB39EBA-22AA-4C5A-8BF6-68304DC33D7B"
Friend Const enuChartField_GUID As String = "626C2538-1892-4B78-BF95-08C05B42FD4E"
Friend Const enuDataChangedType_GUID As String = "7F427320-85C8-4FC8-ADE0-8369B8B2CCE4"
Friend Const enuDPCalculationType_GUID As String = "ACBB8143-614A-4640-B9D3-71F13E9E5BE8"
Friend Const enuErrorCode_GUID As String = "658DD893-4F36-488E-868A-1FD79474FF26"
Friend Const enuFieldType_GUID As String = "00180823-871E-4140-B725-7D0745A8A84F"
Friend Const enuGraphProp_GUID As String = "C845DBAB-D051-493B-ACFD-4A097A04E062"
Friend Const enuGraphType_GUID As String = "B5511B6B-4BFB-474E-8A5A-440990566E71"
Friend Const enuAITrain_GUID As String = "ED36A4E3-1B61-4B30-B5C0-463C46284840"
Friend Const enuChartType_GUID As String = "1880FDA5-7E3F-4D28-84D3-90B9FCB88703"
Friend Const enuTargetMethod_GUID As String = "3F26FA87-A499-4D02-B6DC-A63C2CAB10EF"
Friend Const enuTargetMode_GUID As String = "CC7D8D8E-923D-42C3-AD13-3776A9B43C51"
Friend Const enuDirection_GUID As String = "66832CBF-DE8F-4555-92BC-FC384CD82D21"
Friend Const enuDPConfirmation_GUID As String = "1E239976-2E8A-43AA-AB4E-D2E8D6A4C620"
Friend Const enuField_GUID As String = "C392822D-72E8-4220-BFDE-5EC0243132A0"
Friend Const enuFillStyle_GUID As String = "2B22DE7B-8E46-4AB4-8336-3EFD7767E373"
Friend Const enuKeyMasks_GUID As String = "6137AA64-5E35-4C4E-B57F-0E4070225327"
Friend Const enuLineStyle_GUID As String = "68308D79-A961-4DA3-A050-60852924EFD2"
Friend Const enuLockType_GUID As String = "FC260134-A71B-462D-BBB2-2C1829A7214A"
Friend Const enuIndicatorType_GUID As String = "8F8ADEA4-8536-4B83-BF4E-79918E50FF60"
Friend Const enuLineFlags_GUID As String = "867F9129-224A-4D66-B913-D53295514B00"
''' <summary>
''' This begins a run of names using enum rather than enu as the prefix. Both forms occur throughout
''' the block, and each is just another independent String constant.
''' </summary>
Friend Const enumAcceptableSignals_GUID As String = "718D2E65-0C1F-4E5C-817A-3FC26FF914B2"
Friend Const enumCalculationArrayType_GUID As String = "16199D2C-E461-4ACC-968E-18FB6D2E1934"
Friend Const enumNotifyPriority_GUID As String = "742014DC-AF96-49E4-9944-2E121F46FD0E"
Friend Const enuMode_GUID As String = "2575F5A0-1C3A-4DCF-9D9F-68FF547A26FE"
Friend Const enuMouseButtons_GUID As String = "8349A2BD-AD14-484A-B71E-ED27E7F9827B"
Friend Const enumShutdownMethod_GUID As String = "31055488-3375-4CC2-BD08-4F0E80C9BD80"
Friend Const enuNeuralNetworkPass_GUID As String = "A6B348F0-F931-4C6A-8CDB-031F50D67E63"
Friend Const enuAnalyzedStrategies_GUID As String = "52D7F54F-294C-4C5E-B741-35490E131045"
Friend Const enuOrderModification_GUID As String = "F1F7ED61-4EC1-441A-96D6-85675D86A885"
Friend Const enuOrderTransactions_GUID As String = "80D8D6DA-AF14-4D39-BF68-8E1DF6D1E511"
Friend Const enuMousePointers_GUID As String = "F38C152E-B160-431D-9F9D-68D658CC429D"
Friend Const enumVBAScriptType_GUID As String = "BD631720-DDD4-490E-8864-627F4EF5ECD3"
Friend Const enuNSTimeZone_GUID As String = "4C44D551-32CE-4E64-84E5-78997C9B7B20"
Friend Const enuParamType_GUID As String = "FB18963D-FEA8-48BE-B1D2-45A0E02CB668"
Friend Const enuPatternPower_GUID As String = "BE9059F4-0149-4BC7-AD89-045F5D5B0A6C"
Friend Const enuPCDChartZone_GUID As String = "499AEFF0-0D42-423A-A37A-51E96BC2EE5F"
Friend Const enuPCDGraphMode_GUID As String = "B1F7500C-3B06-4391-8B3A-45BF8B34A9CF"
Friend Const enuPeriodicity_GUID As String = "120C9176-5320-4F1F-9D88-12B90BC12755"
Friend Const enuPlotScale_GUID As String = "6612E457-E3A5-4FAB-A4AF-921E614B5905"
Friend Const enuPriceScalePosition_GUID As String = "3B454179-8151-4ED1-AE39-CBC2E94CD7E7"
Friend Const enuPriority_GUID As String = "F54308BD-CFA7-471C-A58C-CF572E1752A6"
Friend Const enuReportTypes_GUID As String = "E607E3B4-43CA-4EE8-A69B-00AA65A55FFA"
Friend Const enuPlaceOrderResult_GUID As String = "952DCC81-B7E5-42FB-82C9-95B8EABC8FD3"
Friend Const enuPCDDrawMode_GUID As String = "EA5D252B-AEAD-463C-AB5F-C0531069B2CC"
Friend Const enuPlotType_GUID As String = "09C171F9-D77E-4954-B0B8-CFFE31374529"
Friend Const enuRecalcChart_GUID As String = "3D9BF5BB-845D-45A1-8884-057150E9444E"
Friend Const enuRTStatistic_GUID As String = "806C8D4A-BF5E-4EBB-A402-536D7A283399"
Friend Const enuService_GUID As String = "28DF911F-746D-4BA5-9AE6-E6EC68E27795"
Friend Const enuSignalSign_GUID As String = "8A779FC1-0CAE-492C-8C0A-286BE7ABD607"
Friend Const enuSymbolClass_GUID As String = "46BF435D-C276-44D6-BB95-3624AEA64828"
Friend Const enuSystemClass_GUID As String = "8D8D7B97-F6C4-460D-BD74-E92A3CAC8E3F"
Friend Const enuTerm_GUID As String = "EB67496C-2A58-41BC-8F19-385E8EDB74B4"
Friend Const enuSystemSignalsMethod_GUID As String = "4B3105EA-00B0-45BD-A127-909DD355F395"
Friend Const enuTextAlign_GUID As String = "9F2FDFF3-F630-44DB-9AC4-A4503B451683"
Friend Const enuTrackType_GUID As String = "0B4A9CA0-D1C8-46E8-90FC-10810559F888"
Friend Const enuVotingStrategy_GUID As String = "D8AEFED7-1B92-47AA-BE96-1B547DE219B5"
Friend Const enuZOrder_GUID As String = "5E895C0F-46F5-491E-B7EA-8CC615576A81"
Friend Const enuOrderTimeFrame_GUID As String = "CB3A47CB-6A82-4E40-939F-EA75F8EE6310"
Friend Const enuPatternDirection_GUID As String = "F42118C9-B230-46AE-A011-4863578A7B7A"
Friend Const enuPatternType_GUID As String = "56E1D304-8D8E-40F1-ADF7-9EB083EBAD52"
Friend Const enuPCDPalette_GUID As String = "2E8F870B-5DDC-460C-8B2C-73FD93455D76"
Friend Const enuPriceUnit_GUID As String = "BC474775-DFC6-41DE-9782-D3B84FA15136"
Friend Const enuMoneyZoneUnit_GUID As String = "89E3738F-B6EF-48E6-B4E7-6633BCE51A8D"
Friend Const enuMoneyZoneHistorical_GUID As String = "F0D7D1B9-2021-4978-A4E1-26EF2679BE14"
Friend Const enuRTStartup_GUID As String = "CE3B9554-A7B9-49BC-A61A-810FDCF37643"
Friend Const enuSignals_GUID As String = "3F364CB4-AFD3-4430-A94F-BCC4127281E5"
Friend Const enuSymbolType_GUID As String = "E051A185-7C61-4956-940C-9F053AE73EA2"
Friend Const enuSystemPlotType_GUID As String = "DD7D0625-F033-4A28-A9DF-D1B5FC0275FD"
Friend Const enuTextFormat_GUID As String = "5DFF30FA-E242-4AD1-BFB0-7D498D10986C"
Friend Const enuVBACompileProject_GUID As String = "DD111449-614D-4A25-B4CF-E40B53E0CEF1"
''' <summary>
''' A few names in the block carry no prefix, such as this one and GivenProperty_GUID. They follow
''' the same _GUID suffix rule as everything else inside the markers.
''' </summary>
Friend Const ScrollDirection_GUID As String = "B25624FE-43C9-4A4C-80E3-FD810D1FB0D0"
Friend Const enuRTStatusCode_GUID As String = "5D1BCAAD-596B-4831-9805-6B1744D1325B"
Friend Const enuStops_GUID As String = "23B316E0-536C-4D8D-84A2-2046124952FE"
Friend Const enuSystemPalette_GUID As String = "0F54C604-ED8F-4103-A2DD-F86DC48A430C"
Friend Const enuTestPeriodType_GUID As String = "90D23C1A-D687-4D53-9C61-444E8C05594E"
Friend Const enuUnitType_GUID As String = "A05AE6B1-3E2B-4323-8F57-A3DBDAA4EC73"
Friend Const GivenProperty_GUID As String = "8D647180-44D5-490C-A816-22F707932695"
Friend Const enuGlobalCurrencyIndicator_GUID As String = "7557633D-E958-4A89-95D5-1300132F9163"
Friend Const enuAccountType_GUID As String = "6A9BFD8A-BCD3-4276-A45D-66331FC5C189"
Friend Const enuAlertStatus_GUID As String = "86DA525B-6169-490F-95F4-655514AB86CD"
Friend Const enuAlertType_GUID As String = "1691DCC5-332C-4F6C-B9EE-F87F1EC18DD4"
Friend Const enuAnalysisChangedType_GUID As String = "DB6B4EA4-A903-4551-963C-6D23AEA6CFC7"
Friend Const enuCheckState_GUID As String = "A9956714-990C-4743-BF61-3765EFBB244F"
Friend Const enuCommissionReference_GUID As String = "2F3B51EE-D233-47CF-9618-DDFF652AFA14"
Friend Const enuBadTicksFilter_GUID As String = "6CA8C3D8-3EB4-4BBE-9461-4698283A049E"
Friend Const enuTemplateTarget_GUID As String = "67E337D1-2C46-439E-B5C9-C0FC88A0AE99"
Friend Const enuOptionsClass_GUID As String = "C16008D4-692C-47BE-BC5B-C6E0F40580F5"
Friend Const enuConditionType_GUID As String = "C3E99E08-1095-47CB-B619-7C672F3C0C3C"
Friend Const enuEntryType_GUID As String = "6D97B80B-9278-4B6C-A26B-F53F1DC778C8"
Friend Const enuMarketSide_GUID As String = "9D322E94-C94E-43B9-ABA7-C2D57F4104A6"
Friend Const enuFulcrumTradeRule_GUID As String = "261DA555-17CA-49A0-82B2-3DF35ECA08E5"
Friend Const enuFulcrumArmedRule_GUID As String = "7279CEFC-C2CC-41B9-AA9E-DB74B679B121"
Friend Const enuFulcrumTradeCondition_GUID As String = "99AAF182-9D98-454B-9898-9E98E5D80956"
Friend Const enuFulcrumState_GUID As String = "E4D8DD5A-990F-461F-A15D-AD6F49565E6D"
Friend Const enuOrderAction_GUID As String = "4FBDD3D2-BBDC-4554-98C1-FA128F529139"
Friend Const enuOrderEvent_GUID As String = "AE1EFE7B-A6E0-4300-9C29-37495156DC8E"
Friend Const enuOrderType_GUID As String = "9365EF27-1D11-482B-A8E9-E04C32D2444F"
Friend Const enuOrderClass_GUID As String = "8209F48E-1D2D-4890-8599-5B74292073D9"
Friend Const enuOffsetDirection_GUID As String = "9A96F4B5-655B-4E8B-937C-819F4E5F8662"
Friend Const enuOffsetUnit_GUID As String = "C3137A80-9454-4B25-B0AE-FC5101090BC1"
''' <summary>
''' Because these are Const and not ReadOnly fields, their text is fixed when this assembly is
''' compiled. A change here reaches every user only after the assembly is rebuilt. Since the members
''' are Friend, all such users are inside this same assembly.
''' </summary>
Friend Const enuSDKCollectionType_GUID As String = "DFA0AA06-B84F-4E66-9B2B-0124CA18338C"
Friend Const enuTaxType_GUID As String = "A928D6FB-BECF-45F9-A4BA-FED3D45C4116"
Friend Const enuTimeInForce_GUID As String = "ACB11A24-472F-485B-A980-E3EAC4D13336"
Friend Const enuTransactionType_GUID As String = "53D5FB94-ABC9-41B5-A8B3-DE6FDABBA56C"
Friend Const enuTSType_GUID As String = "43D2B4C8-1864-473D-A7F0-A9CAAE78A8B4"
Friend Const enuValidationError_GUID As String = "A5DF0CE9-14D3-4A55-BB7C-4B7D01ABF001"
Friend Const enuVirtualType_GUID As String = "D874E27C-FC88-49FF-ACE1-E85F99A5077D"
Friend Const enuSimulationPeriod_GUID As String = "691D64A3-59D7-46B2-8279-6FA54C126A8C"
Friend Const enuSymbolSource_GUID As String = "96F457EB-60F0-42A7-B0E1-D31F16D2F293"
Friend Const enuAllocationMode_GUID As String = "B420E6CE-F740-4D83-8216-B1B63A7C145F"
Friend Const enuPositionUnit_GUID As String = "0F462D1D-482B-4D43-BBB5-3C0C1E9455DE"
Friend Const enuCommandId_GUID As String = "C1371958-F82A-463A-8EA6-01A3FD372558"
Friend Const enuDrawCommand_GUID As String = "5A66E6DE-3136-489C-9FA7-8F41A78D020C"
Friend Const enuProfileMode_GUID As String = "9CD60B88-8D4C-4049-844B-4A88116972F3"
Friend Const enuProfileType_GUID As String = "7AF14324-059C-4D0E-89CE-CA747134DA55"
Friend Const enuEntryCalcOptions_GUID As String = "1D94C24C-7EAF-45BE-933D-E26F31FC7D8F"
Friend Const enuOwnerDrawn_GUID As String = "59ECBF76-F0EF-4EAC-8BE7-99172D5CE855"
Friend Const enuScanList_GUID As String = "4238D936-24BD-47E5-AEF9-F3FA6A0D0248"
Friend Const enuSymbolCommand_GUID As String = "77FDFBB4-C5B4-4346-ADA4-388A19CEA57B"
Friend Const enuSymbolTestPriority_GUID As String = "F89682C7-E501-44D8-BF36-1BA86E95963A"
Friend Const enuProcessRequire_GUID As String = "11E3483A-3EFD-4175-9BD2-FE0535000D86"
Friend Const enuOptionTargetType_GUID As String = "34552754-EAB4-4CA8-BAEF-1D2C718826C4"
Friend Const enuOptionFinderDirection_GUID As String = "0D0EF67E-6FE5-4EC3-BC7B-F951FD07D7E9"
Friend Const enuOptionSearchObjective_GUID As String = "10537F0E-C140-4751-BF41-4323AC00C1F0"
Friend Const enuLegOperator_GUID As String = "188DBBC2-386D-43BA-AAB9-805289B4DA35"
Friend Const enuReleaseType_GUID As String = "C917CC0A-112A-42E7-B08C-390468A72DF3"
''' <summary>
''' From here the block lists names with T, t or Type prefixes. They are kept in the same flat list,
''' and each name still maps to exactly one value.
''' </summary>
Friend Const TSTATS_GUID As String = "D574D3A4-B93C-4EB3-8822-B4BF20E5CDBA"
Friend Const tTrendLine_GUID As String = "AC8B65F3-49C0-42D5-90C1-4F6704B10431"
Friend Const TypeOrderRec_GUID As String = "927A0D98-380B-4F66-AD2E-54EA0D82A112"
Friend Const TypePatternData_GUID As String = "5BB97B91-C321-4ED2-8BA2-C0090A50AFAE"
Friend Const TypePlotTemplate_GUID As String = "3CD89AB2-D251-403F-9D6E-7BC9BAEB9AD2"
Friend Const TypeSymbolInfo_GUID As String = "F76D32E2-E0D7-4DA6-BE18-5A5F2F0C4B34"
Friend Const TypeResult_GUID As String = "185F67C9-4E3C-424D-8CEF-34DC9E2F2AC8"
Friend Const TypePatternResult_GUID As String = "36735B01-437B-4EAF-9DB5-DC64B20C531B"
Friend Const TypeAnalyzeSettings_GUID As String = "8EBEC999-3E3C-4D15-8C93-747AE50782A9"
Friend Const tSymbol_GUID As String = "D7A865EF-BB5D-410C-AF50-5E098BB7A453"
Friend Const TypeSysStats_GUID As String = "665C8924-F058-41DD-81DA-718E75BBFBED"
Friend Const TypeTradeCommissions_GUID As String = "B70A905E-5AD8-45E0-84C4-586AC2CF2AE2"
Friend Const TypeAccountTransaction_GUID As String = "B01C1A73-D0D8-4B80-A2FF-4E96DEA730B5"
Friend Const TypeAccountCommission_GUID As String = "A2562E59-4C12-41DF-9AF2-16D546FC1EE5"
Friend Const TypeLevel2Quote_GUID As String = "4EDB66AD-BBBC-4D61-8896-B11B82B6A602"
Friend Const TypePositionTransaction_GUID As String = "5F2B1CA6-29B9-4FFB-B9A3-CF8BDB0D9C16"
Friend Const TypeQuote_GUID As String = "52D92DCF-CE83-4A1E-A839-3AD4F35AB563"
''' <summary>
''' These three constants share the base name of the one just above, followed by a further word.
''' Each has its own value, so code must name the exact variant it needs rather than derive one from
''' another.
''' </summary>
Friend Const TypeTradePlanState_GUID As String = "6E22CC3A-02FD-4E07-A1FF-67287F150A59"
Friend Const TypeTradePlanStateVirtual_GUID As String = "4C4BE027-038E-45A7-AFE1-3D13D753C3EC"
Friend Const TypeTradePlanStateFulcrum_GUID As String = "7DC3856A-F19C-45B3-AA6B-D1FADBA58B6D"
Friend Const TypeTradePlanStateOrder_GUID As String = "DD4DF7F9-1C77-4176-ACE6-AEE6F35AC0FB"
Friend Const TypeTSQuote_GUID As String = "4A1BBDC6-895B-473F-8547-88346768454D"
Friend Const TypePlaceOrderDetails_GUID As String = "9DC45747-D430-43B6-99DD-8433E3A7FA1A"
Friend Const TypeExitInfo_GUID As String = "47E1628B-15C7-4570-BD6B-CF59223D5D17"
Friend Const TypeStopInfo_GUID As String = "D6120D51-6D3B-4E38-8072-8DB8210BF6D1"
Friend Const TypeSimulationParams_GUID As String = "5030ED20-3F2C-4DC5-99A7-716A8F614334"
Friend Const TypeHotStrategyFinderSettings_GUID As String = "0785DFD7-0619-48E9-81CF-27CFD37CF929"
Friend Const TypeStrategyRecord_GUID As String = "499FF1D9-6E2D-4AE0-A7B5-57547185516C"
Friend Const TypeHotStrategyFinderStats_GUID As String = "4E80D9FB-516D-4E6F-932B-D6AD87CBC93A"
Friend Const TypeHotStrategyFinderResults_GUID As String = "1C5232AF-E81A-4E88-B7F0-73FB2002CAA7"
Friend Const TypeHotStrategyFinderBin_GUID As String = "7BF101F7-20FD-4A82-9EA5-32FF1E3C8C94"
Friend Const TypeHotStrategyFinderRunResults_GUID As String = "BB0708FF-89D6-480A-A39D-983DBC956FAE"
Friend Const tScale_GUID As String = "E39A37F4-CB81-48AC-921E-998C87DA14DC"
Friend Const TypeUserScale_GUID As String = "54E790D4-FBCC-4039-8589-0C5C0A809147"
''' <summary>
''' Names with a C prefix start here and are interleaved with enu and Type names further down. The
''' prefix does not change how the constant behaves: it is still just a Friend String.
''' </summary>
Friend Const COrderStrategy_GUID As String = "5E0FBFF7-4C31-42D8-BD35-FAD9FAEABB11"
Friend Const COrderTradePlan_GUID As String = "C70189E6-9B9D-47AC-9633-27D58C9F47EF"
Friend Const CEquityParameters_GUID As String = "9D0F4D29-35B6-4ECF-8A9B-F2FAF1438C2F"
Friend Const CEquityOrder_GUID As String = "A2D5E77E-1646-459F-9FB9-DAFC4AA16EDD"
Friend Const CEquityStatistics_GUID As String = "4E4D2D7F-957C-470E-99FA-7205645D443D"
Friend Const CEquityRunDetails_GUID As String = "5CDCAD8A-A21F-42B6-94F7-FCC8790ACA51"
Friend Const CEntryDetails_GUID As String = "2285E58B-A9BA-437F-BA82-BA028B8B226C"
Friend Const CChromosome_GUID As String = "AEBA047F-F02D-47B4-8011-EDDA0BEF726A"
Friend Const CPNFBox_GUID As String = "193F9984-9E06-4A42-8222-076CEEF72A67"
Friend Const CPNFColumn_GUID As String = "EFBA1537-A616-41CD-AD84-6B6DD3A93577"
Friend Const enuGroupVotingMethod_GUID As String = "25FB6901-DC90-4080-B79F-8F61D6116A05"
''' <summary>
''' Entries with enu, Type and other prefixes mix freely from this point to the end of the block.
''' New entries can be added anywhere in the block, because nothing depends on their order.
''' </summary>
Friend Const TypeGroupTraderSettings_GUID As String = "16DAE75C-A966-470C-B8B4-64711E30DC9B"
Friend Const enuTrendlineProp_GUID As String = "6198FB29-08A8-40E8-A1AE-D1A1BDA6953B"
Friend Const enuFulcrumProp_GUID As String = "D8BCD4EE-3EAE-4F5C-86B2-9062B07BA6D0"
Friend Const TypePoint_GUID As String = "938004AF-AFE1-495E-A948-A6173367B15D"
Friend Const t_RTFieldChange_GUID As String = "5D21F0D5-1B06-4AA5-93CB-BB7A5D2CD6DF"
Friend Const TypeBarInfo_GUID As String = "46A2CB1C-D349-4767-816D-168356A0D736"
Friend Const TypeQuoteInfo_GUID As String = "50900BE4-BF58-4FF6-93AE-D6EC5DD0FBE6"
Friend Const enuChartSpeed_GUID As String = "BC3764F4-F149-4EA3-BCF8-55DBB25C6548"
Friend Const enumRunType_GUID As String = "4FED856F-287A-4395-9DA4-08FE85E653B0"
Friend Const enuTradeTypes_GUID As String = "ECD6364D-2F57-49BE-A38F-1397B64093CD"
Friend Const enuListRunOptions_GUID As String = "E7B1AF4C-1A3D-4FD4-911B-1BDE8FD7477D"
Friend Const enuStrategyExitType_GUID As String = "98A44F6E-B80B-42C8-94D4-7E9C0461DCB8"
Friend Const enuStrategyOptimizationType_GUID As String = "0AD7E13A-A6C9-41EE-9944-ED4F24A092BE"
Friend Const enuPortSimCompareField_GUID As String = "CA152FAA-99B8-478E-B7AB-A5D6A362B1F7"
''' <summary>
''' This name starts with lowercase type while its neighbours use Type. Because VB ignores case in
''' identifiers, it would clash with a TypePortSimCompareField_GUID if one were ever declared.
''' </summary>
Friend Const typePortSimCompareField_GUID As String = "FF602735-0C3A-4DED-82A7-5A9DFA8821A9"
Friend Const enuPivotPointType_GUID As String = "C9CB8D5C-47F4-46A3-A13D-A0D3209BE5A0"
Friend Const TypeSortRecord_GUID As String = "9FAAAA5E-F366-4832-B108-02409838AB45"
Friend Const enuSortType_GUID As String = "30471436-B400-4DAD-9901-C1560EEAE422"
Friend Const enuPrice_GUID As String = "25DF555A-988B-4857-8AAB-222018ABB7FB"
Friend Const enuFLGrid_GUID As String = "055B47FC-CAEB-45F0-9822-823A3B35CCC3"
Friend Const enuDeleteData_GUID As String = "813A5A4D-F7B9-42D1-B52B-583700FD27B6"
Friend Const enuImportType_GUID As String = "DCFB9D2B-E8A1-4339-B900-8B0E7DABD3EA"
Friend Const enuSignalAlertDirection_GUID As String = "ED22BAE9-1D06-457E-9306-DCBEB5450579"
''' <summary>
''' This name is used exactly as spelled. Renaming it would break every reference elsewhere in the
''' assembly, while the GUID value itself would stay the same.
''' </summary>
Friend Const TypePatterinfo_GUID As String = "A8CB0BB9-8F96-4DDF-AC97-04B0F94BA445"
Friend Const TypeCCSymbol_GUID As String = "8611B4C7-0123-41A3-94BF-CE10621490C2"
Friend Const enuPitchforkProp_GUID As String = "76646C88-67F3-475D-981A-7D30C33003FE"
Friend Const enuOutRangeProp_GUID As String = "B3A31EEC-6237-4792-80DD-BD0594F70A4E"
Friend Const TypeOptionCurvesInfo_GUID As String = "02C799C3-0800-485E-B354-D4DE7E108660"
Friend Const TypeThrottleTrade_GUID As String = "F81FE4EC-3C0A-44A7-811F-1A51FD3C5DAD"
Friend Const enuFLColumnClass_GUID As String = "CB3D3C06-87C0-4DD1-B6D2-5127E1A15866"
Friend Const enuHigherTimeframesMethod_GUID As String = "B113C8D9-ABD7-4599-BD08-D9522DE2DC54"
Friend Const enuTradingSession_GUID As String = "06AD0AF1-EE22-48B6-9024-DB0BDB5B203B"
Friend Const enuOptionType_GUID As String = "BC0B54AD-8429-42EE-80EC-554F5A114434"
''' <summary>
''' A Guid built from any of these strings is an ordinary value type. Code that compares identities
''' should compare parsed Guid values, because string comparison is sensitive to case and formatting
''' differences such as braces.
''' </summary>
Friend Const enuModelingDataUpdate_GUID As String = "0AF0DEB6-C1C5-498A-9E36-01B10B9C3CFB"
Friend Const enuNTBCalcPrice_GUID As String = "F362E316-D70C-4FE1-B9B2-0F44562CF8DF"
Friend Const enuSeasonalityPeriodicity_GUID As String = "4B9AC8E4-EFC1-4981-9CD4-D17E63EAE1AD"
Friend Const enuSeasonalityFloatingPeriod_GUID As String = "D3C662EC-BECC-4841-B3DE-8E6871C74D10"
Friend Const enuEventPriority_GUID As String = "3939454A-A4DA-4BA7-BDD3-C2E9F6D2FF2C"
''' <summary>
''' The last three names use the ctl prefix. Like every other member, each is only a String constant
''' and carries no reference to any type that shares its base name.
''' </summary>
Friend Const ctlBase_GUID As String = "919846E6-A367-4437-8336-BBFD102EC3A5"
Friend Const ctlNSListViewExtended_GUID As String = "404F25C9-1911-4F11-8892-607576A5B536"
''' <summary>
''' This is the final constant in the module. It is followed only by the closing marker of the
''' generated block, so a new generated-style entry belongs above the marker and a hand-written one
''' belongs in the earlier section.
''' </summary>
Friend Const ctlVB6UserControlBase_GUID As String = "BEB31A0A-3393-41D6-9A53-138DB01D90BC"
'********** End generated code block (199,T) **********
'END OF MODULE
End Module
