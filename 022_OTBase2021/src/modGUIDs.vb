''' <summary>
''' Every value here is a fixed identity under which a COM type of this program is registered. Once
''' a value has shipped, clients and registrations find the type by that exact string, so changing
''' it cuts them off. New types get new values, and an existing value is never edited or handed to
''' another type.
''' </summary>
Module modGUIDs
    ''' <summary>
    ''' This identifies the assembly as a whole. It is kept apart from every class, interface and
    ''' enumeration value.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "4E138E67-B37D-4A44-88E1-AB3270C65CB8"


    ''' <summary>
    ''' The class and its interface each need their own value. COM registers class ids and interface
    ''' ids as separate identities, so one string cannot serve both.
    ''' </summary>
    Friend Const CBaseLibClassId As String = "64CCD3A7-BF33-4612-873D-95D43CE583F5"
    ''' <summary>
    ''' The interface entry sits right after its class entry so the two are read as a pair. Swapping
    ''' the strings between these two constants would move each identity onto the other kind of
    ''' type. Both registered identities would then change at once, even though no new value was
    ''' added.
    ''' </summary>
    Friend Const CBaseLibInterfaceId As String = "0FB1843C-5310-48BF-86B1-ECAF46B3F3F7"

    'trading related
    Friend Const INSVotingSignalsGUID As String = "5B08C205-8F62-4E14-8067-F01D846CD9DA"
    ''' <summary>
    ''' Each entry here is a Const String, so the compiler copies the literal into every place in
    ''' the assembly that names it. Editing a value changes all of those uses at the next build. No
    ''' use can keep the old string while another takes the new one.
    ''' </summary>
    Friend Const INSVoteLineGUID As String = "8F389843-BC9E-406C-89FA-A94C27975C4C"
    ''' <summary>
    ''' Friend limits these names to this assembly. Outside code never sees the constant names, only
    ''' the strings once they are attached to types. The name of a constant can therefore change
    ''' without affecting any outside client, as long as its string stays the same.
    ''' </summary>
    Friend Const INSIndicatorGUID As String = "40A1207C-DF86-4AC9-AD55-EFC35E6D784F"
    ''' <summary>
    ''' This and the stop info type entry further down are separate identities despite the similar
    ''' names. Merging them would change one of the registered types.
    ''' </summary>
    Friend Const INSStopInfoGUID As String = "60FDBC11-4D95-40E7-8EFF-C8588DC1A6FC"
    ''' <summary>
    ''' The comment lines that head each run of entries only sort the list for readers. Registration
    ''' goes by the string alone. An entry can move to another group, or to another position in this
    ''' module, without any effect on the type it identifies.
    ''' </summary>
    Friend Const INSStrategyBlockGUID As String = "0CA965D4-616E-45A8-A689-0D1EF955F8F3"
    ''' <summary>
    ''' Nothing in this module checks that a value is well formed or that it appears only once in
    ''' the list. The compiler accepts any text in a string constant, so a mistyped or repeated
    ''' value does not show up at this line.
    ''' </summary>
    Friend Const INSMeasureGUID As String = "85EAAD61-D3F9-457D-9B0B-216EB67FE3FB"
    ''' <summary>
    ''' The prefix on a constant's name, IOT here and INS on its neighbours, plays no part in its
    ''' value. Entries with either prefix follow the same rules. Placing them in one group does not
    ''' tie their identities together.
    ''' </summary>
    Friend Const IOTSystemGUID As String = "02E73B8C-6084-4B59-8B8E-63D49A51013A"
    ''' <summary>
    ''' This name and INSStopInfoGUID above differ by only a few letters. When attaching one to a
    ''' type, use the exact constant. Picking the wrong one puts a type under another type's
    ''' identity and leaves two types claiming one string.
    ''' </summary>
    Friend Const INSStopsGUID As String = "45FDD7C4-37D6-41B5-A222-4AA243630351"

    'testing 
    Friend Const INSSDKTestingGUID As String = "9C323892-EC85-4066-B6D0-0AAFB8AC1974"

    'Analyzer
    Friend Const INSAnalyzeNotifyGUID As String = "5C4A3B16-435D-4D22-AEF7-73D86EAFEDF1"
    ''' <summary>
    ''' This name and IOTDataNotifyGUID in the real time group end the same way but hold different
    ''' strings. They are not interchangeable. A type that switches from one constant to the other
    ''' gets a new identity.
    ''' </summary>
    Friend Const INSDataNotifyGUID As String = "B38BC3C6-E7E6-4C74-B744-477B4922206B"
    ''' <summary>
    ''' A GUID string is read without regard to letter case, so writing this value in lower case
    ''' would still name the same identity. Changing any digit, on the other hand, gives a new one.
    ''' </summary>
    Friend Const INSCalculationsGUID As String = "97CE3946-BC57-4436-A1AF-ED069E2DC374"

    'UI
    Friend Const INSMouseGUID As String = "DDE28ED5-2489-408B-A5C4-BC28A3FA2BEE"
    ''' <summary>
    ''' The callback and form entries that follow each have their own string. Each is attached to
    ''' its type separately, so any one of the three can be retired or replaced without touching the
    ''' other two.
    ''' </summary>
    Friend Const INSMouseCBGUID As String = "B205A356-7B33-49DB-8E74-1DD4F1151DCF"
    Friend Const INSMouseFormGUID As String = "DE94B624-1032-481A-B243-D2FD63BA2657"
    ''' <summary>
    ''' A value copied from another entry and then altered slightly still counts as a new identity,
    ''' and it sits close to the old one when read. For a new entry, produce a fresh value with a
    ''' GUID generator rather than editing a neighbour's string.
    ''' </summary>
    Friend Const INSLoadSaveGUID As String = "D25B6E18-EB3D-4646-9E67-4EF1B1CDD040"


    'testing
    Friend Const IOTTestingGUID As String = "ACA71DB9-9E82-4939-B389-4315ECF86AC6"
    ''' <summary>
    ''' This module has two groups under the same testing heading. The repeated heading is only a
    ''' comment. Entries in either group follow the same rules, and merging the headings would
    ''' change no value.
    ''' </summary>
    Friend Const IOTVBAScriptNotifyGUID As String = "CF3FFEBF-46F4-4A64-B51F-3B71DB1FADE6"
    Friend Const IOTWalkForwardGUID As String = "5335BF47-2EE2-419A-9A3D-BCEA133AA791"

    'promise
    Friend Const INSBrokerCommGUID As String = "04CEA19C-34C1-4103-A330-CC3D6AFF8FA0"

    'Discontinued pattern
    Friend Const IOTDPMgrGUID As String = "81A76D9B-2305-4B0B-A5A3-C5A6D84C3900"

    'Symbol
    Friend Const INSSymbolGUID As String = "12765075-4B8A-49C6-8A58-FBAA42A57599"

    'Commitment of Traders
    Friend Const IOTCotGUID As String = "CF73335F-1498-46B7-8949-DEE1D4D62023"
    ''' <summary>
    ''' The two entries in the trader report group are separate identities. A type on one of them
    ''' does not become reachable through the other, even though they share a heading.
    ''' </summary>
    Friend Const IOTCOTCommodityDataGUID As String = "CCFFE998-91A9-484C-A007-3322A7BDB4EA"

    'Seasonality Edge
    Friend Const IOTSeasonalityDataGUID As String = "DE579EC7-93C9-45BA-9F66-710D0A733A3D"

    'Discontinued  pattern
    Friend Const INSDPGUID As String = "F55357B8-84F4-438C-809D-653E39C64D94"

    'Display
    Friend Const INSDisplaySettingsGUID As String = "E278DE50-21B4-491E-84D5-6D0C6C6F994D"
    Friend Const INSPlottableGUID As String = "2C63F142-94CC-4F3E-B952-01068EDD9498"
    ''' <summary>
    ''' The plottable and plottable settings entries hold separate strings. A type attached to one
    ''' must not also be attached to the other, because one string stands for only one registered
    ''' type.
    ''' </summary>
    Friend Const INSPlottableSettingsGUID As String = "21512BFC-128C-49EB-A5FE-739D60A8E9E7"

    'Analysis
    Friend Const INSINIGUID As String = "F0BF08A2-4466-46B7-A65A-4AAF389EE8BB"
    Friend Const INSIndicatorLibGUID As String = "6AB69679-780F-4A92-8FC4-74321BFCD45E"

    'RT Direct
    Friend Const IOTRTDataGUID As String = "92AD93BE-B299-4ACB-8F70-8748A31C40AA"
    Friend Const IOTDataNotifyGUID As String = "30AB883F-1C2A-4029-A124-9199EE42F171"
    ''' <summary>
    ''' The ticks entry has a string of its own, apart from IOTDataNotifyGUID just above it. A
    ''' client bound to one of these notify identities is not bound to the other.
    ''' </summary>
    Friend Const IOTDataNotifyTicksGUID As String = "3EB532A0-EB7E-4FCB-9BF4-6DA9E99B2E42"
    ''' <summary>
    ''' IOTDPGUID, IOTDPMgrGUID and INSDPGUID are three separate strings spread over three groups.
    ''' The letters their names share do not make them related identities.
    ''' </summary>
    Friend Const IOTDPGUID As String = "B21F9A79-4C4F-463D-A278-8A6C317C70AC"

    'Trading periods
    Friend Const INSTradePeriodPCGUID As String = "C31573F0-262A-4B61-9E32-CF4784F095F4"

    'Graphs
    Friend Const IOTGraphGUID As String = "2D8109D5-6EC3-4472-9721-42E7D0072E0A"
    ''' <summary>
    ''' The graph and graph manager entries each hold their own string. This value stays fixed even
    ''' when the type on the graph entry changes.
    ''' </summary>
    Friend Const IOTGraphManagerGUID As String = "A846F874-AF4C-4E87-B407-985306C37FBC"

    'Collection
    Friend Const IOTCollectionGUID As String = "DE570089-0114-4187-A390-35C945BA1D1F"

    'Plots
    Friend Const IOTPictureGUID As String = "A37C4BC5-5FD0-4B51-844B-9E6D11BEE8E6"
    Friend Const IOTSystemPlotGUID As String = "35D14DB2-D658-4712-B1B2-8B3F4C5D6AC5"
    ''' <summary>
    ''' The Ex entries have values distinct from their base entries. Both identities stay registered
    ''' side by side.
    ''' </summary>
    Friend Const IOTSystemPlotExGUID As String = "F1EDD048-EB75-428B-BBB8-C66AB9BF7102"
    Friend Const IOTSignalsGUID As String = "BDA906A6-BC06-4C96-9EE6-37161E0A1767"
    ''' <summary>
    ''' This is kept separate from the signals entry above for the same reason as the plot pair.
    ''' </summary>
    Friend Const IOTSignalsExGUID As String = "9B9CE4D1-8D7B-465A-84EB-0CE5F624FF03"

    'Real Time Implementation Control
    Friend Const IOTDownloadGUID As String = "D63DA5AF-E075-497C-BA8C-46A33873A468"
    ''' <summary>
    ''' A second version gets its own value beside the first instead of replacing it. A published
    ''' COM interface must not change under its old identity, so clients of the first version keep
    ''' binding to the old string.
    ''' </summary>
    Friend Const IOTDownloadV2GUID As String = "3348CDEC-363F-4DF8-8C26-D651A8A939CB"
    ''' <summary>
    ''' The process and process status entries are separate identities. The status entry has no V2
    ''' form of its own, so the V2 process entry below does not replace it.
    ''' </summary>
    Friend Const IOTProcessGUID As String = "68E78C64-7479-4F45-AE02-740CD54781C2"
    Friend Const IOTProcessStatusGUID As String = "917D0609-4DF7-4068-9ACE-FAC5C3646386"
    ''' <summary>
    ''' The V2 entries for process and real time follow the same rule. The earlier process entry
    ''' keeps its own value.
    ''' </summary>
    Friend Const IOTProcessV2GUID As String = "A25148E6-5D05-477E-8241-318C894DBE1F"
    Friend Const IOTRealTimeV2GUID As String = "CA2BCEF1-31CD-4BC6-9167-640727C52E2B"
    ''' <summary>
    ''' The real time client entry has no V2 form beside it. A second version would need a new
    ''' constant with a new value, and this one would stay as it is.
    ''' </summary>
    Friend Const IOTRealTimeClientGUID As String = "EAEE4FF4-5A8A-4C33-813B-D1C5B18F7AF4"

    'TimeZone 
    Friend Const INSTimeZoneMgrGUID As String = "C47D80C4-03BE-474B-B8CC-F578B3CA21FD"
    ''' <summary>
    ''' The manager entry above and this one are separate strings, so the type on each can change
    ''' without affecting the identity of the other.
    ''' </summary>
    Friend Const INSTimeZoneGUID As String = "BAD6F0AA-86AC-46E3-8F4F-61ED737305CB"

    'Chart
    Friend Const INSChartGUID As String = "B494EFD2-BB59-45CA-A232-81F012B02613"
    ''' <summary>
    ''' The menu events entry is a separate string from INSChartGUID just above. A client bound to
    ''' one is not bound to the other.
    ''' </summary>
    Friend Const INSChartMenuEventsGUID As String = "4E4C5B23-570C-4445-8E70-73D1DBCD7502"
    ''' <summary>
    ''' Enumerations are registered under their own values too. This one sits in the chart group,
    ''' but its string is independent of the chart interface entries.
    ''' </summary>
    Friend Const enuChartRightClickGUID As String = "9978B31C-6636-4299-8242-478FA89A7038"

    'ole engine----------------------------------------------------------------------
    'classes
    Friend Const IAccount_GUID As String = "B649D06B-4B67-4BB3-AF16-FD98F95162A8"
    ''' <summary>
    ''' From here on most names end in _GUID rather than GUID. The suffix is only part of the name.
    ''' These entries follow the same rules as those above, and a new entry can use either form as
    ''' long as the name is not already taken.
    ''' </summary>
    Friend Const IAccountCollection_GUID As String = "F338F405-DDE8-4E62-BB78-0FF097114163"
    Friend Const IAccountEventsNotify_GUID As String = "D11EB137-B2BC-4FF2-967C-498807D13683"
    Friend Const IAlert_GUID As String = "564360EF-1021-427D-A49C-A0F9CEF47B68"
    Friend Const IAlertManager_GUID As String = "D63BE7D9-6496-4EE4-812E-0D98336649CB"
    Friend Const IAlertNotify_GUID As String = "4DB5B557-BC66-4FDC-8D86-0194219ACF2E"

    ''' <summary>
    ''' The blank line above, like the other gaps in this list, only breaks the list up for reading.
    ''' It marks no boundary between kinds of entries.
    ''' </summary>
    Friend Const IFulcrumNotify_GUID As String = "D933DEF2-8A48-4293-AC24-EC28239E3C68"
    Friend Const IAnalyze_GUID As String = "9CB288EE-B8EA-4461-BACC-B8AE1136C3AD"
    Friend Const IAnalyzeManager_GUID As String = "97756D4C-D212-4E4E-B698-2D585B4F6C2B"
    Friend Const IBrokerClient_GUID As String = "0D5112B4-8851-4E34-AD33-9B9D12DAA592"
    Friend Const IBrokerClientCollection_GUID As String = "8468C8C9-E635-4024-BD5D-8059424E6546"
    Friend Const IBrokerEventsNotify_GUID As String = "783ABADB-C4C1-4405-9149-40B0C248281C"
    Friend Const IBrokerManager_GUID As String = "C5AB5BF0-61C9-45C2-B26D-7944A461E0EC"
    Friend Const ICIDE_GUID As String = "0FE26D52-C98C-40E4-A07D-7143D7DA9DB0"
    Friend Const ITelvoDexager_GUID As String = "1AFD2D45-802C-49E4-8600-E4F170286F52"
    Friend Const IGameControl_GUID As String = "FF132B10-CC29-417C-8474-7122A1207114"
    Friend Const ILabControl_GUID As String = "B62BD8BD-15D4-485C-AD2C-B310DE5424B7"
    Friend Const INSBrokerage_GUID As String = "1E71DFED-227D-4DAF-A2B8-267340982B78"
    Friend Const INSCollection_GUID As String = "3DFE8541-635D-4AB0-A031-33537940BF20"
    Friend Const INSGenericCallback_GUID As String = "776924AC-F36C-4873-A6ED-02B1B1EEFB65"
    Friend Const IOrder_GUID As String = "8BC5F9A4-1E9B-43C9-989C-8D7DA64CCF1C"
    ''' <summary>
    ''' The order notification entries form a set: this one, the collection entry below it and the
    ''' events notify entry further down. Each has its own string, and a further related type would
    ''' need a new value of its own.
    ''' </summary>
    Friend Const IOrderNotification_GUID As String = "EFABE2BD-85DD-4F0F-861C-A0253FA12AF5"
    Friend Const IOrderNotificationCollection_GUID As String = "44AF54E4-4E5C-4D08-8D5A-C7D49EAD5002"
    Friend Const IOrderSupport_GUID As String = "6DD7D071-2CA3-42C5-8406-95BF9EE57D41"
    Friend Const IOrderCollection_GUID As String = "7CFAB167-C73F-4B80-8A46-0D890608D99F"
    Friend Const IOrderEventsNotify_GUID As String = "BA917022-9188-4636-9907-7065885D8E0B"
    Friend Const IOrderHistoryList_GUID As String = "F3A91EB4-6CAB-4D33-AB47-087581D1FF1E"
    ''' <summary>
    ''' IOTAnalyzeNotify_GUID and INSAnalyzeNotifyGUID in the analyzer group share most of a name
    ''' but not a value. Both stay, each on its own type.
    ''' </summary>
    Friend Const IOTAnalyzeNotify_GUID As String = "249879EA-4315-4208-A190-2EDAE0BF3179"
    Friend Const IOTGraphNotify_GUID As String = "0CC7A7BC-EB2A-4F3D-8052-8193D42813DD"
    Friend Const IOTLanbeTro_GUID As String = "A50E64E0-FFDF-4405-B1F5-39B8163FEE25"
    Friend Const IOTUIDataServer_GUID As String = "2E3884CC-3F81-4ACF-90BA-748EA7ABE7D3"
    Friend Const IOTUtility_GUID As String = "9148CB43-0736-48D0-B772-E999C5327E82"
    Friend Const IOrderNotificationEventsNotify_GUID As String = "DA61BF17-5226-4FB0-8D96-F497B989EEA2"
    Friend Const IPosition_GUID As String = "AD955B96-7205-4655-8773-BE12082871D8"
    Friend Const IPositionManager_GUID As String = "E76558DF-6BA5-4B5A-9636-F04140078E47"
    Friend Const IPositionCollection_GUID As String = "E7B28935-816C-4783-8635-448201FA29C2"
    Friend Const IPositionHistCollection_GUID As String = "C9ED0E32-4F3C-432F-BF40-F7BD45929FF2"
    Friend Const IPositionEventsNotify_GUID As String = "63D585FA-DFC0-4F81-A867-1C7D4EE9D91F"
    Friend Const IQuoteEventsNotify_GUID As String = "52332AB0-98A1-4669-B719-F3D4FABA5684"
    Friend Const IQuoteManager_GUID As String = "217033F1-A363-42CA-B8B4-21B6AB4AC2BF"
    Friend Const IRoute_GUID As String = "A44C82AB-0F81-4EE8-82E1-533F80D3629D"
    Friend Const IRouteCollection_GUID As String = "32570B7E-B773-413D-9A3B-6D83BAE18AF0"
    Friend Const IRTManagerEvents_GUID As String = "4F9A4D54-6E0B-4D2E-B948-50F923D91365"
    ''' <summary>
    ''' IFulcrum_GUID, IFulcrumManager_GUID, IFulcrumNotify_GUID above and the fulcrum enumeration
    ''' entries further down all hold separate strings. The name part they share links nothing at
    ''' registration.
    ''' </summary>
    Friend Const IFulcrum_GUID As String = "85F3AA5A-B1F0-4590-9E31-FC625FF9D840"
    Friend Const IFulcrumManager_GUID As String = "8B2337FC-F370-481B-9847-3A2979B871E4"
    Friend Const IMoneyZoneModuleBase_GUID As String = "2FD594D4-C185-46DB-95C2-BE01368BBA2B"
    Friend Const ISeasonalityModuleBase_GUID As String = "CC60FB8F-7B60-487A-8614-6BF9285A406D"
    Friend Const ITradeCondition_GUID As String = "F184D9D4-431F-45FD-BD8D-4CD93DC28AAB"
    Friend Const ITradePlan_GUID As String = "AECD56A9-DC96-4052-9DA3-BA9827CE69D0"
    Friend Const ITradePlanTemplate_GUID As String = "7BA93981-9253-4E69-B268-0BD719535BF1"
    Friend Const ITradePlanManager_GUID As String = "7512CADC-FFDD-4546-BBF5-C6224C2518A2"
    ''' <summary>
    ''' An enumeration entry sits inside this run of class entries. Its position has no effect, and
    ''' its value is held to the same fixed rule as the enumeration entries gathered further down.
    ''' </summary>
    Friend Const enuInvestmentMethod_GUID As String = "91D78DC1-8293-4367-9F68-6F99A240D646"
    Friend Const ITradePlanOrder_GUID As String = "33A104B9-019F-4543-97E7-E45578B78C7F"
    Friend Const ITradePlanState_GUID As String = "ACBDA479-209D-4D9E-B6E2-C003E6B3DE48"
    Friend Const ITradeStep_GUID As String = "E4523E71-C32A-4BE6-8D11-4A69CFD1245D"
    Friend Const IMultiLeg_GUID As String = "13E9BFD8-4860-4C10-B0D5-34EDCE9B23E6"
    Friend Const ITradePlanEventsNotify_GUID As String = "92369BF9-0E3C-44B5-9E3B-DFFED20313FD"
    Friend Const IWindowInfo_GUID As String = "7E85B553-2D50-4445-BD72-2292AC23CF5E"


    Friend Const IDataStoreResult_GUID As String = "50B4F40F-32CA-4191-92C3-BD3FAD831E42"
    Friend Const IProfitData_GUID As String = "4EB26779-87F5-4A85-BB33-1A1168416513"
    Friend Const ICommandProcessor_GUID As String = "E03E11B2-67EA-498B-9146-4FFF81E934EA"
    Friend Const IOTListBoxOwnerDrawn_GUID As String = "A6EF50D4-4D14-49E4-8E41-A7578F2F1DF3"
    Friend Const IWorld_GUID As String = "D2FD942C-DD97-444C-9406-E810B74E6E87"
    ''' <summary>
    ''' ILanraFen_GUID and ILanraFenList_GUID hold two separate strings. Each name keeps its own
    ''' value even though the names differ only by a suffix.
    ''' </summary>
    Friend Const ILanraFen_GUID As String = "637C0035-24ED-47A4-A2BB-3B24CE84809F"
    Friend Const ILanraFenList_GUID As String = "799CF88F-0D9F-4330-96FB-9A7BB178E3AF"
    Friend Const IDataServer_GUID As String = "A7885DEF-5D40-473C-86B9-DABD7B75C686"
    Friend Const IEasySetupManager_GUID As String = "80DC07DC-F4F5-4355-A075-2A42DD7129D2"
    Friend Const IEasySetup_GUID As String = "CC508E9B-6CC2-45D8-90CC-4BF6F276D1E0"
    Friend Const IEasySetupColumn_GUID As String = "2FE6ACA5-6DAD-47DA-8C35-F86E4698F658"
    Friend Const IDynamicTrendManager_GUID As String = "4A28A8B6-F685-4421-9BE1-00A43EDE25A4"
    Friend Const IDynamicTrend_GUID As String = "59AAB71E-E8EA-4563-8EED-766A9ED0147C"
    ''' <summary>
    ''' The option entries in this run each name a different string. The contract, settings and
    ''' search entries are registered one by one, so changing one leaves the others' identities
    ''' alone.
    ''' </summary>
    Friend Const IOptionContract_GUID As String = "DF9AC859-2099-4814-85C9-1A6867BC0E66"
    Friend Const IOptionable_GUID As String = "ABE2A228-F811-4958-9856-A18E70EB8D85"
    Friend Const IOptionsManager_GUID As String = "F7F02972-FB1C-4D0A-9566-05E4ABD322CF"
    Friend Const IOptionFinderSettings_GUID As String = "80BA3951-FF3F-43ED-8FBD-807D64C081BD"
    Friend Const IOptionSearchSettings_GUID As String = "05EDAEC8-46F1-4E63-9913-E4B94D25841D"
    Friend Const IOptionSearchEquivalency_GUID As String = "8968177E-2FF6-4643-9013-5B5E119AD49F"
    Friend Const IOptionSearchDistance_GUID As String = "09546192-0CB4-4ABA-B1CB-7468D1F97950"
    Friend Const IOmniDataDownload_GUID As String = "2814611C-7214-4E15-A9FF-A59D12540873"
    Friend Const IOmniDataBatchDownload_GUID As String = "F2A50329-F386-453B-9780-29363C7FB71E"
    Friend Const IPairTraderModuleBase_GUID As String = "20853A5C-335E-4023-AAFB-13388E03836B"
    Friend Const IPeriod_GUID As String = "1066ED76-4799-4516-B3B6-A92A29213AF9"
    Friend Const IDSSManager_GUID As String = "427153E1-52E2-45F5-B734-E41D8BE34EC0"
    Friend Const IStrategyRunnerManager_GUID As String = "C24A839F-1395-4FB8-9368-2DD1BD34D1CE"
    Friend Const IStrategyRunnerSubscriber_GUID As String = "A1F8E29E-20F7-4123-ABCC-A479CF8ADB52"
    Friend Const ISDKAuthorize_GUID As String = "A9DFD1F5-2990-4FCF-8BB5-50BF07029B3A"
    Friend Const IVotingEngineLib_GUID As String = "B435E9B4-CC95-4818-9081-5BCC212DBA8A"


    ''' <summary>
    ''' This short run after a blank line holds entries of the same kind as the run before it. The
    ''' gap means nothing to registration.
    ''' </summary>
    Friend Const IITSManager_GUID As String = "458634AF-B59E-43D6-A859-021526552D1F"
    Friend Const IPositionDatabase_GUID As String = "045FE74A-1552-4F34-A87E-A099D9434400"
    Friend Const IAnalyzeServer_GUID As String = "46A7D337-894F-403A-9F82-6C071ECF52B7"
    Friend Const IOrderStrategy_GUID As String = "089E7ABE-A7C6-4626-A029-38B0A4D6A7F3"
    Friend Const IDockable_GUID As String = "B913254B-013C-40DF-A559-C622B01A68DC"

    ''' <summary>
    ''' This is another class and interface pair. The two strings must differ from each other and
    ''' from every other entry.
    ''' </summary>
    Friend Const CSFDataClassID As String = "154A00F0-80A4-4425-8C65-065BD59DD4EE"
    Friend Const CSFDataInterfaceID As String = "3F4B6F8A-B3C5-418F-9D12-E6CA082C9DE3"

    ''' <summary>
    ''' The enumeration entries need values as fixed as the interface ones. A changed enumeration
    ''' identity is a different type to anything that recorded the old one.
    ''' </summary>
    Friend Const enuAccountValues_GUID As String = "EEDCF15A-902F-4326-A2B9-F5021D130219"
    ''' <summary>
    ''' The enumeration entries that follow are in no fixed order. A new enumeration entry can go
    ''' anywhere in the list, because nothing in this module depends on where an entry sits.
    ''' </summary>
    Friend Const enuBarPos_GUID As String = "0F0618E0-8A04-4F22-A845-B82F449ABA8F"
    Friend Const enuBrokerService_GUID As String = "152321AC-FC4B-49F2-856B-4DFE7A9B0FBD"
    Friend Const enuBasketType_GUID As String = "4E586FD4-1351-428D-B321-01C76EEFD3DD"
    Friend Const enuBoxStyle_GUID As String = "612240B6-598E-4F5C-807D-C6E209185461"
    Friend Const enuCalculationMethod_GUID As String = "E51D1B00-CB80-4EEE-870E-619E46530425"
    Friend Const enuBrokerHistory_GUID As String = "C72E65D1-6C31-4314-BAC2-88509199696F"
    Friend Const enuCalculationType_GUID As String = "3D7E3C0D-9080-44CA-8FB1-24432A4996AB"
    Friend Const enuChartColorScheme_GUID As String = "B2EE4833-22A9-4842-8324-2795FAB1E6B3"
    Friend Const enuChartField_GUID As String = "F2F55B1B-3519-4595-A1C7-805AD015B8BB"
    Friend Const enuDataChangedType_GUID As String = "44ECA519-701C-4907-8E98-D53DE8718538"
    Friend Const enuDPCalculationType_GUID As String = "DE2D1462-E560-41B0-9309-BCCFD1B2A7C8"
    ''' <summary>
    ''' This string is the identity of the error code enumeration as a whole. Editing it would leave
    ''' the enumeration's member values untouched and change only the identity under which the
    ''' enumeration is found.
    ''' </summary>
    Friend Const enuErrorCode_GUID As String = "3DD3739F-CEE1-4F01-AF97-770D84A5C52D"
    Friend Const enuFieldType_GUID As String = "E73F93C8-0073-40F6-95FE-3B548A376D96"
    Friend Const enuGraphProp_GUID As String = "A6D1F637-BB1D-4832-9148-B07C8EEF6CFB"
    Friend Const enuGraphType_GUID As String = "3BE60819-1539-4D9F-AA44-AF37291C7B00"
    Friend Const enuAITrain_GUID As String = "8ABBEF02-0033-41C0-BE6F-E712B913248D"
    Friend Const enuChartType_GUID As String = "59E0E0F3-E8AF-4A5A-A0F0-717A1237BB12"
    Friend Const enuTargetMethod_GUID As String = "2ADBD1D2-6AF4-4D6C-9FA8-B7FEBC67E0A3"
    Friend Const enuTargetMode_GUID As String = "85C217F1-E93E-4F79-A377-9BB0546D90B5"
    Friend Const enuDirection_GUID As String = "23734399-40B5-4259-8A91-7037B1F6E63B"
    Friend Const enuDPConfirmation_GUID As String = "5400A476-2BC8-47F3-873F-D13C23E269A5"
    Friend Const enuField_GUID As String = "2344F162-C222-4E94-9B7D-B3DEFCD9AE80"
    Friend Const enuFillStyle_GUID As String = "569B67D9-44A7-44EE-A2C1-E29549A99F9D"
    Friend Const enuKeyMasks_GUID As String = "2971F7EF-0DC1-4BB9-902F-714F2E66ECA5"
    Friend Const enuLineStyle_GUID As String = "AE845E06-D17C-4AB5-B706-27C086E62952"
    Friend Const enuLockType_GUID As String = "B15B4FA9-2702-447B-9A66-A8BAFE517DEC"
    Friend Const enuIndicatorType_GUID As String = "C52E4DF2-F3B6-41CE-8A5F-62ACAEC731CF"
    Friend Const enuLineFlags_GUID As String = "24F31E10-AD46-48E0-9317-C1D2FD9F251E"
    ''' <summary>
    ''' A few names here start with enum instead of enu. That spelling belongs only to the
    ''' constant's name, and every reference to one of these must use it exactly.
    ''' </summary>
    Friend Const enumAcceptableSignals_GUID As String = "C26A51FE-5A28-4AB5-A161-57BC3CB1DAC5"
    Friend Const enumCalculationArrayType_GUID As String = "2FA4697D-BAAB-458F-8D31-E9CA9A5839BD"
    Friend Const enumNotifyPriority_GUID As String = "560DBBEA-2C4A-484C-B716-0A88A123AF88"
    Friend Const enuMode_GUID As String = "7D95AD44-3A82-4B6F-9801-AD8B1BFD299F"
    Friend Const enuMouseButtons_GUID As String = "FC422922-B90C-4ECB-9E79-BC1F43E1F8F7"
    Friend Const enumShutdownMethod_GUID As String = "DCE05DC7-168D-4734-BC71-4B7C2CF2BC3B"
    Friend Const enuNeuralNetworkPass_GUID As String = "19FC0C59-755F-4BE9-B7DE-A79125EC125E"
    Friend Const enuAnalyzedStrategies_GUID As String = "CBA048EC-BC41-412D-A7EC-FB5B03C928F3"
    Friend Const enuOrderModification_GUID As String = "10BE1986-D549-4DFD-A01B-A813DFC61AB7"
    Friend Const enuOrderTransactions_GUID As String = "175F6CED-B848-4ABE-8CD4-51865C7CCF1C"
    Friend Const enuMousePointers_GUID As String = "42288AB6-6E5B-475A-A627-A6FF2A58E64B"
    Friend Const enumVBAScriptType_GUID As String = "502EC1F1-E6AA-4338-92A5-97FDC35E7673"
    ''' <summary>
    ''' enuNSTimeZone_GUID and INSTimeZoneGUID hold different strings, so the enumeration entry and
    ''' the time zone entries in the earlier group are separate identities.
    ''' </summary>
    Friend Const enuNSTimeZone_GUID As String = "ACC8C8C4-5711-4187-A7A7-A4BED2FC0850"
    Friend Const enuParamType_GUID As String = "46FA0DF6-09D4-4F91-BAD1-42DC0654EF0C"
    Friend Const enuPatternPower_GUID As String = "B7D7788B-2A1F-4371-8595-38756572D8DB"
    Friend Const enuPCDChartZone_GUID As String = "08D5E256-EE13-4A89-BCC9-56C1F436BACD"
    Friend Const enuPCDGraphMode_GUID As String = "DD11CFBD-1F66-4204-B983-331F26DC9D75"
    Friend Const enuPeriodicity_GUID As String = "4BE1BC39-DB3A-465E-8361-662E22053794"
    Friend Const enuPlotScale_GUID As String = "7CF611C5-B5AD-44C1-B498-AC1C36899A6E"
    Friend Const enuPriceScalePosition_GUID As String = "36852A30-31A3-431F-BA77-24DCBE4972C3"
    Friend Const enuPriority_GUID As String = "C379EA2F-1C59-49C4-BA52-58F7C396644D"
    Friend Const enuReportTypes_GUID As String = "4F1A0FBD-0A26-48CC-B91F-B73B2383223E"
    Friend Const enuPlaceOrderResult_GUID As String = "9BA03625-2179-42EA-BC76-AA3DFF55981A"
    Friend Const enuPCDDrawMode_GUID As String = "476C30B1-7370-45F3-A035-5F2061A8A73E"
    Friend Const enuPlotType_GUID As String = "8FCA75CC-B69F-49B2-A927-54162FD13E0C"
    Friend Const enuRecalcChart_GUID As String = "7F526E3A-BBE3-4684-AA64-0CA892C59440"
    Friend Const enuRTStatistic_GUID As String = "6E637813-D1F7-4130-9AC5-5B4703C78BDD"
    Friend Const enuService_GUID As String = "8D4E6B51-08B3-4A67-95EE-323C4F0528DF"
    Friend Const enuSignalSign_GUID As String = "5D29A3AE-7BBD-4156-B99A-4D61CA02CD9B"
    Friend Const enuSymbolClass_GUID As String = "FD3D2A54-0F21-42CA-ADC0-E6B3B1D9C907"
    Friend Const enuSystemClass_GUID As String = "3A85F844-5500-437D-BF89-128640D6908B"
    Friend Const enuTerm_GUID As String = "2AD4BDD2-118E-4695-9E1E-4B48CC2C23BF"
    Friend Const enuSystemSignalsMethod_GUID As String = "3AA971B7-0377-40C5-A6AE-95E98F5CD582"
    Friend Const enuTextAlign_GUID As String = "E98BCDE5-0097-4F5B-A5EF-EAEC44AE31EE"
    Friend Const enuTrackType_GUID As String = "E6AB36E8-710A-4CBE-B318-B1A2587E1C1B"
    Friend Const enuVotingStrategy_GUID As String = "B3D773AC-28BF-4CB9-83DC-CB7C1558EB9C"
    Friend Const enuZOrder_GUID As String = "065DD858-5071-42C5-BDE0-8635E77BED4D"
    Friend Const enuOrderTimeFrame_GUID As String = "BAE06705-D903-4BC3-B2D8-7692A3CB8C44"
    Friend Const enuPatternDirection_GUID As String = "F5ACF4E0-8D6A-460B-BC3A-EBF80A00068B"
    Friend Const enuPatternType_GUID As String = "D80DCB93-7E4E-4372-9469-8EAD86F810D3"
    Friend Const enuPCDPalette_GUID As String = "8D202395-0438-468C-B486-C9EA0116F07E"
    Friend Const enuPriceUnit_GUID As String = "FE4F34A4-390E-4F5D-B35B-152892CD74B8"
    Friend Const enuTradeSizeUnit_GUID As String = "43A42F12-D86D-476F-966F-D66CAC5F97F9"
    Friend Const enuMoneyZoneUnit_GUID As String = "EACB11FB-261E-4E0D-9ABD-22AFF9A2C0F0"
    Friend Const enuMoneyZoneHistorical_GUID As String = "0B41F003-BFEB-4F30-B217-BF8B4447864A"

    Friend Const enuRTStartup_GUID As String = "59B5B1F9-1ED7-402D-94D7-BBAD95563983"

    Friend Const enuSignals_GUID As String = "D7A906A4-C670-466C-AF04-62E7EC08D82B"
    Friend Const enuSymbolType_GUID As String = "8CD33032-61C3-4749-ADFC-0FA636F916F7"
    Friend Const enuSystemPlotType_GUID As String = "4FA7650D-9F58-4230-9966-FA625BAA7AC2"
    Friend Const enuTextFormat_GUID As String = "B8618013-3B3D-4AB6-AA2E-730068518E77"
    Friend Const enuVBACompileProject_GUID As String = "389FA7BD-FAFF-4E72-87EF-FDEEE35A9959"
    ''' <summary>
    ''' ScrollDirection_GUID and GivenProperty_GUID lack the enu prefix their neighbours carry.
    ''' Renaming either one means changing every reference in the assembly, while its string stays
    ''' untouched.
    ''' </summary>
    Friend Const ScrollDirection_GUID As String = "1B87F8F1-FC98-4E29-9634-1AE5230DD573"
    Friend Const enuRTStatusCode_GUID As String = "593834AB-1E96-47BD-9387-95144E0C1548"
    Friend Const enuStops_GUID As String = "FD8F99AB-5BFA-41AA-9AA5-10C293975901"
    Friend Const enuSystemPalette_GUID As String = "41EE386F-1E67-44C0-9B68-A27303DC7841"
    Friend Const enuTestPeriodType_GUID As String = "26F490AD-DC98-4969-8764-8EFCEC76F15D"
    Friend Const enuUnitType_GUID As String = "C8B8A373-645A-46E1-B3F7-07D30E1CE5F6"
    Friend Const GivenProperty_GUID As String = "782D0A5E-2883-4E38-B669-F9F6AB9894A4"
    ''' <summary>
    ''' A new value must be in the same 8-4-4-4-12 hexadecimal form without braces as the rest of
    ''' the list. A malformed string fails wherever it is parsed as a GUID, not here.
    ''' </summary>
    Friend Const enuGlobalCurrencyIndicator_GUID As String = "B410314A-C5D6-47A6-993B-D185BB03AFBD"
    'Account enums
    Friend Const enuAccountType_GUID As String = "5B95C7F6-9BC4-4E2A-9E36-D14B7A44332C"
    'Alert Mgr enums
    Friend Const enuAlertStatus_GUID As String = "F884A521-6CD6-49A0-B894-4D5144796307"
    ''' <summary>
    ''' The alert status and alert type entries hold separate strings even though they sit under one
    ''' heading. Each enumeration is registered on its own.
    ''' </summary>
    Friend Const enuAlertType_GUID As String = "222DB455-BBF7-47E9-9DDB-BEF5B249ADB3"
    Friend Const enuAnalysisChangedType_GUID As String = "6233E8DA-6597-4746-8BEB-09DFD11C4048"
    Friend Const enuCheckState_GUID As String = "310803C5-E9BC-40BB-A9F0-7839BF4EB7C1"

    'Broker Enums
    Friend Const enuCommissionReference_GUID As String = "FB94E798-FD1F-4E5C-BC1A-F0143A169B57"
    ''' <summary>
    ''' The headings in this part group entries only loosely, and some entries under a heading carry
    ''' names from other areas. Search by the constant name rather than the heading when looking for
    ''' an entry.
    ''' </summary>
    Friend Const enuBadTicksFilter_GUID As String = "B42BD4C8-12C8-464C-81C5-446D1FB71236"
    Friend Const enuOptionsSimData_GUID As String = "D95CD8EE-586B-4D4E-B20F-4738D81CA92A"
    Friend Const enuTemplateTarget_GUID As String = "7E2D120C-18C3-4503-BEF4-F6E5D0095E2B"
    Friend Const enuOptionsClass_GUID As String = "FF5D20AB-7BD1-43F5-A072-747D527FA78E"
    Friend Const enuConditionType_GUID As String = "8FA9C705-C621-4F33-973E-21C7325E67FC"
    Friend Const enuEntryType_GUID As String = "1D49F124-AFB8-4803-BA79-39E9BD835E28"
    Friend Const enuMarketSide_GUID As String = "F4335815-863A-47A7-8553-4F2E6386B400"

    'UI enums
    Friend Const enuFulcrumTradeRule_GUID As String = "D1E86489-4A66-47C7-BD6B-65CE67F0093A"
    Friend Const enuFulcrumArmedRule_GUID As String = "54D3FFD9-D42D-451C-A06D-2FC5384FD0E0"
    Friend Const enuFulcrumTradeCondition_GUID As String = "B352E5DC-4947-425A-AAF6-761987440F7B"
    ''' <summary>
    ''' The fulcrum state entry is a separate identity from enuFulcrumProp_GUID further down. Both
    ''' keep their values.
    ''' </summary>
    Friend Const enuFulcrumState_GUID As String = "3C61389D-D962-4362-B3F6-BA6CB2E55C26"
    'Order classes
    Friend Const enuOrderAction_GUID As String = "BE723882-7E6B-4EA7-B04A-4F44CD414C9F"
    Friend Const enuOrderEvent_GUID As String = "2526A51F-AF1A-43F4-BF4B-9F0EAEDA1AEA"
    ''' <summary>
    ''' enuOrderType_GUID and enuOrderClass_GUID differ only in their last name word. Check the
    ''' exact name when attaching one to a type, because each string may stand for just one type.
    ''' </summary>
    Friend Const enuOrderType_GUID As String = "6104566D-11BD-4E82-BCED-31E423AACCAC"
    Friend Const enuOrderClass_GUID As String = "7D3C4FD0-C9C8-4B1A-A8D4-878D4B00684D"
    'Position Manager enums
    Friend Const enuOffsetDirection_GUID As String = "847D0E1C-36B9-4D45-ABD0-2C291FC8BDD6"
    Friend Const enuOffsetUnit_GUID As String = "7C760DBF-CE13-4AD3-BA95-BDE2D017B4C8"
    'Order Support enums
    Friend Const enuSDKCollectionType_GUID As String = "5AE707D0-05BC-43B7-86E5-A160B482FD52"
    'Order enums
    Friend Const enuTaxType_GUID As String = "6FF9F1CA-4168-4931-8A07-DA3FEC265E43"
    Friend Const enuTimeInForce_GUID As String = "138C5F1D-53CA-47DC-8E68-747D50F4FEE0"
    Friend Const enuTransactionType_GUID As String = "6B59DE45-91B4-4B03-AFE9-9B9F97B9848D"
    'Position enums
    Friend Const enuTSType_GUID As String = "94AA40A9-8B3A-4AE8-BEAC-5508C23D9D0B"
    Friend Const enuValidationError_GUID As String = "10DD67C7-EF00-4F29-932C-73E28790AB6C"
    ''' <summary>
    ''' enuVirtualType_GUID and TypeTradePlanStateVirtual_GUID further down share a word but not a
    ''' value.
    ''' </summary>
    Friend Const enuVirtualType_GUID As String = "0B72A4AA-6EF8-4F1B-9461-DFD678EC10A5"

    'Test enums
    Friend Const enuSimulationPeriod_GUID As String = "380F8767-2593-4284-A0C3-91A883292ED8"
    Friend Const enuSymbolSource_GUID As String = "A5590583-9145-4AED-B5CC-6A112609F031"

    Friend Const enuAllocationMode_GUID As String = "29D1EC7C-C692-4398-BDA9-864348F04CDC"
    Friend Const enuOptimizationGoal_GUID As String = "681DC570-494D-4E69-966A-45067B840637"

    Friend Const enuPositionUnit_GUID As String = "4FF7C364-EF22-4712-886A-65BAB9E0A8C4"
    Friend Const enuCommandId_GUID As String = "5A9FAEEA-5120-49C6-B3B2-F600065948AC"
    Friend Const enuDrawCommand_GUID As String = "993DA30C-2A14-4C47-B27E-5BAE9E5B73F4"
    Friend Const enuProfileMode_GUID As String = "DCF05140-65F2-438F-9EDE-8E8A6B0C0CDF"
    '   Potential duplicate with System
    Friend Const enuProfileType_GUID As String = "F1A7952A-6567-4F53-AB36-A169236971C1"
    Friend Const enuEntryCalcOptions_GUID As String = "E6FA0334-F129-4544-A660-110A9D4969AA"
    Friend Const enuOwnerDrawn_GUID As String = "C5BDEC87-DC66-47D7-8FDE-3A8BE5EB6A7F"
    Friend Const enuScanList_GUID As String = "9B136BFE-039D-47C8-AA28-3A9806E34B79"
    Friend Const enuSymbolCommand_GUID As String = "5B471402-FE37-4E24-B387-ACFE5CD3EA85"
    Friend Const enuSymbolTestPriority_GUID As String = "1E78D9EC-24EF-47F8-944D-862A9FA99763"
    ''' <summary>
    ''' A value that starts with zeros, like this one, must keep them. Dropping the leading zeros
    ''' shortens the first group below eight digits, and the string then no longer parses as a GUID.
    ''' </summary>
    Friend Const enuProcessRequire_GUID As String = "003F972E-64CA-41E7-9403-A4384D189ACC"
    Friend Const enuOptionTargetType_GUID As String = "14ADCF5C-2092-4F15-9EFE-73ECF1C8EE8A"
    Friend Const enuOptionFinderDirection_GUID As String = "60B1CB92-3D89-42C9-9932-9A01CA13B8FD"
    Friend Const enuOptionLabelJustify_GUID As String = "80B74197-394C-4BB4-ACB3-3095209AFBE3"
    Friend Const enuOptionSearchObjective_GUID As String = "E0041F21-50BF-4CA5-A912-DD3A1CFFF735"
    Friend Const enuLegOperator_GUID As String = "27417C19-C1FF-4DC3-9FEB-F6FCE2218DA2"
    Friend Const enuReleaseType_GUID As String = "CBE5CE5F-B4A6-4B44-98BB-59561EEF23A8"
    Friend Const enuLeverageMode_GUID As String = "B2D5FB22-8959-41B3-A723-FD5A66E1AA61"

    'Class
    Friend Const TSTATS_GUID As String = "1FDCFA29-958F-4535-ACE9-D61308B8F701"
    ''' <summary>
    ''' From here on names begin with Type, t or T. Those letters are only part of each name. Each
    ''' entry is a fixed identity for whatever type it is attached to.
    ''' </summary>
    Friend Const tTrendLine_GUID As String = "17E5F189-B2CE-4A80-9740-9AC613500D37"
    Friend Const TypeOrderRec_GUID As String = "47A58DFF-011F-4FD6-8AE9-716371B071DB"
    Friend Const TypePatternData_GUID As String = "A844F59A-EEF5-469B-88A4-D8B029644694"
    Friend Const TypePlotTemplate_GUID As String = "FBEF6470-85EE-4751-9CC8-0E7CAD42D3BB"
    Friend Const TypeSymbolInfo_GUID As String = "26DEC544-0C63-4347-B31A-5B9C5318688F"
    Friend Const TypeResult_GUID As String = "4877FE42-11B5-4442-8DDF-45649FDCD1D7"
    Friend Const TypePatternResult_GUID As String = "819E911A-B161-44A2-80EB-3B4527F3777F"
    Friend Const TypeAnalyzeSettings_GUID As String = "78D01F03-C633-441A-904D-1C6D337625DB"

    'More
    Friend Const tSymbol_GUID As String = "25A67DE0-B5C2-4193-B1D0-86FD56CE8469"
    Friend Const TypeSysStats_GUID As String = "46D4AD06-6F68-47A2-8773-FAF68F1AD962"
    Friend Const TypeTradeCommissions_GUID As String = "E2C21964-5164-4FEA-A8CD-3A1287D5DABF"
    Friend Const TypeAccountTransaction_GUID As String = "287B452D-9748-4044-815D-0DBEF0FAB9E9"
    Friend Const TypeAccountCommission_GUID As String = "981C2A53-17D2-465F-A740-9689D4859176"
    Friend Const TypeLevel2Quote_GUID As String = "13E5C51B-B47D-44BA-B0D2-EF35E34B47C4"
    Friend Const TypePositionTransaction_GUID As String = "0317E591-6FFD-4FA4-BD85-5CA071D886A6"
    Friend Const TypeQuote_GUID As String = "0BC0198F-7B24-4076-9B83-90C0BE4713CE"
    Friend Const TypeTradePlanState_GUID As String = "29652EE4-4575-49D7-A49B-953EC0437836"
    ''' <summary>
    ''' The trade plan state type and its virtual, fulcrum and order variants each carry their own
    ''' value. Each variant is registered as a type of its own.
    ''' </summary>
    Friend Const TypeTradePlanStateVirtual_GUID As String = "13F40CD5-8BE2-4A3B-815F-1D7307BB2217"
    Friend Const TypeTradePlanStateFulcrum_GUID As String = "D69FD701-975A-4650-A03F-0EED8E1BD6A1"
    Friend Const TypeTradePlanStateOrder_GUID As String = "2A48E885-557D-4E4E-AA13-C1DDEFA10E52"
    Friend Const TypeTSQuote_GUID As String = "310A0B80-6DEA-4437-A758-BB4A65C48227"
    Friend Const TypePlaceOrderDetails_GUID As String = "9AAB71BC-62E5-4A45-9164-87CEC9655D7B"
    ''' <summary>
    ''' TypeExitInfo_GUID sits beside TypeStopInfo_GUID, and each keeps its own string.
    ''' </summary>
    Friend Const TypeExitInfo_GUID As String = "0A69849C-08F7-4D34-BEDD-8B48B59866E3"
    ''' <summary>
    ''' Its value is distinct from the stop info interface entry in the trading group. Both names
    ''' keep their own strings.
    ''' </summary>
    Friend Const TypeStopInfo_GUID As String = "0CACC710-F0BF-48F1-B6A4-BFC07B3BA767"
    Friend Const TypeSimulationParams_GUID As String = "2F1DFB45-AAEF-4974-A2D9-3B2BD864A4C8"

    'optimization
    Friend Const TypeHotStrategyFinderSettings_GUID As String = "E564F3E9-623F-4B7D-9D5F-9AA8FFF07DF7"
    Friend Const TypeStrategyRecord_GUID As String = "A05301F5-B531-405A-8E3D-03D6875B262B"
    ''' <summary>
    ''' The stats and results entries hold separate strings, so the type on each is registered apart
    ''' from the other.
    ''' </summary>
    Friend Const TypeHotStrategyFinderStats_GUID As String = "79B4ED25-06D0-4B48-93D9-41E5355EA600"
    Friend Const TypeHotStrategyFinderResults_GUID As String = "0686389E-7A7C-421D-A5C6-9F1F44469FA9"
    ''' <summary>
    ''' These two carry their own values like the other entries in the optimization group, whatever
    ''' kind of type they end up on.
    ''' </summary>
    Friend Const TypeHotStrategyFinderBin_GUID As String = "7682E9B9-5686-4138-8C98-FB34FA1577E9" 'class
    Friend Const TypeHotStrategyFinderRunResults_GUID As String = "1C18C445-AA98-4E6F-9D65-F465F8464545" 'class


    'scaling
    Friend Const tScale_GUID As String = "AA31B56D-E372-41A3-BC1B-A4E10DB0CA23"
    ''' <summary>
    ''' tScale_GUID and TypeUserScale_GUID are separate identities. A lower-case t or a Type prefix
    ''' makes no difference to how a value is kept.
    ''' </summary>
    Friend Const TypeUserScale_GUID As String = "A0E5AAB2-EB75-4071-B4E2-04E81FD5369A"

    'UI
    Friend Const COrderStrategy_GUID As String = "C9AEB368-619B-41E3-8A5A-255DA24E0977"
    ''' <summary>
    ''' The entries under this heading start with C, as do those under the next heading. The prefix
    ''' is only part of the name and does not change how the value is used.
    ''' </summary>
    Friend Const COrderTradePlan_GUID As String = "711DB725-6164-4954-BE3D-A093CDFE9C0F"

    '3.3
    Friend Const CEquityParameters_GUID As String = "746CF3C1-897A-46B1-913D-B904472878A6"
    Friend Const CEquityOrder_GUID As String = "8443DB3A-1995-4A03-85EB-57777D399935"
    Friend Const CEquityStatistics_GUID As String = "60200FCF-DEF9-4AE4-A4B3-DCC59786EB6B"
    Friend Const CEquityRunDetails_GUID As String = "8DA864AE-6177-4FF8-9063-0D3E661B284A"
    Friend Const CEntryDetails_GUID As String = "AB0FCCFE-78B4-40FF-9617-80B1A27A8E02"
    Friend Const CPNFBox_GUID As String = "5475BB2A-3B33-4796-8D7A-C3F53CAE9907"
    ''' <summary>
    ''' CPNFBox_GUID and CPNFColumn_GUID form a pair with two separate strings. Neither can stand in
    ''' for the other.
    ''' </summary>
    Friend Const CPNFColumn_GUID As String = "59287570-276D-4DE0-AF02-BAE62F22036F"

    Friend Const enuGroupVotingMethod_GUID As String = "137B2561-83AF-4ADE-B006-6E639F8ECA63"
    ''' <summary>
    ''' The group voting enumeration entry and the group trader settings entry sit together but are
    ''' distinct identities. Changing the type on one does not touch the other's string.
    ''' </summary>
    Friend Const TypeGroupTraderSettings_GUID As String = "26EFAFA1-BDC7-45CD-AB66-43D1AAD7B924"


    '*****************Enums
    Friend Const enuTrendlineProp_GUID As String = "94A48BF6-8B7C-4F44-A7CC-DDD3BDDB64C7" 'class
    ''' <summary>
    ''' The trailing remarks and the enu prefixes on these two lines play no part in the value. What
    ''' counts is the type each constant is attached to.
    ''' </summary>
    Friend Const enuFulcrumProp_GUID As String = "899A2BBB-5124-4AD3-84A6-FC31CA209420" 'class
    '******************Types
    Friend Const TypePoint_GUID As String = "695E25EB-2E48-45B8-91C6-DAD7EAEE8BFF"
    Friend Const t_RTFieldChange_GUID As String = "47A2AD00-E1AC-4E0E-9A64-5FD74EB6005B"
    Friend Const TypeBarInfo_GUID As String = "3057B23F-5742-4B64-98DB-1E496894FF9F"
    ''' <summary>
    ''' TypeQuoteInfo_GUID, TypeQuote_GUID and TypeTSQuote_GUID all hold different strings. The
    ''' quote part they share in their names does not link their identities.
    ''' </summary>
    Friend Const TypeQuoteInfo_GUID As String = "9792C3A5-E16A-4407-AAC7-ECAC2362E730"

    Friend Const enuChartSpeed_GUID As String = "9786E30B-BC1E-484E-988E-4FBFE1563F0E"
    Friend Const enumRunType_GUID As String = "E7E63ACB-C00A-4726-B737-B57CFCDAD2E4"
    Friend Const enuTradeTypes_GUID As String = "404AAA7E-5008-4235-ACBB-50BB83347080"
    Friend Const enuListRunOptions_GUID As String = "1EFDA0E8-4885-4889-AFAB-06E1D45A554E"
    Friend Const enuStrategyExitType_GUID As String = "16D795B1-BFBD-4913-BECD-04987C241D83"
    Friend Const enuStrategyOptimizationType_GUID As String = "BDD9C5E0-35E3-493E-BC43-6E69AA4D7BB2"
    Friend Const enuPortSimCompareField_GUID As String = "18F84DC5-70F0-4C87-82F5-F145A9E240B4"
    ''' <summary>
    ''' This name and enuPortSimCompareField_GUID differ only in their prefix. Visual Basic ignores
    ''' letter case in names, so a new constant whose name differs from an existing one only by case
    ''' would clash with it.
    ''' </summary>
    Friend Const typePortSimCompareField_GUID As String = "4471DBDF-8993-4C70-ABF0-EF894ECCFFED"
    Friend Const enuPivotPointType_GUID As String = "12518A95-F664-45AA-9240-807AAE670BA1"


    Friend Const TypeSortRecord_GUID As String = "4F1BD03C-79F2-48DF-8314-76CA7321FCDA"
    Friend Const enuSortType_GUID As String = "67B282D5-B6AA-4A4E-A12A-BF377FB1D90E"
    Friend Const enuPrice_GUID As String = "3D4CB223-C6C1-4DC3-A010-D7B7A3CCC444"


    Friend Const enuFLGrid_GUID As String = "076B7574-4A22-4059-8CAD-CB161F9B084E"

    Friend Const enuDeleteData_GUID As String = "86CC4460-3572-4AAF-9240-54B8B04EE763" 'enum
    ''' <summary>
    ''' The delete data and import type entries are separate identities placed side by side. The
    ''' remark on the line above this one affects nothing.
    ''' </summary>
    Friend Const enuImportType_GUID As String = "78CDE055-9905-41D2-B45C-CD348E1DD9AF"

    Friend Const enuSignalAlertDirection_GUID As String = "C859C115-BD04-4008-92AD-66DA9FA3E302"
    ''' <summary>
    ''' TypePatterinfo_GUID is used exactly as spelled. References must match that spelling, with
    ''' letter case not mattering in Visual Basic.
    ''' </summary>
    Friend Const TypePatterinfo_GUID As String = "3039D31C-291F-497A-B55C-F3AE94A96026"
    Friend Const TypeCCSymbol_GUID As String = "79D108C3-A709-40D8-8303-4B2B55902CD8"

    Friend Const enuPitchforkProp_GUID As String = "CC7DEB87-39EB-4246-8B1C-2EBE25DD1E87"
    Friend Const enuOutRangeProp_GUID As String = "2575E597-57B8-4474-A1DD-C82CD6E3C15B"


    Friend Const TypeOptionCurvesInfo_GUID As String = "7E031DA2-082F-4441-BFFA-EB2BCC1CC869"
    Friend Const TypeThrottleTrade_GUID As String = "B8CCBADC-461C-4C82-AFF6-12349DD0CDD7"
    Friend Const enuFLColumnClass_GUID As String = "C7C7A537-3BC4-4657-BB7D-34540C8E3B76"
    Friend Const enuHigherTimeframesMethod_GUID As String = "BE61CBE7-F0F2-45CD-B0CC-2E3C36A3AFA9"
    Friend Const enuTradingSession_GUID As String = "11D742E0-DA08-4DCB-92AD-C91638784FEF"
    Friend Const enuOptionType_GUID As String = "60D044BC-D75E-4148-8310-766BAD1C2951"
    Friend Const enuModelingDataUpdate_GUID As String = "E6086431-48C4-45B0-975F-A85A0933746A"
    Friend Const enuNTBCalcPrice_GUID As String = "C5862F1C-F19E-4719-A542-22CBF9AC0FE5"

    Friend Const enuSeasonalityPeriodicity_GUID As String = "73734F69-61D4-4F19-9390-F85053B0D56A"
    Friend Const enuSeasonalityFloatingPeriod_GUID As String = "36CA9283-353A-4BB3-8097-BD15225E6592"
    Friend Const enuEventPriority_GUID As String = "1C25CED5-4479-4E5E-BC26-1FAD9AA9D250"
    Friend Const enuSectorPlacement_GUID As String = "8C21C262-0A73-4E8F-A55B-F0014F9E4504"

    Friend Const enuFundamentalHistoricalField_GUID As String = "D00DCDE1-DC3F-4D6B-AB77-B26708FBCD10"
    Friend Const enuOmniScanListType_GUID As String = "6EF72B86-7260-43B9-8A15-034A962D812A"
    ''' <summary>
    ''' enuTestPeriod_GUID and enuTestPeriodType_GUID earlier hold two different strings despite
    ''' their nearly matching names.
    ''' </summary>
    Friend Const enuTestPeriod_GUID As String = "B1C01834-CA67-4150-AC5C-B827483BC0A6"
    Friend Const enuTimeframeMethod_GUID As String = "411CA3AC-24BD-42AF-9916-4E507DE67B06"
    Friend Const TypePatternSystemInfo_GUID As String = "2B826340-FAE5-4137-A76D-07C1047F4076" 'type
    ''' <summary>
    ''' The three entries starting with ctl hold separate strings. Each is fixed to its own type and
    ''' cannot be shared with another one.
    ''' </summary>
    Friend Const ctlBase_GUID As String = "58C77138-EDF0-4C36-9363-D271966307D9"
    Friend Const ctlNSListViewExtended_GUID As String = "AF04F896-7992-4BB5-B11F-B311B116ACFD"

    Friend Const ctlVB6UserControlBase_GUID As String = "26B972DB-A279-41BA-9040-F455231DD5C6"

    ''' <summary>
    ''' The class, its interface and its event interface are three separate COM identities. All
    ''' three stay distinct and fixed together with the form they belong to.
    ''' </summary>
    Friend Const frmMsgBoxClassID As String = "78AECB88-0AFB-4942-BADE-0505D3D960F0"
    ''' <summary>
    ''' The three form entries end in ClassID, InterfaceID and EventID rather than _GUID. References
    ''' to them must use those names as they stand.
    ''' </summary>
    Friend Const frmMsgBoxInterfaceID As String = "A39B8816-5360-4382-BF37-6A8FDD239E75"
    ''' <summary>
    ''' The event id is the source interface that clients sink for this form's events. Changing it
    ''' breaks existing event connections.
    ''' </summary>
    Friend Const frmMsgBoxEventID As String = "3C5997FD-047B-4776-ADFC-79AF38610A38"

End Module
