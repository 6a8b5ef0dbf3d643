''' <summary>
''' Supplies a flat table of string constants, each holding text in the hyphenated 32-hex-digit GUID
''' form under a descriptive name, for other code in the same assembly to reference. There are no
''' methods, fields, shared state or required call order. Every member is a Friend Const, fixed at
''' compile time and substituted as a literal wherever it is named. Being constants, the values can
''' appear where only constant expressions are allowed, such as attribute arguments. They can be
''' turned into System.Guid values with the Guid constructor or Guid.Parse.
''' </summary>
Module modGUIDs
'only visible for this class assembly
    ' NOTE: This modules constants are VB6 GUIDS.
    ' Since We are now interlocking 32 and 64 bit architectures we
    ' cannot have either flavor call to the other if there are API calls with GUID's
    ' in their parameters. So, VBNET should use ANY and VB6 will call to any
    ' using proper GUID's
#Region " GUID Constants "

    ' ===================================================
    ' BASE Class Assembly GUIDs
    '        -anything that does not have a GUID already
    '         and are base level objects put here.
    ' ===================================================
    Friend Const ASSEMBLY_GUID As String = "87017ED6-3235-479E-A73E-949D0EE9D7F7"
    ''' <summary>
    ''' A value in this form has 36 characters: 32 hexadecimal digits split 8-4-4-4-12 by four
    ''' hyphens, here A2430F03, 57F0, 4921, 8EB9 and 3D4951A7DADB. System.Guid accepts this layout
    ''' as written or wrapped in braces. A wrong group length, or a character outside 0-9 and A-F,
    ''' makes Guid.Parse throw a FormatException. That failure only shows up at run time, since the
    ''' compiler sees just a string.
    ''' </summary>
    Friend Const CBaseLibClassId As String = "A2430F03-57F0-4921-8EB9-3D4951A7DADB"
    ''' <summary>
    ''' Paired with CBaseLibClassId on the previous line, and holding a different value, so the
    ''' class id and the interface id can each be registered and looked up on their own. The same
    ''' pairing recurs with CSFDataClassID and CSFDataInterfaceID further down, whose values
    ''' likewise differ.
    ''' </summary>
    Friend Const CBaseLibInterfaceId As String = "06857B1A-AEC1-4EBD-8819-7E97CDD31784"
#Region "      *** INIManager Interface GUIDs ***"
    ''' <summary>
    ''' These constants, apart from IOTSystemGUID, are declared without an As String clause, unlike
    ''' the constants around them; the right-hand side is still a quoted literal in the same GUID
    ''' text form. Their names end in GUID with no underscore, a spelling that many later entries do
    ''' not use, so a reference has to match the exact name shown.
    ''' </summary>
    Friend Const INSVotingSignalsGUID = "00062AA5-14FE-4066-956D-3C32F4C8F9D6"
    Friend Const INSVoteLineGUID = "4FBFAE26-5E5C-4C55-B9F6-CF0F2CFF343C"
    Friend Const INSIndicatorGUID = "0B0F82FE-4F96-4405-B43E-7CB7143C5B87"
    ''' <summary>
    ''' INSStopInfoGUID and TypeStopInfo_GUID further down share a stem but hold different values.
    ''' The compiler accepts either wherever a String is expected, so using the wrong one produces
    ''' no error, only the other identity.
    ''' </summary>
    Friend Const INSStopInfoGUID = "C5AAB4A5-B780-4BEA-AC7B-68C27DE99CF0"
    Friend Const INSStrategyBlockGUID = "62365E7D-256A-45FA-BD37-FA269CB2118B"
    Friend Const INSMeasureGUID = "44CB62B5-52DE-4302-9307-43496613E196"
    ''' <summary>
    ''' The one constant in this group with an explicit As String clause, and the only one here with
    ''' the IOT prefix. Its position is for reading only: declaration order and regions have no
    ''' effect on what any constant compiles to.
    ''' </summary>
    Friend Const IOTSystemGUID As String = "FBE00FF2-1A41-47C2-AD83-2896F0D690E6"
    Friend Const INSStopsGUID = "02A06D10-A5C8-4F62-8C8E-4AA9CB354201"
#End Region

    ' ====================================================
    ' OBJECTs ulitmately designed to be used as callbacks
    '         MUST be COM complient to be used/received
    '         across a broker barrier or error thrown
    ' ====================================================

#Region "      *** INSSDKTesting Class ***"

    ''' <summary>
    ''' The text here is upper case. Code that compares GUIDs should convert both sides to
    ''' System.Guid first. Guid.ToString renders lowercase, so a plain String comparison would treat
    ''' the same GUID as different, while the two Guid values compare equal.
    ''' </summary>
    Friend Const INSSDKTestingGUID As String = "94CE9B82-88DC-4870-91A0-C9975C0C2964"

#End Region

#Region "      *** OT_CALIBRATOR MILESTONE 1.1 *** - added"

#Region "      *** INSAnalyzeNotify Interface ***"

    ''' <summary>
    ''' INSAnalyzeNotifyGUID and IOTAnalyzeNotify_GUID, further down, differ only in prefix and
    ''' underscore yet hold different values, so one cannot stand in for the other.
    ''' </summary>
    Friend Const INSAnalyzeNotifyGUID As String = "5FD79C08-79EA-4F68-AACE-9C17EDEAF1F8"

#End Region

#Region "      *** INSDataNotify Interface ***"

    ''' <summary>
    ''' The same holds for INSDataNotifyGUID and IOTDataNotifyGUID below: near-identical names with
    ''' different values. IOTDataNotifyTicksGUID is a third, separate value again.
    ''' </summary>
    Friend Const INSDataNotifyGUID As String = "7E0CA4E7-30E4-41F6-A9DD-D97F03AC47CA"

#End Region

#Region "      *** INSCalculations Class ***"

    ''' <summary>
    ''' Friend limits access by name to this assembly. Code in other assemblies that needs the same
    ''' text has to carry its own copy, and the copies are not linked, so an edit here is not seen
    ''' there.
    ''' </summary>
    Friend Const INSCalculationsGUID As String = "A73FAAF3-9017-47EF-A6D3-DB39FAE4CE3D"

#End Region

#Region "      *** INSMouse Class ***"

    ''' <summary>
    ''' INSMouseGUID, INSMouseCBGUID and INSMouseFormGUID sit in separate regions but follow the
    ''' same rule as the rest: each name is bound to one fixed string, and these three strings all
    ''' differ.
    ''' </summary>
    Friend Const INSMouseGUID As String = "90E2FF26-639B-49A2-8463-622ACB39DF83"

#End Region

#Region "      *** INSMouseCB Interface ***"

    Friend Const INSMouseCBGUID As String = "91CF338D-63D7-4E0E-8BA7-F4BD79722E78"

#End Region

#Region "      *** INSMouseForm Interface ***"

    Friend Const INSMouseFormGUID As String = "8C4D9870-2FA7-4C8B-B9C5-D86D8195B58D"

#End Region

#Region "      *** INSLoadSave Class ***"

    Friend Const INSLoadSaveGUID As String = "26436049-10B1-4F03-8BD8-D3C6AD39DE09"

#End Region
#End Region

    ''' <summary>
    ''' From here the constants sit outside every inner region but inside the outer GUID Constants
    ''' region, which closes only after the last control entry. A constant placed after that #End
    ''' Region would compile the same, since regions only fold the editor view.
    ''' </summary>
    Friend Const IOTTestingGUID As String = "9EE4FD31-BDF0-4B75-AEBE-9A871B0C3A45"
    Friend Const IOTVBAScriptNotifyGUID As String = "3A9C3E73-86C5-4F52-9BD4-B81A550EA885"
    Friend Const IOTWalkForwardGUID As String = "E6FAB4C8-2C8B-4E2E-A3D3-64B3C6BB251B"
    Friend Const INSBrokerCommGUID As String = "FDCC207C-E4C7-462E-9C2C-4AD08B300EB2"
    Friend Const IOTDPMgrGUID As String = "ABA29298-2CC7-456E-A97A-4635E58E59FC"
    Friend Const INSSymbolGUID As String = "B96DE3C2-C0FD-4683-B6C3-3AEB3D22D70C"
    Friend Const IOTCotGUID As String = "77AB869D-CEFC-4B97-96B7-42EC5A301651"
    Friend Const IOTCOTCommodityDataGUID As String = "FF9E7C16-C133-4714-82DC-A2DCE6C70D20"
    Friend Const IOTSeasonalityDataGUID As String = "080B874D-5770-4288-A7CF-0ED9EF538CBE"
    ''' <summary>
    ''' INSDPGUID and IOTDPGUID, a few lines down, differ only in prefix and hold different values.
    ''' Picking the wrong one compiles without error and just yields the other identity.
    ''' </summary>
    Friend Const INSDPGUID As String = "E95CB161-C24D-4257-B12E-C26F2F3FCE61"
    Friend Const INSDisplaySettingsGUID As String = "A5C1EAF7-01E2-4F41-91FD-8AF39589DBB0"
    Friend Const INSPlottableGUID As String = "3F309448-8032-4C01-85A2-08EB761422A2"
    Friend Const INSPlottableSettingsGUID As String = "B78F8D44-01AB-4DAE-B53E-735B60DB44B7"
    ''' <summary>
    ''' Values are plain strings, so code that needs a System.Guid must convert, for example New
    ''' Guid(INSINIGUID). A Const cannot hold a Guid structure, so the conversion happens at each
    ''' use unless its result is stored.
    ''' </summary>
    Friend Const INSINIGUID As String = "19B1C6E4-C7D0-48EB-858F-D37AB121A9F7"
    Friend Const INSIndicatorLibGUID As String = "CB6350D0-036A-4A13-8467-90F56356F4E6"
    Friend Const IOTRTDataGUID As String = "645BA05D-0D99-4A26-A00F-33092B38E3B0"
    Friend Const IOTDataNotifyGUID As String = "469BA31F-6AF5-4E8D-A126-51B772186E1D"
    Friend Const IOTDataNotifyTicksGUID As String = "52A58554-1A89-47AE-AC33-7A870D2F4E62"
    Friend Const IOTDPGUID As String = "5AC2735D-02F2-4B00-83E6-A43C389D276E"
    Friend Const INSTradePeriodPCGUID As String = "ADCC638E-D017-4E68-8AD8-22CD06BE994A"
    Friend Const IOTGraphGUID As String = "DB9E6DCD-FD35-4D2B-B31A-F17B7F594645"
    Friend Const IOTGraphManagerGUID As String = "34A14884-1A4E-457B-AE5A-EB7DF018B62D"
    Friend Const IOTCollectionGUID As String = "F108EC86-EDC5-43D2-A9B7-F5CB31D881E4"
    Friend Const IOTPictureGUID As String = "6E6EEFD5-F640-40CD-8ED6-C04EF79D4E8F"
    Friend Const IOTSystemPlotGUID As String = "208B8B13-20D8-4546-93C3-7145C47E8CDA"
    ''' <summary>
    ''' The Ex and V2 entries here, IOTSystemPlotExGUID, IOTSignalsExGUID and IOTProcessV2GUID, each
    ''' carry their own value, distinct from the base name beside them. A match on the base value
    ''' does not cover the variant, or the other way round.
    ''' </summary>
    Friend Const IOTSystemPlotExGUID As String = "83E36E12-459E-4403-87EE-E6580CD75608"
    Friend Const IOTSignalsGUID As String = "43893F18-5A71-4859-8113-D09DC5D75A0E"
    Friend Const IOTSignalsExGUID As String = "82D4D769-03EE-4D26-A8F6-C723344A7882"
    Friend Const IOTDownloadGUID As String = "8AA1E3B1-1EC8-46BB-8A82-D82668A7F822"
    Friend Const IOTProcessGUID As String = "F4C2A1CD-0F4B-49B2-91FE-AA59485C58A9"
    Friend Const IOTProcessStatusGUID As String = "C2E50F4C-5C9B-4DF7-A64B-A8687DDF4595"
    Friend Const IOTProcessV2GUID As String = "AA656376-CA33-4C0D-AA25-FBC2E4620C2F"
    Friend Const IOTRealTimeV2GUID As String = "0E752EC0-A49D-481D-81CF-7E11F534EB34"
    Friend Const IOTRealTimeClientGUID As String = "CFAC4F2D-3C46-4F92-83A6-E70B84379473"
    Friend Const INSTimeZoneMgrGUID As String = "72CE4FA8-7C53-49E2-A352-FC883D233930"
    Friend Const INSTimeZoneGUID As String = "FCA5378A-B2A1-4DF8-B8D5-C596436240CD"
    Friend Const INSChartGUID As String = "C48394B4-2DC6-478E-9318-9D0AA5EAC88F"
    Friend Const INSChartMenuEventsGUID As String = "17598C78-472A-4045-AAD4-4F6B8E9D1694"
    ''' <summary>
    ''' Named with the enu prefix and no underscore, although it sits among interface-style names.
    ''' Nothing here refers to another constant, so entries can be moved or regrouped without
    ''' changing any value.
    ''' </summary>
    Friend Const enuChartRightClickGUID As String = "DEAFA25F-34B7-4909-8A1E-898A707E93E9"
    Friend Const IAccount_GUID As String = "5795C1CB-F1EF-4B97-A46B-D0BC56B9CA08"
    Friend Const IAccountCollection_GUID As String = "D6AEBD34-855D-4E94-8D57-2900DBEC2C3B"
    Friend Const IAccountEventsNotify_GUID As String = "0DB14A25-DBF2-437D-B648-A934E1E52EED"
    Friend Const IAlert_GUID As String = "A9CCED72-78CD-4812-B035-37BDEA636E5F"
    Friend Const IAlertManager_GUID As String = "F4F29211-0EB9-4913-A995-41FC244FC563"
    Friend Const IAlertNotify_GUID As String = "512F30E1-57CD-4371-BD86-64141142863D"
    Friend Const IFulcrumNotify_GUID As String = "08F0D774-7955-4286-A8C3-6AE7E86D50FC"
    Friend Const IAnalyze_GUID As String = "D00233E2-4A6D-4A22-AFDE-0FCAFAEE59F7"
    Friend Const IAnalyzeManager_GUID As String = "34349095-AA63-47CE-85EA-DF17F6A629E1"
    ''' <summary>
    ''' Each interface name and its Collection counterpart, such as IBrokerClient_GUID and
    ''' IBrokerClientCollection_GUID, get separate values. The collection entry is not derived from
    ''' the item entry, so neither can be computed from the other.
    ''' </summary>
    Friend Const IBrokerClient_GUID As String = "4A27161E-7764-4D5E-B8C6-BDC9FC5408B8"
    Friend Const IBrokerClientCollection_GUID As String = "91A0B24F-ECBA-4247-82AE-C227F6489429"
    Friend Const IBrokerEventsNotify_GUID As String = "865F0E92-767F-4EF2-B8C5-8AE8CD9FEE24"
    Friend Const IBrokerManager_GUID As String = "716C3D6B-C41F-4749-8107-1ED188004835"
    ''' <summary>
    ''' ITelvoDexager_GUID, like IOTLanbeTro_GUID and ILanraFen_GUID further down, is referenced by
    ''' its exact name. Const names resolve at compile time, so a misspelled reference is a build
    ''' error rather than a runtime failure.
    ''' </summary>
    Friend Const ITelvoDexager_GUID As String = "79A06206-56D0-4151-8B6D-C4810513E516"
    Friend Const IGameControl_GUID As String = "E235C2C1-92EB-4A7A-BE5E-109AF58A332F"
    Friend Const ILabControl_GUID As String = "D6D3BD38-467C-41D2-B7CF-AB81A015B20F"
    Friend Const INSBrokerage_GUID As String = "5BAAD3A6-D23F-47DA-B0CC-CDFBE900A347"
    ''' <summary>
    ''' VB identifiers are case-insensitive. A new constant whose name differs from an existing one
    ''' only in letter case, say inscollection_guid, is a duplicate declaration and will not
    ''' compile.
    ''' </summary>
    Friend Const INSCollection_GUID As String = "55C62D4B-6D1A-4DAF-ADA0-511DE9F09604"
    Friend Const INSGenericCallback_GUID As String = "0C4C76A9-6329-4026-AB73-B6B40B1A174E"
    Friend Const IOrder_GUID As String = "402A7E96-9C05-412F-A32C-5F52C3D055DE"
    Friend Const IOrderNotification_GUID As String = "CC2A34A8-31BC-4F7B-AC50-C586548C9E6F"
    Friend Const IOrderNotificationCollection_GUID As String = "B3201F36-B6A7-450E-8217-619B148E9BC8"
    Friend Const IOrderSupport_GUID As String = "54700243-2218-4FA2-8F56-1311EF65AB9C"
    Friend Const IOrderCollection_GUID As String = "224A557C-A7A8-49A8-9AD8-324B63C2754C"
    ''' <summary>
    ''' Each use of a Const is replaced by its literal when the using code is compiled, so editing a
    ''' value here changes nothing in binaries already built. Because every member is Friend, only
    ''' this assembly's own code picks the change up, on its next build.
    ''' </summary>
    Friend Const IOrderEventsNotify_GUID As String = "BDC105CA-9CCD-4572-80F7-FF37E7603C11"
    Friend Const IOrderHistoryList_GUID As String = "C229BF34-F828-4613-AFF2-B8539C51E7C0"
    Friend Const IOTAnalyzeNotify_GUID As String = "A700DF98-ED55-4E34-9343-1967274A2603"
    Friend Const IOTGraphNotify_GUID As String = "57DAE74F-67D3-4EB3-A527-27EFB6DE3A61"
    Friend Const IOTLanbeTro_GUID As String = "42ACB72A-C1FE-4130-94C3-2389963B6830"
    Friend Const IOTUIDataServer_GUID As String = "395F62AB-BB65-4335-A436-895351E68EC4"
    Friend Const IOTUtility_GUID As String = "6B1AE4CC-C12F-449B-8CEC-A276FBC75F37"
    Friend Const IOrderNotificationEventsNotify_GUID As String = "D297DBE6-C12E-4E95-97E4-5C4D90261E6C"
    Friend Const IPosition_GUID As String = "8F8C4064-D30B-4D44-86AF-BA18843A6A75"
    Friend Const IPositionManager_GUID As String = "38CDFCF6-3678-470E-9A05-868A55616486"
    Friend Const IPositionCollection_GUID As String = "68FB3B32-06C3-4C6F-8A7C-812082C2197A"
    Friend Const IPositionHistCollection_GUID As String = "73D4780B-0F1D-4219-819D-BB879C8377CF"
    Friend Const IPositionEventsNotify_GUID As String = "44DB6E7C-8E50-4848-89EB-CEDDF4245C18"
    Friend Const IQuoteEventsNotify_GUID As String = "E9A9AF4E-03B4-4F75-9748-661C9FAF1B27"
    Friend Const IQuoteManager_GUID As String = "AF222D66-765E-4066-B065-14B68A187B28"
    Friend Const IRoute_GUID As String = "9AF45886-B144-408B-A4E4-DF152FD5F455"
    Friend Const IRouteCollection_GUID As String = "5C849D2F-B450-4E45-8216-6AB1DD018801"
    Friend Const IRTManagerEvents_GUID As String = "835DBAD7-E835-4140-A56A-F504AE540072"
    Friend Const IFulcrum_GUID As String = "30D6FACD-A7C3-407D-AA84-38C79F60F0FF"
    Friend Const IFulcrumManager_GUID As String = "F193F0A7-720A-4CA5-B208-3CB95CB82CFD"
    Friend Const IMoneyZoneModuleBase_GUID As String = "F2639F06-9BD8-401D-B73E-1173CD04829C"
    Friend Const ISeasonalityModuleBase_GUID As String = "871240F2-87C2-4AAC-9EC4-6FEC8FE8B0FE"
    Friend Const ITradeCondition_GUID As String = "3857FEC7-AD55-4005-A5BB-66EF03E6E303"
    Friend Const ITradePlan_GUID As String = "3B650B7B-74AE-4910-AB59-7D2F39790216"
    Friend Const ITradePlanTemplate_GUID As String = "90CB3738-D902-42B9-91BD-827644FB8063"
    Friend Const ITradePlanManager_GUID As String = "1F70A58D-AC3A-4921-A752-E213C73397CE"
    Friend Const enuInvestmentMethod_GUID As String = "7BA86519-7676-4F83-B551-1AEE2D8C9489"
    Friend Const ITradePlanOrder_GUID As String = "ED3BDCBB-C401-405F-B428-ACB20A6667B7"
    ''' <summary>
    ''' ITradePlanState_GUID and TypeTradePlanState_GUID, further down, share a stem but hold
    ''' different values. So do the Virtual, Fulcrum and Order variants listed with the latter; each
    ''' name maps to its own string.
    ''' </summary>
    Friend Const ITradePlanState_GUID As String = "12432D43-B02C-418D-9F8F-F5962ED35442"
    Friend Const ITradeStep_GUID As String = "9B77DCCA-F079-41E7-8BDE-778D64DFE115"
    Friend Const ITradePlanEventsNotify_GUID As String = "7C561803-CC79-4B1A-86BF-DDAD5FD32A75"
    Friend Const IWindowInfo_GUID As String = "FD8ED395-C99C-4ACA-8F1B-D3E2B1A57E78"
    Friend Const IDataStoreResult_GUID As String = "09A8DF08-C5B3-40B9-BAD4-8C2533705D2D"
    Friend Const IProfitData_GUID As String = "8C14EA8D-C4D7-4E7A-A866-AA5713E885A2"
    Friend Const ICommandProcessor_GUID As String = "B7FBEE73-2CBE-47B4-A5D5-BA218E8B8B81"
    Friend Const IOTListBoxOwnerDrawn_GUID As String = "4298B9EA-83F7-4472-BE61-BA07A39202C2"
    Friend Const IWorld_GUID As String = "F549144A-2AC3-4B09-8924-8FCEBDC2F67E"
    Friend Const ILanraFen_GUID As String = "127D4215-433A-44AB-8EF1-D046A7A8DE53"
    Friend Const IDataServer_GUID As String = "3F1073CE-72B8-4AD9-B557-D4DB48DFEE3B"
    Friend Const IEasySetupManager_GUID As String = "8FE6E4FF-3284-4275-B4D6-6B6DBE43ED8C"
    Friend Const IEasySetup_GUID As String = "935A1C5B-8984-46A0-9310-6A829640B4C5"
    Friend Const IEasySetupColumn_GUID As String = "0C0CCA15-703F-41CF-9AE0-324A32283683"
    Friend Const IDynamicTrendManager_GUID As String = "CB25B664-3E81-4F71-BA41-EBA51DA66574"
    Friend Const IDynamicTrend_GUID As String = "79340A2E-7D95-4BDC-A242-D114D6B9336E"
    Friend Const IOptionContract_GUID As String = "CAED8B25-7C8C-44BF-8D69-C02FA1CAC700"
    Friend Const IOptionable_GUID As String = "11B14395-C9EB-495F-B724-C3A65C4B8BD1"
    Friend Const IOptionsManager_GUID As String = "D4A2CBD1-3EFF-4AE7-9CE6-8664B5E1F7A6"
    Friend Const IOptionFinderSettings_GUID As String = "7F3DA69D-F273-473B-818C-BC93BDA54194"
    Friend Const IOptionSearchSettings_GUID As String = "2D15F2F9-E340-4C97-9F8E-93D018A36B68"
    Friend Const IOptionSearchEquivalency_GUID As String = "FD585693-BC9A-4820-B308-171292FDC6CA"
    Friend Const IOptionSearchDistance_GUID As String = "9575B323-E7A3-443D-BB01-729ECB2EDC3D"
    Friend Const IOmniDataDownload_GUID As String = "F3920855-8848-434A-8D65-41845EFDE7DF"
    Friend Const IOmniDataBatchDownload_GUID As String = "5A63E554-54B7-44BB-A9AA-C7125050A903"
    Friend Const IPairTraderModuleBase_GUID As String = "53DEBF78-1C03-47C6-930C-3EA9F6C0658F"
    Friend Const IPeriod_GUID As String = "02355FD1-25A3-4C70-BCB5-C5C373557183"
    Friend Const IDSSManager_GUID As String = "8575A314-16B2-4F74-A40A-36EDD85FD8C5"
    Friend Const IStrategyRunnerManager_GUID As String = "1F16A7AD-6479-46A1-8DC2-F8BC9E0322F0"
    Friend Const IStrategyRunnerSubscriber_GUID As String = "A5FA3209-AFBB-4C8B-B125-AC64CD3D3C18"
    ''' <summary>
    ''' Second class id/interface id pair, after CBaseLibClassId and CBaseLibInterfaceId, and again
    ''' the two values differ. Here ClassID and InterfaceID are capitalised differently from the
    ''' first pair; VB name matching ignores this, but a case-sensitive text search does not.
    ''' </summary>
    Friend Const CSFDataClassID As String = "03FFCF92-DA12-4FD8-98CE-637018AD1B25"
    Friend Const CSFDataInterfaceID As String = "132CD6A4-E038-49F7-AA02-435A0B3D9C82"
    ''' <summary>
    ''' A long run of names starting with enu or enum begins here. Both spellings occur, for example
    ''' enuMode_GUID and enumNotifyPriority_GUID, so a text search for one prefix misses entries
    ''' with the other.
    ''' </summary>
    Friend Const enuAccountValues_GUID As String = "2196E32B-D440-44E3-86CE-310FC18A0CCC"
    Friend Const enuBarPos_GUID As String = "05801521-ED02-4B84-82D0-00D0A8D4277D"
    Friend Const enuBrokerService_GUID As String = "9112CB3F-7354-4C01-87BF-BE61C85322EF"
    Friend Const enuBasketType_GUID As String = "755ECD45-D5EB-470B-B918-A81E1F9DEC12"
    Friend Const enuBoxStyle_GUID As String = "2054F37E-333C-48D2-9F26-4888EB36D895"
    Friend Const enuCalculationMethod_GUID As String = "F327B51F-5C13-4114-A745-3873ED8D1CED"
    Friend Const enuBrokerHistory_GUID As String = "111CF8B2-96AE-4671-B10E-6EB606256819"
    Friend Const enuCalculationType_GUID As String = "DE052D44-ADBB-47E6-896E-57A57462DB27"
    Friend Const enuChartColorScheme_GUID As String = "E3DE0067-EC33-4197-ABF8-45D92FE22E6C"
    Friend Const enuChartField_GUID As String = "B0DBC1DA-8CAC-4698-8599-368A60D615EF"
    Friend Const enuDataChangedType_GUID As String = "65435D16-5066-49F4-8F11-0DCAF88AB3C8"
    Friend Const enuDPCalculationType_GUID As String = "7FA2EA9C-F27E-4D8E-84B2-DE54BF73A4FD"
    Friend Const enuErrorCode_GUID As String = "946D695A-E0A4-43F9-AB26-31C124D20441"
    Friend Const enuFieldType_GUID As String = "412F12BE-DBD0-4230-AFEC-2382D423686B"
    Friend Const enuGraphProp_GUID As String = "AE909855-71FC-41A2-9107-CEFC0DFCC058"
    Friend Const enuGraphType_GUID As String = "FA0B4197-2AB9-4654-AA8B-B70684A4BE99"
    Friend Const enuAITrain_GUID As String = "8932CC12-C612-4134-8FCB-E4AA698B205C"
    Friend Const enuChartType_GUID As String = "084331FA-712F-4B69-94C0-7731A28F289C"
    Friend Const enuTargetMethod_GUID As String = "5FAD09C0-9778-4D59-A325-14AE5A5BE0B4"
    Friend Const enuTargetMode_GUID As String = "C43B0E53-ADD1-4121-AFD7-D7F44B94652E"
    Friend Const enuDirection_GUID As String = "3AC3BBCD-9DF5-4368-90F2-1A83D29CAE47"
    Friend Const enuDPConfirmation_GUID As String = "BA68BF5C-5694-47EE-8841-9D71554FC8B0"
    Friend Const enuField_GUID As String = "C354EB8B-EFB1-4AB4-8CA8-58640CB2DA1E"
    Friend Const enuFillStyle_GUID As String = "A526252E-91AD-436B-AB31-4988D5FCC308"
    Friend Const enuKeyMasks_GUID As String = "8491D84A-6112-40C4-837D-9DEBEFE24BE0"
    Friend Const enuLineStyle_GUID As String = "9222CF2C-572E-4B7D-951D-2508A2CB6673"
    Friend Const enuLockType_GUID As String = "6085D14F-2AE4-408F-A0B4-FC27F5FE9B96"
    Friend Const enuIndicatorType_GUID As String = "E6C549A5-EF15-4B8E-A478-F60BD530B7F6"
    Friend Const enuLineFlags_GUID As String = "AEEE11C0-04D9-4B0F-A3E6-B08C5D0519FE"
    Friend Const enumAcceptableSignals_GUID As String = "4A24960B-B08C-4759-A79C-B06562DFCE9B"
    Friend Const enumCalculationArrayType_GUID As String = "7F19297A-DFFD-45BF-A9EC-076CA9DF2A5F"
    Friend Const enumNotifyPriority_GUID As String = "66BA6D5E-C525-4A4D-9CAA-325023D1F8FE"
    Friend Const enuMode_GUID As String = "19A3342A-6593-4B01-8310-571B1E37B3BD"
    Friend Const enuMouseButtons_GUID As String = "0EF21C61-2FE2-4411-A79F-A58B90C0A559"
    Friend Const enumShutdownMethod_GUID As String = "E9D4751C-73B5-4CF0-AFC1-CA6950497912"
    Friend Const enuNeuralNetworkPass_GUID As String = "2423E1B7-4A13-4D6D-91B5-8044CAF613DC"
    Friend Const enuAnalyzedStrategies_GUID As String = "BABAAA59-5976-45FC-9297-3BC7E7652284"
    Friend Const enuOrderModification_GUID As String = "316D4B61-B525-45A9-A66C-9542F34C4A3D"
    Friend Const enuOrderTransactions_GUID As String = "D4123CA5-C5AA-4DED-8DD1-8F2D54538F82"
    Friend Const enuMousePointers_GUID As String = "BB655FDB-4832-49CB-911B-F97CC4E3569C"
    Friend Const enumVBAScriptType_GUID As String = "905BD154-9268-4A96-BAC4-8B86C16E28AF"
    Friend Const enuNSTimeZone_GUID As String = "A355D76E-1D6B-4089-B5C8-6E372C2FFCF8"
    Friend Const enuParamType_GUID As String = "992C44E8-F3CB-4885-A600-F818A3289C53"
    Friend Const enuPatternPower_GUID As String = "188A0360-49AC-4B42-831A-58975942AE80"
    Friend Const enuPCDChartZone_GUID As String = "8B041EA9-9859-4FAC-A734-B72F4775BAFB"
    Friend Const enuPCDGraphMode_GUID As String = "62D4C43B-007B-4E49-91B8-00D848E6ECB1"
    ''' <summary>
    ''' A new entry needs a newly generated value, for example
    ''' System.Guid.NewGuid().ToString("D").ToUpperInvariant(), which gives the same 8-4-4-4-12
    ''' upper-case layout used here. Copying an existing value and changing a digit risks matching
    ''' one already in the list, and the compiler does not detect equal values under different
    ''' names.
    ''' </summary>
    Friend Const enuPeriodicity_GUID As String = "CE3DF102-2D48-459D-A1D3-CF4432299BC4"
    Friend Const enuPlotScale_GUID As String = "7881B9F2-A0AF-4E1C-8CDD-37861C34DD98"
    Friend Const enuPriceScalePosition_GUID As String = "E59EF863-6C8A-40AF-AE75-9C60514C1DD0"
    Friend Const enuPriority_GUID As String = "4884A515-47EE-45A2-9E9D-8F01859F561D"
    Friend Const enuReportTypes_GUID As String = "B4D1FE61-2267-402C-9EF9-1318D2B19FFF"
    Friend Const enuPlaceOrderResult_GUID As String = "3F0CFD40-F3D1-4CC6-9AFD-5F4944927776"
    Friend Const enuPCDDrawMode_GUID As String = "8F0B30C2-BD88-414E-AA5A-5B12F1A785F1"
    Friend Const enuPlotType_GUID As String = "D111336A-F93D-4610-93A0-84C967A02AEC"
    Friend Const enuRecalcChart_GUID As String = "48B4348F-A45E-4DE2-9BF1-8A0B7041B5FA"
    Friend Const enuRTStatistic_GUID As String = "CB3522FB-84B2-4CB5-B47B-F7164169FA7C"
    Friend Const enuService_GUID As String = "960000DE-2D26-4DC2-A7B0-692F030D12F0"
    Friend Const enuSignalSign_GUID As String = "3408B282-3396-4EA3-9B79-2906681E754F"
    Friend Const enuSymbolClass_GUID As String = "4AA749F7-A375-4588-B634-D7E0F56C0DF3"
    Friend Const enuSystemClass_GUID As String = "37502477-A32F-40EA-96DD-4B5A8432CA42"
    Friend Const enuTerm_GUID As String = "F15A0592-A126-4F0D-9238-B7027B02F38A"
    Friend Const enuSystemSignalsMethod_GUID As String = "2231FBE1-074C-4C88-B278-5FD8DCCADEC6"
    Friend Const enuTextAlign_GUID As String = "37AE184F-069E-4F0C-ADCC-01A6F7D158F8"
    Friend Const enuTrackType_GUID As String = "2BB21603-CB52-4852-A3EA-A0E33B3EE286"
    Friend Const enuVotingStrategy_GUID As String = "50D91604-72D3-4978-AEDF-7F2D210D966F"
    Friend Const enuZOrder_GUID As String = "732E847A-A80D-430D-9C10-9D83D60D88C9"
    Friend Const enuOrderTimeFrame_GUID As String = "68934FF8-0055-4244-AD02-1C9B91216054"
    Friend Const enuPatternDirection_GUID As String = "A1C948FD-486D-4576-AB43-8459A401E070"
    Friend Const enuPatternType_GUID As String = "6E991010-E761-4202-B1F1-544C37003F16"
    Friend Const enuPCDPalette_GUID As String = "A22B5482-3C14-496D-8224-8CBA8F392EE8"
    Friend Const enuPriceUnit_GUID As String = "9BEB5D41-8C2B-4189-A8A2-7CE0CACD18C0"
    Friend Const enuMoneyZoneUnit_GUID As String = "F603FA7F-2B0D-4601-BC4D-19B2A897549D"
    Friend Const enuMoneyZoneHistorical_GUID As String = "CF96CCAB-92F3-4D0E-A71B-2E7C4ABE8892"
    Friend Const enuRTStartup_GUID As String = "EA93B0DD-6F28-4BF0-8A06-25C5FF0BA455"
    Friend Const enuSignals_GUID As String = "5F658848-7FAD-4302-8E5C-B373AE93A0A9"
    Friend Const enuSymbolType_GUID As String = "180BC641-80A5-4A89-BC7B-B9CFE6F2DC7F"
    Friend Const enuSystemPlotType_GUID As String = "FB05374B-47FD-4A2E-A6A2-F2E3A2D81CC1"
    Friend Const enuTextFormat_GUID As String = "C3B91E41-871F-4D19-83FD-FCE75EE8913D"
    Friend Const enuVBACompileProject_GUID As String = "5FB396CF-1435-4758-AE88-F9F68AAE7EBA"
    ''' <summary>
    ''' ScrollDirection_GUID, and GivenProperty_GUID a few lines down, carry no enu or Type prefix.
    ''' Prefixes are only part of each name and change nothing about how the constants compile or
    ''' can be used.
    ''' </summary>
    Friend Const ScrollDirection_GUID As String = "C70B38FE-2F52-4EC7-ADB0-5C2FDAC99A73"
    Friend Const enuRTStatusCode_GUID As String = "E7911E54-5A1D-44A8-AE5F-DA30B47721C7"
    Friend Const enuStops_GUID As String = "6999EA2C-2B01-46C0-A87F-C531B74268EA"
    Friend Const enuSystemPalette_GUID As String = "0FA42466-98AB-4FEC-A0C5-4AB3496D69AA"
    Friend Const enuTestPeriodType_GUID As String = "0B56C509-FF3E-496A-85E4-7C7C886596F7"
    Friend Const enuUnitType_GUID As String = "A1B7DC93-119C-4A94-9A6F-DE65D6B1C986"
    Friend Const GivenProperty_GUID As String = "34EF7460-EFF8-445F-9A9C-92E088C6F316"
    Friend Const enuGlobalCurrencyIndicator_GUID As String = "EB6A41C1-CC98-49BB-A60F-B57CACF4540A"
    Friend Const enuAccountType_GUID As String = "8173641A-9F44-4291-95E1-48F7AE5C3708"
    Friend Const enuAlertStatus_GUID As String = "D5F04FB1-52C9-49F8-A7E3-9AA7A82085DD"
    Friend Const enuAlertType_GUID As String = "BB32EBA0-5BF9-480E-B1FC-3141C737C35E"
    Friend Const enuAnalysisChangedType_GUID As String = "14319AD3-200F-487A-A9D2-878D81E9515A"
    Friend Const enuCheckState_GUID As String = "F6E67E68-504D-497D-AAB9-ED4E595BF1E1"
    Friend Const enuCommissionReference_GUID As String = "652321A9-B1B1-4D68-A79F-F92D65044DDA"
    Friend Const enuBadTicksFilter_GUID As String = "96126B74-E887-4AD0-A2B5-018B9C6AE8F4"
    Friend Const enuTemplateTarget_GUID As String = "BC6E9C4E-D97A-4360-9188-5AF6C5647A6D"
    Friend Const enuOptionsClass_GUID As String = "F72FE03B-92AD-408F-8E1C-B2D08C47C58C"
    Friend Const enuConditionType_GUID As String = "8A4B7401-4541-4F5A-B193-2708B6179D55"
    Friend Const enuEntryType_GUID As String = "5C9FDC77-F800-4CAE-8F88-F422C9937EA5"
    Friend Const enuMarketSide_GUID As String = "01E70079-67B0-4A7A-99F0-37E77294E3C0"
    Friend Const enuFulcrumTradeRule_GUID As String = "276A29F7-B47D-4A06-8FBC-339721E8C16C"
    Friend Const enuFulcrumArmedRule_GUID As String = "773E109D-34D7-485B-B2A7-4300A79D740E"
    Friend Const enuFulcrumTradeCondition_GUID As String = "3291725F-207B-45E1-AD79-59928C241343"
    Friend Const enuFulcrumState_GUID As String = "2257B3EF-C1DA-4347-8544-D73032F68A4F"
    Friend Const enuOrderAction_GUID As String = "B76C9C3F-08FC-4D58-820A-D088CD0B445A"
    Friend Const enuOrderEvent_GUID As String = "58BD74BC-67B3-49D6-B160-E79D95233B3C"
    Friend Const enuOrderType_GUID As String = "8C86197F-0337-416C-9C0A-A59450BEB653"
    Friend Const enuOrderClass_GUID As String = "6944ECE2-A219-4646-ACB7-8C9ED0058AFC"
    Friend Const enuOffsetDirection_GUID As String = "651844D8-B849-489B-9C94-4E7FC5A1F9A7"
    Friend Const enuOffsetUnit_GUID As String = "62D45DF6-794C-4E7C-AB18-A2386A62C7A6"
    Friend Const enuSDKCollectionType_GUID As String = "25D5B9C6-379C-4CAC-836D-148F7674F6FC"
    Friend Const enuTaxType_GUID As String = "68B7A32F-4721-4275-930D-8FCD90059CCB"
    Friend Const enuTimeInForce_GUID As String = "D7CEFA45-7A49-4BC8-B058-E8DB79DD797A"
    Friend Const enuTransactionType_GUID As String = "8D96206B-4DEC-4CBE-A39F-884F3295A9F4"
    Friend Const enuTSType_GUID As String = "B986FF0D-9B0E-44D1-AB5D-ABCB8C6FBFD3"
    Friend Const enuValidationError_GUID As String = "83AEB13C-9415-4BD5-9D03-3164797F5AA8"
    Friend Const enuVirtualType_GUID As String = "D479F54E-D8ED-4B8A-97DB-555CF8D498C0"
    Friend Const enuSimulationPeriod_GUID As String = "2F34994B-B30E-4857-B191-4AE8B90628C5"
    Friend Const enuSymbolSource_GUID As String = "6FD1D1D6-2445-4A6A-BD53-24AC74EC0D95"
    Friend Const enuAllocationMode_GUID As String = "091A487F-7812-4563-BD89-8D98F29B3089"
    Friend Const enuPositionUnit_GUID As String = "14A16E86-58AE-47A0-9FF7-69E96033F9D4"
    Friend Const enuCommandId_GUID As String = "D4CB2C63-105E-4FC5-914C-E28CD250FD81"
    Friend Const enuDrawCommand_GUID As String = "A26BF268-B208-434E-9E4C-F6391BDBFA4C"
    Friend Const enuProfileMode_GUID As String = "239E9AF6-30F2-4897-A3D2-43EE754FDDB4"
    Friend Const enuProfileType_GUID As String = "114B556F-F45B-4F04-BAA0-7EA6EFEC44B7"
    Friend Const enuEntryCalcOptions_GUID As String = "3FC00B02-F030-4F90-A16E-F70811AF31F5"
    Friend Const enuOwnerDrawn_GUID As String = "13F71E5C-48B6-411E-AC60-06CC18327C75"
    Friend Const enuScanList_GUID As String = "50012990-C72C-4884-8A0E-88939C90A027"
    Friend Const enuSymbolCommand_GUID As String = "A08F1761-CD1D-4250-A8D9-C1BB64855484"
    Friend Const enuSymbolTestPriority_GUID As String = "B2DB8F18-ACC7-41BB-A17A-6C8439420224"
    Friend Const enuProcessRequire_GUID As String = "DAAF3931-7281-4D7F-AD21-CA258B631E33"
    Friend Const enuOptionTargetType_GUID As String = "A21CA64A-6844-404D-951B-933E90E27BA6"
    Friend Const enuOptionFinderDirection_GUID As String = "8C430815-ACA7-452E-B7FC-D0A903CA9D73"
    Friend Const enuOptionSearchObjective_GUID As String = "AAC90FF7-1397-4373-87ED-F7133ABFF41D"
    Friend Const enuLegOperator_GUID As String = "2906B7CC-93AF-4711-B289-3EF0317727D7"
    Friend Const enuReleaseType_GUID As String = "D04E603F-07D3-4882-9424-1D90AC52E0E2"
    ''' <summary>
    ''' Names with a Type, t or T prefix start here, for example TSTATS_GUID, tTrendLine_GUID and
    ''' TypeOrderRec_GUID. Since VB matches names without regard to case, a reference written as
    ''' Tstats_GUID still resolves to TSTATS_GUID.
    ''' </summary>
    Friend Const TSTATS_GUID As String = "BE43E92D-8F29-42A4-BB6A-503F7086A17E"
    Friend Const tTrendLine_GUID As String = "1A26710F-EEEA-4603-B386-820CD5D7ADB3"
    Friend Const TypeOrderRec_GUID As String = "0ECC2D46-FADB-4E98-B554-60A09D00A294"
    Friend Const TypePatternData_GUID As String = "0A68487B-92FB-423A-BEE9-686E57530F05"
    Friend Const TypePlotTemplate_GUID As String = "69494EA5-2ABA-4545-AE22-EFCE5AD63192"
    Friend Const TypeSymbolInfo_GUID As String = "64F0FBC1-0B9E-462C-8B4D-A6AFD655AF2F"
    Friend Const TypeResult_GUID As String = "338F003E-0257-4496-AB8A-694ED1DA51FA"
    Friend Const TypePatternResult_GUID As String = "AE315CD1-A48D-41C3-8469-2196A8C1F8A4"
    Friend Const TypeAnalyzeSettings_GUID As String = "17564E37-216D-4970-87AE-7729B720060E"
    Friend Const tSymbol_GUID As String = "2A8AA1E6-2087-4261-B091-BD2C6082FCE0"
    Friend Const TypeSysStats_GUID As String = "69F83008-B156-4FAC-9F1C-5F2ADF3B35F2"
    Friend Const TypeTradeCommissions_GUID As String = "FB444450-9060-4319-913A-6C062C24606D"
    Friend Const TypeAccountTransaction_GUID As String = "F215513F-79E6-4B37-9352-B02EB92A3AD6"
    Friend Const TypeAccountCommission_GUID As String = "73A760BF-5114-4BE1-8A01-68370CA2E348"
    Friend Const TypeLevel2Quote_GUID As String = "E25D7FA4-AEC0-4DC4-8C5A-2FC1BC131E15"
    Friend Const TypePositionTransaction_GUID As String = "5B262C09-312A-4678-8BE3-243C6EE1F1C8"
    Friend Const TypeQuote_GUID As String = "763A0E75-7CFB-40F0-8050-0F920711E95A"
    Friend Const TypeTradePlanState_GUID As String = "66CC8CEC-AC36-493F-B996-C8A102D04BA9"
    Friend Const TypeTradePlanStateVirtual_GUID As String = "82820795-FC8D-4753-A54A-A69538602F66"
    Friend Const TypeTradePlanStateFulcrum_GUID As String = "58407FB2-14AF-4B2C-A6BB-A20BFE9F9985"
    Friend Const TypeTradePlanStateOrder_GUID As String = "BC8BEECF-65B2-437A-819A-800EA1C01767"
    Friend Const TypeTSQuote_GUID As String = "75E55230-32DC-4C81-BCF1-6F2828246488"
    Friend Const TypePlaceOrderDetails_GUID As String = "FBACE53C-6C27-49F9-85DF-CA9D86BD8844"
    Friend Const TypeExitInfo_GUID As String = "E8368DC8-2942-4F33-9050-38E61D5A310C"
    Friend Const TypeStopInfo_GUID As String = "DAFDC6DD-427B-4E72-8076-8BFF2AFA5D2C"
    Friend Const TypeSimulationParams_GUID As String = "3DE2200C-0918-465E-8BA7-46B631172489"
    Friend Const TypeHotStrategyFinderSettings_GUID As String = "630FC324-76E4-440C-9B0C-7D2A70B8F52D"
    Friend Const TypeStrategyRecord_GUID As String = "46AAA82B-CC76-4A14-AEB0-9ABA08EEDBEC"
    Friend Const TypeHotStrategyFinderStats_GUID As String = "134A990F-D0F5-4108-90D8-B52625DE5F1E"
    Friend Const TypeHotStrategyFinderResults_GUID As String = "CC7ABF3A-247C-4C3B-B65B-4CF2C1494D19"
    Friend Const TypeHotStrategyFinderBin_GUID As String = "5969591F-A80F-4E61-9487-A3C789BFBB88"
    Friend Const TypeHotStrategyFinderRunResults_GUID As String = "2C70A990-09AC-42A4-8E4E-EDB6F01A396A"
    Friend Const tScale_GUID As String = "738EBACC-E691-41AE-A652-04AEF2D7A660"
    Friend Const TypeUserScale_GUID As String = "F5679394-1F55-4C2E-B51C-30288E027B2E"
    ''' <summary>
    ''' Names starting with C follow, like CBaseLibClassId near the top but with the _GUID suffix.
    ''' Suffix style varies across the module (GUID, _GUID, ClassId, InterfaceID), so a reference
    ''' must use the spelling declared here.
    ''' </summary>
    Friend Const COrderStrategy_GUID As String = "E1D5978D-0123-4769-8B6A-FB69BBB0457A"
    Friend Const COrderTradePlan_GUID As String = "0B789559-0EF3-463C-9340-B982DFE2BFAF"
    Friend Const CEquityParameters_GUID As String = "7A4CEB18-D3EC-4D13-AE20-02988CA4CD92"
    Friend Const CEquityOrder_GUID As String = "C166E3CF-B327-4D2D-9BE7-55F32605A748"
    Friend Const CEquityStatistics_GUID As String = "B455BB70-014F-445D-BD33-A8745802EC03"
    Friend Const CEquityRunDetails_GUID As String = "A36B751F-270B-4ABC-BDE9-4B483CB37CC9"
    Friend Const CEntryDetails_GUID As String = "DAE4D52C-8C7D-4F2B-B087-1C24DD8CB7C1"
    Friend Const CChromosome_GUID As String = "40C9CF07-8B6C-479D-99F2-08CE1ACB5354"
    Friend Const CPNFBox_GUID As String = "4FDC412F-61E9-443F-A9D8-BBEA16C664C2"
    Friend Const CPNFColumn_GUID As String = "0A1440DC-E52F-4F45-BB6B-763F5A3EFBBA"
    ''' <summary>
    ''' From here enu, Type and type entries are interleaved again. Grouping is not enforced, so
    ''' scanning one prefix block is not a reliable way to check whether an entry already exists
    ''' before adding one.
    ''' </summary>
    Friend Const enuGroupVotingMethod_GUID As String = "F9C5E802-A4D6-4B60-A52F-0139F0D1A3AD"
    Friend Const TypeGroupTraderSettings_GUID As String = "AE3BD504-4102-4314-8073-C940A10A2032"
    Friend Const enuTrendlineProp_GUID As String = "736CC4BA-9A10-4A6F-8893-C3D973D35EDA"
    Friend Const enuFulcrumProp_GUID As String = "6CB4212E-6BD5-40C1-AD00-926FCA0B619C"
    Friend Const TypePoint_GUID As String = "9230A069-8CAB-4AF7-A61C-C0C29ED1599D"
    Friend Const t_RTFieldChange_GUID As String = "21443EBF-84BC-42FD-99A7-0B02BC233F68"
    Friend Const TypeBarInfo_GUID As String = "10871A43-740C-441E-BC9B-835F8798ED46"
    Friend Const TypeQuoteInfo_GUID As String = "3B2E1BC3-56C5-4A60-BC42-C5764F9978DE"
    Friend Const enuChartSpeed_GUID As String = "E33B7337-FD9B-4700-8577-1B97B3886D1D"
    Friend Const enumRunType_GUID As String = "EE05636F-BAC6-488A-8DFD-1C784EC2695D"
    Friend Const enuTradeTypes_GUID As String = "F0380423-C0B3-49F5-96DE-DB254B4DE9FA"
    Friend Const enuListRunOptions_GUID As String = "27F3445C-47CA-47F8-B356-D590E8FBC189"
    Friend Const enuStrategyExitType_GUID As String = "DE704B29-EFC3-4A0E-8F43-6C02BAE58A68"
    Friend Const enuStrategyOptimizationType_GUID As String = "1C1E9208-DFE3-4787-AA60-994BD8EA50D8"
    Friend Const enuPortSimCompareField_GUID As String = "72C63F19-E413-425A-82A8-4A5ED272CF9D"
    ''' <summary>
    ''' typePortSimCompareField_GUID and enuPortSimCompareField_GUID on the line above share a stem
    ''' but differ in prefix and value. Because names are case-insensitive, a constant named
    ''' TypePortSimCompareField_GUID could not be added beside the first.
    ''' </summary>
    Friend Const typePortSimCompareField_GUID As String = "0DF3E52C-0F27-4112-9026-FE349BAED11A"
    Friend Const enuPivotPointType_GUID As String = "88D093CA-F0E2-4298-9441-03653D5573CD"
    Friend Const TypeSortRecord_GUID As String = "BC5E5020-B66D-448B-B4AD-3B03939A1C93"
    Friend Const enuSortType_GUID As String = "B68AD56A-9845-4766-8A3C-6B26E801CD92"
    Friend Const enuPrice_GUID As String = "9E744B5F-2210-4DED-825F-D0E4C02B717A"
    Friend Const enuFLGrid_GUID As String = "8F0F7CCD-CF04-4F90-9BBF-E9EAF3DBA19A"
    Friend Const enuDeleteData_GUID As String = "0860D84E-32E7-42CF-AB92-31DC68A365E6"
    Friend Const enuImportType_GUID As String = "74E95315-8294-4F02-A453-586C2E1B531C"
    Friend Const enuSignalAlertDirection_GUID As String = "FA9770D8-225A-4613-B237-711E13605816"
    Friend Const TypePatterinfo_GUID As String = "2020FDBD-67BA-49EF-A651-A5FBF24FC21A"
    Friend Const TypeCCSymbol_GUID As String = "35079D8A-88F9-42D6-921A-0DD214E8EA6E"
    Friend Const enuPitchforkProp_GUID As String = "49D83800-9E0F-4BCB-B63D-A7CA7EF3C804"
    Friend Const enuOutRangeProp_GUID As String = "53644E00-386B-4952-A756-237A02BC7B6B"
    Friend Const TypeOptionCurvesInfo_GUID As String = "19EC3A79-0562-4E57-97B1-5623949B71DA"
    Friend Const TypeThrottleTrade_GUID As String = "CDFEBE44-CEEC-40DE-B897-3D9F9BA31963"
    Friend Const enuFLColumnClass_GUID As String = "E407735F-6CF6-4F84-88F2-5315E78DDCCB"
    Friend Const enuHigherTimeframesMethod_GUID As String = "78005C4F-10B1-4A3F-8774-82252E375F3E"
    Friend Const enuTradingSession_GUID As String = "B41E0BF6-5DD5-4E48-BB1F-ABDC200C26AA"
    Friend Const enuOptionType_GUID As String = "EA0B0235-3F19-4A51-925D-6360BD0A7E01"
    Friend Const enuModelingDataUpdate_GUID As String = "00986F89-4794-4D22-A287-E7E3886B2C01"
    Friend Const enuNTBCalcPrice_GUID As String = "B112A279-9624-42FF-BEFB-D42B9CE53B75"
    Friend Const enuSeasonalityPeriodicity_GUID As String = "927198CF-A366-4AE3-AFC7-3EE415CA06C8"
    Friend Const enuSeasonalityFloatingPeriod_GUID As String = "8326DEC3-9B61-4035-A4DB-25BDEB3C702D"
    Friend Const enuEventPriority_GUID As String = "8EC34727-2AB1-4261-8BB5-9457F53D3B7D"
    Friend Const enuSectorPlacement_GUID As String = "9D6373DA-819C-437D-A70E-5A2815779A79"
    ''' <summary>
    ''' The last three entries carry the ctl prefix and close the list. All values in the module are
    ''' literal text with nothing computed at run time, so a caller gets exactly the characters
    ''' written here.
    ''' </summary>
    Friend Const ctlBase_GUID As String = "E95E55B5-C9BF-407D-9D31-5AE8C9D54138"
    Friend Const ctlNSListViewExtended_GUID As String = "9666A557-6D3A-4223-A4F9-62560D939B51"
    Friend Const ctlVB6UserControlBase_GUID As String = "7EEA91A0-BC1B-4371-9081-25D39B47C624"

#End Region
End Module
