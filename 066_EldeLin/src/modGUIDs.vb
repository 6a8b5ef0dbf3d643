''' <summary>
''' Holds a flat table of GUID strings, each in the 8-4-4-4-12 hexadecimal form without braces,
''' grouped under comment headers by the component or kind of type its name refers to. The module
''' has no methods and no mutable state; every member is a Friend Const String, so it is visible
''' only inside this assembly, and the compiler copies the literal text into each place that uses
''' it. Because members of a VB module are shared and promoted to the enclosing namespace, other
''' code can write a bare name such as IOrder_GUID without the modGUIDs qualifier. Nothing here
''' parses or checks the strings, so a mistyped digit or hyphen only shows up where a caller turns
''' the text into a Guid.
''' </summary>
Friend Module modGUIDs
    ''' <summary>
    ''' The value has no surrounding braces, so New Guid(ASSEMBLY_GUID) accepts it as is. Code that
    ''' needs the braced form must add the braces itself. Because the constant is inlined, a changed
    ''' value reaches the rest of the assembly only after it is rebuilt.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "D4EB97B1-02B5-4CAD-A3C6-123A0BABFB4A"
    ''' <summary>
    ''' CBaseLibClassId and CBaseLibInterfaceId hold two independent values, and neither is derived
    ''' from the other. Editing one leaves the other untouched, and each name must keep its own
    ''' value so the two cannot be confused where both are used.
    ''' </summary>
    Friend Const CBaseLibClassId As String = "C64F61E7-BC93-407F-9847-87C7FE9B707B"
    Friend Const CBaseLibInterfaceId As String = "527EA0B7-50D8-4400-AE9E-702316DC81DE"
    'constant declarations used (in multiple files) for calls to IDispatchEx
    Friend Const INSVotingSignalsGUID As String = "98EA8152-4FFD-4A6F-89F8-1FADA002B4E2"
    ''' <summary>
    ''' Names in these early groups end in "GUID" with no underscore, while the broker group further
    ''' down ends in "_GUID". A text search for one suffix will not find the other, so search by
    ''' both when looking for an entry.
    ''' </summary>
    Friend Const INSVoteLineGUID As String = "BE86A501-7801-4FEC-8FAD-9E4624A7EA80"
    Friend Const INSIndicatorGUID As String = "A4106101-7BDD-40C0-85EE-A76C5088C127"
    Friend Const INSStopInfoGUID As String = "6612D90A-75AB-44B6-A534-1C0633F747FD"
    Friend Const INSStrategyBlockGUID As String = "7320AC84-181D-40AB-A956-B0E2E9748236"
    Friend Const INSMeasureGUID As String = "46CED047-4768-43D5-93FA-BA880E80A6BA"
    ''' <summary>
    ''' IOT- and INS-prefixed names sit side by side within the same group. The comment headers are
    ''' the only grouping, and the compiler enforces none of it, so an entry can be moved between
    ''' sections without affecting any caller.
    ''' </summary>
    Friend Const IOTSystemGUID As String = "D26DB8B8-1D6E-4EC1-BC30-225B4F8A93F4"
    Friend Const INSStopsGUID As String = "BC129B19-667E-4B5B-ADF9-E5DD2A71B6FD"
    Friend Const INSSDKTestingGUID As String = "230A38DF-C555-43DA-A2EF-250DB232C636"
    'Calculations IDispatch constants
    Friend Const INSAnalyzeNotifyGUID As String = "D29C47A5-CC24-4945-9E3D-ADD5EC2A4395"
    ''' <summary>
    ''' Each value is a Const rather than a ReadOnly field. That lets it appear where the language
    ''' demands a constant expression, such as an attribute argument or a Select Case label, which a
    ''' ReadOnly field cannot do.
    ''' </summary>
    Friend Const INSDataNotifyGUID As String = "DE04A6F0-1F33-4F84-9F62-F71AA2E4DB38"
    Friend Const INSCalculationsGUID As String = "455D6A59-94C1-4ABF-B635-6C816263F326"
    'Mouse IDispatch constants
    Friend Const INSMouseGUID As String = "AC7F6203-0371-490A-9F59-AEE4531BE638"
    Friend Const INSMouseCBGUID As String = "510F0237-5756-446B-AC06-00712EA77C7A"
    Friend Const INSMouseFormGUID As String = "D255E547-93F0-46C1-AE78-E9963556BB23"
    Friend Const INSLoadSaveGUID As String = "0E2EF098-A148-41B4-A994-1186CB74B0EF"
    'Main System IDispatch constants
    Friend Const IOTTestingGUID As String = "59E32DAA-5C12-4B5F-AACB-FCC18D497DEC"
    Friend Const IOTVBAScriptNotifyGUID As String = "67E10BBB-C587-4646-B0E9-31C064231CBD"
    Friend Const IOTWalkForwardGUID As String = "A46BD72C-16C2-48D6-B5F3-C1C02DCE2150"
    'Brokers IDispatch constants
    Friend Const INSBrokerCommGUID As String = "381473C7-A979-430A-9339-A08341FA7644"
    'DataProcess Manager IDispatch constants
    Friend Const IOTDPMgrGUID As String = "DD2C10A1-15D1-4306-AE18-F6E74E12CC8F"
    'Symbol IDispatch constants
    Friend Const INSSymbolGUID As String = "7023DFAA-324A-41CE-904C-17809B820BCF"
    Friend Const IOTCotGUID As String = "48C1BD37-E8BC-47E9-A3C3-E4DCB9E633B0"
    ''' <summary>
    ''' Each name is distinct, but nothing stops two names from holding the same text. The compiler
    ''' rejects a repeated name yet accepts a repeated value, so check the value as well as the name
    ''' when adding one.
    ''' </summary>
    Friend Const IOTCOTCommodityDataGUID As String = "C9EFB397-80BB-49AF-9FE9-B71C9BFC8BD3"
    Friend Const IOTSeasonalityDataGUID As String = "CB708470-BDAF-434E-A21A-039D6D9B8988"
    'DisplayPanel IDispatch constants
    Friend Const INSDPGUID As String = "34FE73D0-511D-47BF-BA35-59F8134D8D5B"
    ''' <summary>
    ''' INSDisplaySettingsGUID and INSPlottableSettingsGUID differ from their shorter siblings in
    ''' every group of digits. No name's value can be built from another's by appending or changing
    ''' a suffix.
    ''' </summary>
    Friend Const INSDisplaySettingsGUID As String = "7616168D-AD28-45D2-AB80-FE0586A2B854"
    Friend Const INSPlottableGUID As String = "510D5EEF-7E49-48A4-BEDD-1CDCB751EEB3"
    Friend Const INSPlottableSettingsGUID As String = "C9D5AF4E-66C2-4080-8280-9F5380111F5B"
    'INI IDispatch constants
    Friend Const INSINIGUID As String = "A6AFA93F-9437-40AB-BEFA-E0DCD499860C"
    'IndicatorLib IDispatch constants
    Friend Const INSIndicatorLibGUID As String = "4BFD2058-3D02-4B39-9ED6-E9A1235FF5B2"
    'IOTRTData IDispatch constants
    Friend Const IOTRTDataGUID As String = "AA7D3FA3-EC8B-4758-863A-0851B1585CAA"
    'DataNotify IDispatch constants
    Friend Const IOTDataNotifyGUID As String = "68CB00EB-C338-4EE7-AA8B-2173A8368C5D"
    ''' <summary>
    ''' A second DisplayPanel header follows below with its own constants. INSDPGUID above and
    ''' IOTDPGUID below are different values, so the header text alone does not identify which
    ''' constant a caller needs.
    ''' </summary>
    Friend Const IOTDataNotifyTicksGUID As String = "AC40D31B-F1F3-4A94-9FEC-59D5457F4E92"
    'DisplayPanel IDispatch constants
    Friend Const IOTDPGUID As String = "EEE7082E-C89D-47BD-BEF8-151857F9566D"
    Friend Const INSTradePeriodPCGUID As String = "ED4340ED-398E-40C8-ADC7-D3C3DD370841"
    'Graph IDispatch constants
    Friend Const IOTGraphGUID As String = "2044398E-460D-44D7-9C6E-62CA3584D09D"
    ''' <summary>
    ''' The manager, collection and picture names in this Graph group each carry their own value.
    ''' None of them is tied to IOTGraphGUID in the code shown.
    ''' </summary>
    Friend Const IOTGraphManagerGUID As String = "D606F307-5DBB-429E-8450-E7BE5CD39D2F"
    Friend Const IOTCollectionGUID As String = "AE956400-1CFA-4423-B0F2-ECDF2B85EABA"
    Friend Const IOTPictureGUID As String = "D6AC400F-52D1-4684-A072-0B0BE0B4707D"
    'SystemPlot IDispatch constants
    Friend Const IOTSystemPlotGUID As String = "E82093CA-03AB-467F-9656-60D7067B11AD"
    Friend Const IOTSystemPlotExGUID As String = "EA38AB2A-C6CE-4132-9B1C-FEF8B806D514"
    Friend Const IOTSignalsGUID As String = "EE3E036F-434D-4C93-A3F5-1BB3EC6532EA"
    Friend Const IOTSignalsExGUID As String = "529862C8-2315-4147-AC6F-526A26CFF2D4"
    Friend Const IOTDownloadGUID As String = "59882293-A2A6-4E75-8F2A-BBED5625E284"
    'Process IDispatch constants
    Friend Const IOTProcessGUID As String = "75A02DB6-2EBF-4740-B898-26216C253814"
    ''' <summary>
    ''' The Process header appears twice, and IOTProcessV2GUID below is a separate value from
    ''' IOTProcessGUID. A caller that needs both must reference each name explicitly.
    ''' </summary>
    Friend Const IOTProcessStatusGUID As String = "9F60B833-D7AC-49C4-ABA7-E5F831230EE1"
    'Process IDispatch constants
    Friend Const IOTProcessV2GUID As String = "66DC9B70-E013-4C23-BC0E-19DFE63EFB93"
    'RealTime BL IDispatch constants
    Friend Const IOTRealTimeV2GUID As String = "4262DD85-B12D-487A-B52E-0B2C59009A5D"
    Friend Const IOTRealTimeClientGUID As String = "02C0C943-39CF-4E4E-9A4B-A3E3FFC96479"
    'TimeZoneMgr IDispatch constants
    Friend Const INSTimeZoneMgrGUID As String = "8DFF7893-F1AE-4A89-9E26-14F4C6C9FF4A"
    Friend Const INSTimeZoneGUID As String = "AC82BFB5-4FCC-4C4E-9996-3367575707D9"
    'Chart IDispatch constants
    Friend Const INSChartGUID As String = "78201A9D-6E47-4B2E-80D6-69FE373148D7"
    ''' <summary>
    ''' The chart menu events name and the chart enum below it have unrelated values. Being grouped
    ''' under the same header creates no link between them.
    ''' </summary>
    Friend Const INSChartMenuEventsGUID As String = "E6961BB8-4AC3-4A08-BC4A-E8D458EB2ECE"
    'Enums within Chart
    Friend Const enuChartRightClickGUID As String = "A6E80384-6A9E-4BD1-ABBC-5A3431FB763E"
    'BrokerLib IDispatch constants
    Friend Const IAccount_GUID As String = "119C036A-1310-4105-ACD1-783B78B4437B"
    Friend Const IAccountCollection_GUID As String = "979028AA-509E-4369-AD53-4E4CB5A24DF4"
    Friend Const IAccountEventsNotify_GUID As String = "E31B4736-F0C1-4A9E-832D-30EA00335EB9"
    Friend Const IAlert_GUID As String = "8252CE8B-50C9-4CF7-853F-4FA6F93866E9"
    Friend Const IAlertManager_GUID As String = "FC0814C2-A6E0-45C0-821D-05ECF778A307"
    Friend Const IAlertNotify_GUID As String = "4D1F1BB9-334D-43AB-A937-D397CDEFC0D0"
    Friend Const IFulcrumNotify_GUID As String = "4B581C94-22CB-4094-930A-8E5D7989A8DA"
    Friend Const IAnalyze_GUID As String = "A1A5721D-D65D-4713-955D-879160F58E48"
    Friend Const IAnalyzeManager_GUID As String = "1596FC5D-880C-4C95-AC20-432E567ABA6C"
    Friend Const IBrokerClient_GUID As String = "B651BE50-5C8A-49CC-914B-BD686726804D"
    Friend Const IBrokerClientCollection_GUID As String = "1A066B9A-6693-465B-83F2-D5C17117929F"
    Friend Const IBrokerEventsNotify_GUID As String = "0C5F1E27-CDE7-43D3-AE91-6237EFBA4299"
    Friend Const IBrokerManager_GUID As String = "066CBFF7-F0CA-4E44-892C-03163FFB2C25"
    ''' <summary>
    ''' Odd names such as this one are kept as they stand. They are resolved purely by their
    ''' spelling, so renaming one means updating every reference in the assembly, and the value
    ''' stays the same.
    ''' </summary>
    Friend Const ITelvoDexager_GUID As String = "8D2C1EE4-13D9-49A5-A6C0-0CA6AA45746D"
    Friend Const IGameControl_GUID As String = "59918CBD-A2D2-458F-ADAF-9C624CB9780D"
    Friend Const ILabControl_GUID As String = "B6F57850-B0D7-4A4E-AE7B-7E4C1636E17D"
    Friend Const INSBrokerage_GUID As String = "F1A7BBA0-664B-45D6-835C-63247D1E2558"
    Friend Const INSCollection_GUID As String = "E0AF943F-3D15-435B-9FC2-41489127A1D4"
    '13. Added GenericCallback interface - 11/10
    Friend Const INSGenericCallback_GUID As String = "E920077A-AECA-4C4E-87B2-7DFF1DF6F52C"
    Friend Const IOrder_GUID As String = "44D44682-939D-40A1-9F5D-06ED03358BE4"
    Friend Const IOrderNotification_GUID As String = "66033B9D-B2A1-4733-AE7E-D0072934F2DF"
    Friend Const IOrderNotificationCollection_GUID As String = "D614EDD4-4F21-4F99-AEF5-3D3167E58937"
    Friend Const IOrderSupport_GUID As String = "9157D5F8-66E6-45DD-944E-981EF97F5A9C"
    Friend Const IOrderCollection_GUID As String = "FBC8D9EF-32E8-419F-AC94-BD2446C673B9"
    Friend Const IOrderEventsNotify_GUID As String = "F80B80FB-90E2-419D-BE1F-E477B153AAAE"
    Friend Const IOrderHistoryList_GUID As String = "60805C1F-459F-4F7E-87E5-9BC105FF3938"
    Friend Const IOTAnalyzeNotify_GUID As String = "C03A9F6C-FAB5-4C3C-A68B-AA96823E9C5A"
    Friend Const IOTGraphNotify_GUID As String = "4B8B460E-F64E-4F2C-9DAD-1EFB8B58886C"
    Friend Const IOTLanbeTro_GUID As String = "B0E250F3-D71E-4FF3-83E1-D56B84CE1978"
    Friend Const IOTUIDataServer_GUID As String = "67AC5920-FE9D-457F-94FC-C1818BCBA3D6"
    Friend Const IOTUtility_GUID As String = "82C0887B-7DAA-4566-BB74-26E65C6BD078"
    'events for order notifications added 21 Oct 2004
    Friend Const IOrderNotificationEventsNotify_GUID As String = "075E1D1F-B250-4837-A7B5-D71773C78D17"
    ''' <summary>
    ''' The position names form a run of related interfaces (single, manager, collection, history
    ''' collection and events), each with a separate value. Adding a new member to this family means
    ''' adding a new constant with a fresh value, not reusing one of these.
    ''' </summary>
    Friend Const IPosition_GUID As String = "F244F738-F9C9-4C5A-8148-A3076A233442"
    Friend Const IPositionManager_GUID As String = "1B8AF209-9B6D-4F77-82D0-DA7C751BB3D3"
    Friend Const IPositionCollection_GUID As String = "CFAA2E54-6909-4213-9E9D-1DF126B0DA9B"
    Friend Const IPositionHistCollection_GUID As String = "4F70084B-2594-401F-8D48-98D9BF58F7B0"
    Friend Const IPositionEventsNotify_GUID As String = "D4C3B30F-FE5A-4A37-9420-B8EBF47D2D63"
    Friend Const IQuoteEventsNotify_GUID As String = "53393421-2F7B-44C2-A7D1-1F322F66F0E9"
    Friend Const IQuoteManager_GUID As String = "1EEA1C4A-8C4C-4204-B3B5-ACCA424E890E"
    Friend Const IRoute_GUID As String = "BE8E8A78-21C6-4412-A0E7-BAC4C5E56176"
    Friend Const IRouteCollection_GUID As String = "B484D60C-709F-4782-85A6-C3E1F3CD5525"
    Friend Const IRTManagerEvents_GUID As String = "4D6A5DC3-14F0-4012-AE1D-AF2079377C6D"
    Friend Const IFulcrum_GUID As String = "8EC7E1DE-57C9-481A-BD18-F88A61A37C0E"
    Friend Const IFulcrumManager_GUID As String = "FE865493-344C-4CC8-BBB9-4E232A5E9847"
    Friend Const IMoneyZoneModuleBase_GUID As String = "73254FE8-3D0B-4289-8BEC-DC207B974093"
    Friend Const ISeasonalityModuleBase_GUID As String = "7EDC5C7D-59AF-4D49-9AEF-49CE011008DC"
    Friend Const ITradeCondition_GUID As String = "338EEEF9-3823-425D-A333-895F89046CC2"
    Friend Const ITradePlan_GUID As String = "A57AAC7A-A48A-4687-9BBD-EFC2A8EEE6E0"
    Friend Const ITradePlanTemplate_GUID As String = "480AF6BA-870C-42EF-BE94-E539E6B68B4D"
    Friend Const ITradePlanManager_GUID As String = "7289CAB2-2011-44AF-A3B0-8B7CFE9681B7"
    Friend Const ITradePlanOrder_GUID As String = "48E46C99-1025-44E7-ABFF-3B3AB8D03811"
    Friend Const ITradePlanState_GUID As String = "437B822C-F2F8-4F9D-8506-2E1BEBC6D233"
    Friend Const ITradeStep_GUID As String = "B6E1C449-79F8-422A-B218-F309F9907503"
    ''' <summary>
    ''' The trade plan names share a prefix but no digits. A typo that swaps two of them would still
    ''' compile and would quietly hand a caller the wrong identifier.
    ''' </summary>
    Friend Const ITradePlanEventsNotify_GUID As String = "E6E11F43-4B10-478F-98BF-62A719214643"
    'for handling received window information
    Friend Const IWindowInfo_GUID As String = "5D175548-03E3-4020-BD87-72FA0073D0C3"
    'associated with CommandProcessor class
    Friend Const IDataStoreResult_GUID As String = "B134AF97-C9CA-4722-B966-70B6EE1F24B4"
    Friend Const IProfitData_GUID As String = "0AD512BD-67CE-424B-988B-3875CB4370D8"
    ''' <summary>
    ''' The three CommandProcessor-related names are independent strings. Nothing links them beyond
    ''' the header above.
    ''' </summary>
    Friend Const ICommandProcessor_GUID As String = "C041DFC1-DF9D-4A76-9D9C-1317FC9B54FE"
    'OMNI classes
    Friend Const IOTListBoxOwnerDrawn_GUID As String = "D66BD36F-E02A-4D6A-AC25-E74FD08147E0"
    Friend Const IWorld_GUID As String = "A27BD9B1-A993-4F65-B6B0-CE89BFCE367F"
    Friend Const ILanraFen_GUID As String = "73423160-1433-4A3E-A9AB-6095ABEC0C4A"
    Friend Const IDataServer_GUID As String = "23B99750-D52A-4925-A3DA-CB4D85B40B34"
    Friend Const IEasySetupManager_GUID As String = "88A74343-B699-41C9-BB62-AA7F3B9324A4"
    Friend Const IEasySetup_GUID As String = "2ACFCDFB-D422-4853-81BE-377C304DCA36"
    ''' <summary>
    ''' The EasySetup manager, item and column names each hold their own value. None is computed
    ''' from another.
    ''' </summary>
    Friend Const IEasySetupColumn_GUID As String = "BD3D9851-5FE5-45FA-90CE-1B30CEF6BBFF"

    '**************************
    'Option Classes
    Friend Const IOptionContract_GUID As String = "99FE7C85-A08B-4702-AD1B-69D1B4AA5A28"
    Friend Const IOptionable_GUID As String = "FB3C9CED-6D89-434D-8D92-77B2157CEECD"
    Friend Const IOptionsManager_GUID As String = "028EEC0F-9E20-4760-ACBF-D0D889F47989"

    'OMNI Download classes
    Friend Const IOmniDataDownload_GUID As String = "628F149F-D0D5-44A0-9002-4491785E6031"
    Friend Const IOmniDataBatchDownload_GUID As String = "8FC47C32-B96E-45E0-A498-4AC31BB8FFA7"

    'TPS
    Friend Const IPairTraderModuleBase_GUID As String = "C626A910-7E67-436C-8EE6-6495DEBF5E14"

    'OMNI Classes added 29 March 2005
    Friend Const IOptionFinderSettings_GUID As String = "C2170612-CCAE-4df9-AA8E-5EC4F53B7D09"
    Friend Const IOptionSearchSettings_GUID As String = "71C98BD9-1EE2-4ce8-A476-DB39BDB4BF3B"
    Friend Const IOptionSearchEquivalency_GUID As String = "9B5811B7-7FE3-40d4-AF5C-6F44125AF8FE"
    Friend Const IOptionSearchDistance_GUID As String = "E1D2F94C-7C8C-455f-A6E3-A2786EB345B5"


    'added 01-10-2005 12:36:37 PM
    Friend Const IPeriod_GUID As String = "81DECC18-8D9E-4337-8590-723F3A9C62CE"

    ''' <summary>
    ''' Blank lines and dated headers do not affect these constants. Each entry stands alone, so one
    ''' can be inserted anywhere in the module without disturbing the others.
    ''' </summary>
    Friend Const ISDKAuthorize_GUID As String = "515BE2C0-78E3-4A5D-BAE6-EE9F5956ABBA"

    Friend Const enuOptionLabelJustify_GUID As String = "0E8AAE21-04B2-49C5-A00D-ECAE6E32672E"
    Friend Const ICIDE_GUID As String = "4060F0EC-1DB8-49A0-8A32-4572A3FD8449"

    'added 15 Apr 2005
    Friend Const ILanraFenList_GUID As String = "DD281B4A-5F26-406E-9E21-48429CCD5141"

    'added 29 Jul 2005 9:01:47 AM
    Friend Const IMultiLeg_GUID As String = "BA077BFA-0BBA-4EAC-981F-BCEB2AB7D535"

    'added 16 Nov 2005 11:27:10 AM
    Friend Const IVotingEngineLib_GUID As String = "DCB42F5B-55DA-4D8C-BE8F-300CC8385BBC"

    'added 30 Sep 2006 3:06:51 PM
    Friend Const IITSManager_GUID As String = "FF70FF22-0163-47A8-9B1C-D654FFDD8044"

    'added 09 Dec 2006 4:50:36 PM
    Friend Const IAnalyzeServer_GUID As String = "4366D79F-6F4D-4BA9-A09E-FFCDF61BF128"

    ''' <summary>
    ''' IPositionDatabase_GUID sits after the dated entries but belongs to no header. Like every
    ''' member here, it is reachable by its bare name from anywhere in this assembly.
    ''' </summary>
    Friend Const IPositionDatabase_GUID As String = "81B2E097-C86B-41F8-BCB7-F7B422E33BA7"

    'added 10/8/2010
    Friend Const IOrderStrategy_GUID As String = "D0D32492-3A0A-43A9-8E5F-855738F6BCDB"

    ''' <summary>
    ''' The dockable name closes the interface-style entries. The section that follows holds
    ''' enumeration, type and class identifiers written in the same string format.
    ''' </summary>
    Friend Const IDockable_GUID As String = "BD6F94BB-EEC2-4687-A384-34D9F4B77D1E"

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Enumerations, type declarations, etc.
    Friend Const CSFDataClassID As String = "41200164-0D3C-4F42-B176-D59962CCBBE2"
    Friend Const CSFDataInterfaceID As String = "F2CC442B-C2B7-46C8-9DC5-42F01F431CE7"
    ''' <summary>
    ''' The enu- and enum-prefixed names that follow both stand for enumerations. The two prefixes
    ''' are not interchangeable spellings of one name, so enuMode_GUID and a hypothetical
    ''' enumMode_GUID would be separate constants.
    ''' </summary>
    Friend Const enuAccountValues_GUID As String = "1ECD1006-76FA-4810-A906-CB869270555D"
    Friend Const enuBarPos_GUID As String = "B92D77CB-5BDC-4CCF-A3E2-0E373F319E47"
    Friend Const enuBrokerService_GUID As String = "61424E9B-3E09-40ED-9C30-2F297CD879EF"
    Friend Const enuBasketType_GUID As String = "31DDCA49-FDE4-499A-9195-BF4EA69FDBF2"
    Friend Const enuBoxStyle_GUID As String = "783330F9-85B9-4DB6-B628-0B0703A87133"
    Friend Const enuCalculationMethod_GUID As String = "2700B418-7895-4EE8-B54E-7884A82C280C"
    Friend Const enuBrokerHistory_GUID As String = "99262603-C96A-44F0-8411-32DF9C8B7940"
    Friend Const enuCalculationType_GUID As String = "A89725A6-1E65-4C59-A92B-25115B5B7378"
    Friend Const enuChartColorScheme_GUID As String = "4CCB418D-BE90-4F16-BF4E-FC3AB0217641"
    Friend Const enuChartField_GUID As String = "817695B7-7A11-435B-B29D-A1CCA26D8384"
    Friend Const enuDataChangedType_GUID As String = "3C457511-BED6-4476-BD92-E9D75BCE2111"
    Friend Const enuDPCalculationType_GUID As String = "36DCE01B-F96B-4576-853A-EE21703A7387"
    Friend Const enuErrorCode_GUID As String = "E6F75488-AB52-4C0E-ACCD-0C75D36C1E48"
    Friend Const enuFieldType_GUID As String = "E2C54010-1B70-44DF-8720-06CE2317CB16"
    Friend Const enuGraphProp_GUID As String = "A804531A-A9F6-4868-82F4-DD636BCFD49E"
    Friend Const enuGraphType_GUID As String = "738ED214-5257-4B39-8F53-7F2A657B5F40"
    Friend Const enuAITrain_GUID As String = "EEFD20A2-A0A3-4722-9F1D-27A7018808DC"
    Friend Const enuChartType_GUID As String = "8E38DC2A-90BE-410B-941C-34493B60C688"
    Friend Const enuDirection_GUID As String = "72992815-81E9-4ECB-8127-E408DE016186"
    Friend Const enuDPConfirmation_GUID As String = "AE8ADEE3-4FDE-44F9-A9F2-F217F1D63838"
    Friend Const enuField_GUID As String = "D56435A3-8C9E-43E7-8FB5-D30793F4AA01"
    Friend Const enuFillStyle_GUID As String = "4131FBCA-BEC2-4D50-A959-B5DA48D323A9"
    Friend Const enuKeyMasks_GUID As String = "5265B027-BF2A-4F26-82A8-F871A316C680"
    Friend Const enuLineStyle_GUID As String = "28804C8E-7327-4550-A58D-6EEFAA1A900F"
    Friend Const enuLockType_GUID As String = "65716AB5-995F-431B-8365-5ED8998731E0"
    Friend Const enuIndicatorType_GUID As String = "075025C5-A86B-49A1-9605-D38BFC6F05CA"
    Friend Const enuLineFlags_GUID As String = "61EB5EC9-C192-4EA6-99EB-33A44ACCF20E"
    ''' <summary>
    ''' enumAcceptableSignals_GUID and the other enum-prefixed entries sit among the enu-prefixed
    ''' ones. A search for "enu" also matches them, but a search for "enum" misses the enu entries.
    ''' </summary>
    Friend Const enumAcceptableSignals_GUID As String = "A16D0880-2524-4DD2-9453-BCE46A5798A1"
    Friend Const enumCalculationArrayType_GUID As String = "2CA1EE00-329C-47DF-B73D-7965FBC73FB4"
    Friend Const enumNotifyPriority_GUID As String = "B5EB4E51-9883-49D2-9F0A-B5787F5877D9"
    Friend Const enuMode_GUID As String = "EC8C6DA9-91C3-4AC6-A723-96B74E55A556"
    Friend Const enuMouseButtons_GUID As String = "589BEE5E-4E2B-4B7D-B2A7-B198D19B79D0"
    Friend Const enumShutdownMethod_GUID As String = "9A154110-F923-4F23-B64F-3C252FD264C5"
    Friend Const enuNeuralNetworkPass_GUID As String = "E7F2F8BD-7AA9-4E9E-9899-AC050E4CF79A"
    Friend Const enuAnalyzedStrategies_GUID As String = "AF9485DD-8D82-464E-95CB-235D91C89FBB"
    Friend Const enuOrderModification_GUID As String = "A0D1C894-2B9D-4383-8D73-559F742B3EA2"
    Friend Const enuOrderTransactions_GUID As String = "70EA50D9-00F3-4A36-8260-CD3DC329C129"
    Friend Const enuMousePointers_GUID As String = "C8098848-5AFF-4D1C-8A42-EFB3656FAECD"
    Friend Const enumVBAScriptType_GUID As String = "75B1E21E-77DF-4B36-9949-76A105ED6F54"
    Friend Const enuNSTimeZone_GUID As String = "E664565F-1EA8-4A13-8E8E-CF49BF7A451E"
    Friend Const enuParamType_GUID As String = "FAFDCC4F-283C-4658-941A-A11963BC3907"
    Friend Const enuPatternPower_GUID As String = "F3F4B281-1C33-4DA6-83CA-30AAAB3BF5CC"
    Friend Const enuPCDChartZone_GUID As String = "6BB68D7E-BF5C-479F-8F51-43111E20DE5B"
    Friend Const enuPCDGraphMode_GUID As String = "2AA25F6E-14E1-41C5-A1E8-699819B55774"
    Friend Const enuPeriodicity_GUID As String = "481531D2-2659-4529-8FAE-87ECDFE4E55F"
    Friend Const enuPlotScale_GUID As String = "B2EFA4F6-FC7C-4F34-8CCC-9D7E02837886"
    Friend Const enuPriceScalePosition_GUID As String = "0E58D08F-57DD-4C06-B84F-F0361696C4FB"
    Friend Const enuPriority_GUID As String = "2111C5D2-B022-436D-B06B-EC1ED29E43D8"
    Friend Const enuReportTypes_GUID As String = "12B8F27D-452F-4EE8-BFE4-3FFE194449F8"
    Friend Const enuPlaceOrderResult_GUID As String = "A749541A-34BE-40D3-A16D-D22989087FAF"
    Friend Const enuPCDDrawMode_GUID As String = "38A8D3A8-8EB0-401F-8E42-A2C6476C1A4F"
    Friend Const enuPlotType_GUID As String = "86FDC278-1C02-4A40-9528-9A1E2D9397B4"
    Friend Const enuRecalcChart_GUID As String = "2193DE48-D084-450B-8040-D921493E8BE5"
    Friend Const enuRTStatistic_GUID As String = "1E8A3E0C-5E3B-405D-A1CF-6802AE11B312"
    ''' <summary>
    ''' Each enumeration name maps to exactly one string. Two enumerations that differ by a single
    ''' word, such as enuService and enuBrokerService above, still hold unrelated values.
    ''' </summary>
    Friend Const enuService_GUID As String = "D1E68614-82BA-47CE-BC47-F352F181A357"
    Friend Const enuSignalSign_GUID As String = "AE6714D5-5059-4FF0-B90E-CE58236C329E"
    Friend Const enuSymbolClass_GUID As String = "ABB801E3-250D-497E-BF27-F3E9852F2970"
    Friend Const enuSystemClass_GUID As String = "081D98FC-27BE-48AE-A7FA-3EC73F271571"
    Friend Const enuTerm_GUID As String = "74CDE2E4-F67D-4294-B297-8E483B058C1D"
    Friend Const enuSystemSignalsMethod_GUID As String = "5C418C35-3598-4ED8-84A1-55125961A05F"
    Friend Const enuTextAlign_GUID As String = "E3578E6E-D497-4CD6-AA64-7109F34FCD10"
    Friend Const enuTrackType_GUID As String = "260F536A-1F5C-46BB-847A-839FF2D20EDA"
    Friend Const enuVotingStrategy_GUID As String = "C1099962-F196-4A70-ACBE-0DCA669C9935"
    Friend Const enuZOrder_GUID As String = "2489E844-D9AB-4A1C-A92C-169C6D72FD9A"
    Friend Const enuOrderTimeFrame_GUID As String = "0949B886-D014-4AF2-A532-011F9BAEB61F"
    Friend Const enuPatternDirection_GUID As String = "53904936-D43C-443A-AD7C-21E0289E65D7"
    Friend Const enuPatternType_GUID As String = "5580A210-AB30-4E69-9AAA-C9FBBE43B537"
    Friend Const enuPCDPalette_GUID As String = "9B74EE17-BFEF-46BF-900A-5F84DAEA6041"
    Friend Const enuPriceUnit_GUID As String = "2C1917E9-A40D-48CF-B4B1-66119A8A41EE"
    Friend Const enuMoneyZoneUnit_GUID As String = "DC53B393-7726-4B47-A91D-C2D2CC4EAB9C"
    Friend Const enuMoneyZoneHistorical_GUID As String = "D17521F4-292F-47AB-BA24-843DBB8BC51C"
    Friend Const enuRTStartup_GUID As String = "7C3129EE-885E-4FC5-90FF-94DB1F4DFD03"
    Friend Const enuSignals_GUID As String = "6EF4980A-DB1A-4FAB-AE70-E409C2830C73"
    Friend Const enuSymbolType_GUID As String = "80CA78BF-C5DC-4E00-B947-9BB4760EBAE9"
    Friend Const enuSystemPlotType_GUID As String = "BB6B2415-56D7-4A9A-B468-38A12EB8C355"
    Friend Const enuTextFormat_GUID As String = "245888A6-DDAB-43F2-B481-BD855EAB9CFC"
    Friend Const enuVBACompileProject_GUID As String = "F6BFAA41-007F-4B98-83AC-50BA6E8F2EA3"
    'added 06 Oct 2003
    Friend Const ScrollDirection_GUID As String = "0F006B0D-66D8-4048-B04F-1F536809F77A"
    Friend Const enuRTStatusCode_GUID As String = "E2B1E576-DBC3-4F89-B7F6-498CF8D0712F"
    Friend Const enuStops_GUID As String = "A27174D3-4C3D-49A1-AA72-D7BB128BAD77"
    Friend Const enuSystemPalette_GUID As String = "12AC25C4-163E-4ECD-A2CE-F369378B61AD"
    Friend Const enuTestPeriodType_GUID As String = "4D32B012-7534-4E11-B7F1-276C261A63D4"
    ''' <summary>
    ''' The enuUnitType entry ends this run of enumeration names. The next headers group further
    ''' enumerations by component, while the naming and value format stay the same.
    ''' </summary>
    Friend Const enuUnitType_GUID As String = "2EA6036A-F325-497B-802C-286CB77CEC3F"
    'added 31 Jan 2004
    Friend Const GivenProperty_GUID As String = "72256567-88DA-400E-B516-C42A743ECD28"
    'Chart Component Enums
    Friend Const enuGlobalCurrencyIndicator_GUID As String = "14CACB2C-BD62-4982-8098-A214ADAE6C6D"
    'Broker Component
    Friend Const enuAccountType_GUID As String = "74B14163-C5CB-43F9-A1DF-14BC70B8E2CD"
    Friend Const enuAlertStatus_GUID As String = "FAD10429-BD4D-4DDC-ABCD-7BC94557623A"
    Friend Const enuAlertType_GUID As String = "B8FFC9D9-7B14-4F91-832B-EBD29085AEB8"
    Friend Const enuAnalysisChangedType_GUID As String = "49449049-072D-4E4C-A271-701ABD158D8E"
    Friend Const enuCheckState_GUID As String = "E4324840-5154-4756-A63C-D46E6030C50E"
    Friend Const enuCommissionReference_GUID As String = "AAC715F5-1258-4197-8B05-9B6C039ACEBD"
    Friend Const enuBadTicksFilter_GUID As String = "D2A138F2-41C9-48FA-8983-6AFA1A52E4DB"
    Friend Const enuOptionsSimData_GUID As String = "C9B41424-4B16-4F61-98FD-E13560AF52B6"
    Friend Const enuTemplateTarget_GUID As String = "8EBAA381-EB90-467A-B3D6-4EDB62D48A01"
    Friend Const enuOptionsClass_GUID As String = "1B199BE9-1423-4A8F-9E90-A2310262FC23"
    Friend Const enuConditionType_GUID As String = "78D1B26B-594F-4FF2-9516-8AE5816F5933"
    Friend Const enuEntryType_GUID As String = "6B91A606-9D90-4BB7-9266-4F3D9F060622"
    ''' <summary>
    ''' The market-side and fulcrum entries are plain strings. Nothing in this module ties an
    ''' enumeration's members to its GUID, so changing an enumeration elsewhere does not require
    ''' editing its entry here.
    ''' </summary>
    Friend Const enuMarketSide_GUID As String = "6E1CAC59-FA86-431A-ACE6-9EA162F1268C"
    Friend Const enuFulcrumTradeRule_GUID As String = "1DB8CD56-5080-46C2-BFF6-C8D5CE9B211D"
    Friend Const enuFulcrumArmedRule_GUID As String = "AA5438BC-A050-4283-A7BD-51178B440B47"
    Friend Const enuFulcrumTradeCondition_GUID As String = "8743A5EB-94D4-4C39-BF91-9E672EEC35D9"
    Friend Const enuFulcrumState_GUID As String = "12BD2EC2-5D17-4D16-8FA4-A001E0AF4FF0"
    Friend Const enuOrderAction_GUID As String = "1F45720F-FD0D-4F11-A017-C10101F3E64B"
    Friend Const enuOrderEvent_GUID As String = "8F7CFC4E-7D18-4738-9F57-23AC6E5310D3"
    Friend Const enuOrderType_GUID As String = "A5882D72-C606-423D-8668-B2C64F3ABE15"
    Friend Const enuOrderClass_GUID As String = "58A0CE11-5D01-468F-9E2A-F2BE6A5AF282"
    Friend Const enuOffsetDirection_GUID As String = "F54362B0-4C8F-4906-BEF7-89F1ECD9AD26"
    Friend Const enuOffsetUnit_GUID As String = "28F81CBE-9CE5-47AF-9353-F441C2C24D56"
    Friend Const enuSDKCollectionType_GUID As String = "684EA948-4ED2-4DFB-AE68-AAE77DC5E478"
    Friend Const enuTaxType_GUID As String = "A9E8E966-1473-47E2-8B07-FB3D21EED4F0"
    Friend Const enuTimeInForce_GUID As String = "8654BB7F-29EE-40CE-B73C-BF97C2A57AF4"
    Friend Const enuTransactionType_GUID As String = "1136C89B-A4AC-455B-BBEB-4B645371F645"
    Friend Const enuTSType_GUID As String = "384441F2-6833-4633-ABEC-1DED38D0E878"
    Friend Const enuValidationError_GUID As String = "0EF98B5A-3A8A-43AA-B827-56613442F294"
    Friend Const enuVirtualType_GUID As String = "A841EEA8-5002-4984-AF97-1EC303CC7031"
    Friend Const enuSimulationPeriod_GUID As String = "FFD38DF0-40C4-4B79-B66A-E46294089CDB"
    Friend Const enuSymbolSource_GUID As String = "776B3676-360E-4B3D-8604-430E486EB62B"
    Friend Const enuAllocationMode_GUID As String = "1C65CF47-AC55-45C0-B198-EB8D9C4479DD"
    Friend Const enuOptimizationGoal_GUID As String = "C389389E-7C1E-45F2-B7F0-F9D0DE127F3D"
    Friend Const enuPositionUnit_GUID As String = "E11DC375-703F-4C37-AD10-AE9432387E52"
    ''' <summary>
    ''' The command, draw, profile and owner-drawn names each hold one value. Adding a member to any
    ''' of those enumerations leaves its GUID here unchanged.
    ''' </summary>
    Friend Const enuCommandId_GUID As String = "1F13B879-59A7-4839-94C7-479155E21D0E"
    Friend Const enuDrawCommand_GUID As String = "FDACED75-2013-4B9C-8EC1-0D122D4BCF24"
    Friend Const enuProfileMode_GUID As String = "DFB8CE5C-04A8-4FEC-BE40-9D0C0D7D998A"
    Friend Const enuProfileType_GUID As String = "C1B9D86D-4A7B-4F5C-982C-BF5A5CF08EEA"
    Friend Const enuEntryCalcOptions_GUID As String = "B2E5BB97-C0B5-485B-AEA7-6A452F4C5057"
    Friend Const enuOwnerDrawn_GUID As String = "4AC68D90-0ED1-454A-8DC3-B338A70F33D7"
    'for handling symbol commands
    Friend Const enuScanList_GUID As String = "7FD48E30-F3E5-4F3A-839C-90EFE1E6F979"
    Friend Const enuSymbolCommand_GUID As String = "0A2A5DBB-1FC2-4729-81DC-A3091F819C8C"
    Friend Const enuSymbolTestPriority_GUID As String = "5A63912B-F7FD-47C7-AFCF-E902A4717D5B"
    'License related
    Friend Const enuProcessRequire_GUID As String = "0A75D84D-4DCB-4E64-92B2-78AD37D73E5C"
    Friend Const enuReleaseType_GUID As String = "4836407E-9EA3-400C-B3EA-537B42C58ED8"
    'added 10/17/2011 for leverage
    Friend Const enuLeverageMode_GUID As String = "B0227E07-A000-4BC3-A353-596BC47F2E80"
    ''' <summary>
    ''' This value and enuLegOperator_GUID below it mix lowercase hex groups into otherwise
    ''' uppercase text. They parse to valid Guid values, but any test that checks the raw string for
    ''' uppercase or compares it as text will treat them differently from the rest.
    ''' </summary>
    Friend Const enuOptionTargetType_GUID As String = "D73464D1-B024-4d44-98F4-02D643871A58"
    Friend Const enuOptionFinderDirection_GUID As String = "76741CA9-26A4-4560-93BB-1F0BBE0D8CD2"
    Friend Const enuOptionSearchObjective_GUID As String = "5A0E6E51-E88E-4992-BDAA-516D45BBBA76"
    Friend Const enuLegOperator_GUID As String = "256B1C36-6FF4-42a8-91CD-233CC9175258"
    'added 09 Oct 2002
    Friend Const TSTATS_GUID As String = "16ADB9A4-C00D-4A41-B5B4-8B40FDB2E4FD"
    Friend Const tTrendLine_GUID As String = "0BF60FF7-2F8A-4B6F-9C50-4D073E488EFB"
    'OMNI Types
    Friend Const TypeOrderRec_GUID As String = "30185A0A-F414-4A52-947E-7156A3C4BE11"
    Friend Const TypePatternData_GUID As String = "DA796AC0-57B9-48FA-BE3E-6FC06CA4111C"
    Friend Const TypePlotTemplate_GUID As String = "4B5B5656-067F-4109-B4F6-4A64E7F93BB7"
    Friend Const TypeSymbolInfo_GUID As String = "321418C0-2EF8-4B49-95FF-1B4C5EC43CB4"
    Friend Const TypeResult_GUID As String = "EE6F0442-A26E-432A-BD75-7A3E26B44C13"
    Friend Const TypePatternResult_GUID As String = "9E0F7A81-B504-4CED-AEE0-A080F46DB08E"
    Friend Const TypeAnalyzeSettings_GUID As String = "66B9A6D5-92E0-47B4-8DC7-950A44543712"
    Friend Const tSymbol_GUID As String = "68F6F6B1-D109-4CE2-B064-5281F5DC6150"
    Friend Const TypeSysStats_GUID As String = "22ED2B1B-D7E3-4C7B-8AAC-995683B656A7"
    'Broker Types
    Friend Const TypeTradeCommissions_GUID As String = "CB933676-EFBD-4E78-9628-479431D72573"
    ''' <summary>
    ''' The account, quote and trade plan record names each hold a separate value. The three
    ''' TypeTradePlanState variants below the base name are not derived from it.
    ''' </summary>
    Friend Const TypeAccountTransaction_GUID As String = "39C2637C-E0F7-4738-8957-BFEE9FA14D2C"
    Friend Const TypeAccountCommission_GUID As String = "C4BF37B8-DB17-48A0-9615-802F36870EB6"
    Friend Const TypeLevel2Quote_GUID As String = "078CDF61-5256-48E5-A503-F6098BC7DDE0"
    Friend Const TypePositionTransaction_GUID As String = "6EA7BF44-AEDE-44CE-B358-6A40A51F5D55"
    Friend Const TypeQuote_GUID As String = "BCDB648C-341B-4419-985A-41BE4FA301BC"
    Friend Const TypeTradePlanState_GUID As String = "3DDD2FD4-CEB7-4D12-BB22-5C1A7A64D215"
    Friend Const TypeTradePlanStateVirtual_GUID As String = "411EC6C1-E477-41EE-9F62-BD4E90F32651"
    Friend Const TypeTradePlanStateFulcrum_GUID As String = "5B36D561-9F27-4798-9F98-6817CA80BB02"
    Friend Const TypeTradePlanStateOrder_GUID As String = "B239FCFF-9EC9-4B0D-86C7-D0FA5D9CD0CC"
    Friend Const TypeTSQuote_GUID As String = "2EE59106-7F39-42AF-BF70-61EA4FC31D5E"
    Friend Const TypePlaceOrderDetails_GUID As String = "0C8B050A-42C9-440D-8FEC-8965511AB505"
    Friend Const TypeExitInfo_GUID As String = "99C4B446-330E-449D-83C6-82953920CCD2"
    Friend Const TypeStopInfo_GUID As String = "FB785573-AC30-43C3-8AB8-A419B6D77363"
    'added 12/07/2006
    Friend Const TypeSimulationParams_GUID As String = "523F9132-8BDB-46DB-9DE5-0DA26A1CF02A"
    Friend Const TypeHotStrategyFinderSettings_GUID As String = "2C3E1FF0-2C3F-4248-B25D-D69886BF0211"
    Friend Const TypeStrategyRecord_GUID As String = "4FB89F33-C044-4F6A-858C-82D5DB908ED0"
    Friend Const TypeHotStrategyFinderStats_GUID As String = "13AFA15B-3C6F-467E-A6EB-F1A585C9AF57"
    Friend Const TypeHotStrategyFinderResults_GUID As String = "D42E989E-DBEC-4F10-8315-67B4DF45BADF"
    Friend Const TypeHotStrategyFinderBin_GUID As String = "1DF062FE-E681-4B8A-A890-EFAC4D34805F"
    Friend Const TypeHotStrategyFinderRunResults_GUID As String = "23351975-7A53-42C6-80BF-AFA1B6134472"
    'added 02 Sep 2004
    Friend Const tScale_GUID As String = "D515D336-45DD-4C6A-B90C-24C2A9EFAFF1"
    Friend Const TypeUserScale_GUID As String = "F1155677-EF16-47E0-9CB8-F62FDA9D5D79"
    'added 19 Jul 2006
    Friend Const COrderStrategy_GUID As String = "E126C44F-E743-4A7F-A648-E7030C088ACC"
    Friend Const COrderTradePlan_GUID As String = "F4091792-E72B-4C41-9A19-0B8A8D9C1BAD"

    'added 01 Nov 2006
    Friend Const CEquityParameters_GUID As String = "19BBD1D7-FF23-4C6C-BDF5-EA5F9D849914"
    Friend Const CEquityOrder_GUID As String = "524B100B-B0DF-4A5F-A64B-6B9F3132EFE1"
    Friend Const CEquityStatistics_GUID As String = "B5CCB2C6-53FA-479A-8DEF-359114A5A1D7"
    Friend Const CEquityRunDetails_GUID As String = "8B612AB0-9263-45AE-BA32-AB4C84F6D625"
    Friend Const CEntryDetails_GUID As String = "34E1F87A-8841-49E2-9AF5-BEB206DB30AF"
    Friend Const CChromosome_GUID As String = "8259BE2E-044A-43F0-8909-B8E999A5FE38"

    ''' <summary>
    ''' The two PNF names and the group voting entries after them each hold their own value. A
    ''' misspelt name fails to compile, but a misspelt value is accepted silently.
    ''' </summary>
    Friend Const CPNFBox_GUID As String = "377AC809-CD58-4CD5-83A3-C5864D0765CB"
    Friend Const CPNFColumn_GUID As String = "27C1A53A-28F4-4398-A68D-229DB3BEB4B3"
    Friend Const enuGroupVotingMethod_GUID As String = "0C4D8C2D-94C6-41B9-AE33-EAC66FA6FF52"
    Friend Const TypeGroupTraderSettings_GUID As String = "31AFF48A-522E-4AB0-BAAE-48A486A14647"

    'added 14 Nov 2007
    Friend Const enuTrendlineProp_GUID As String = "0E59BE66-78B8-49FC-AD21-D2F4C9EE0960"
    Friend Const enuFulcrumProp_GUID As String = "053BE80E-78C0-42C8-B62F-40A6E7B30D08"
    ''' <summary>
    ''' TypePoint_GUID, t_RTFieldChange_GUID and the two info records mix three prefix styles in one
    ''' group. Each is still reached only by its exact name.
    ''' </summary>
    Friend Const TypePoint_GUID As String = "248E9CF3-6207-4BEC-83D0-6C173B957AB4"
    Friend Const t_RTFieldChange_GUID As String = "0428F080-E1B9-4B35-A1D5-D0743AFC9482"
    Friend Const TypeBarInfo_GUID As String = "77959B87-6AA0-426A-A0EF-102AA6FA0299"
    Friend Const TypeQuoteInfo_GUID As String = "763B5260-FE32-4CC4-AE75-4823BF341E32"
    'added 01 Apr 2008
    Friend Const enuChartSpeed_GUID As String = "BA6170FC-4750-4713-A379-F3C1F70C4E65"
    Friend Const enumRunType_GUID As String = "F8B6A3A3-16EA-4A49-929B-081657F42E97"
    'added 07 Aug 2008
    Friend Const enuTradeTypes_GUID As String = "98202C2F-5295-4478-8BAE-7F216BD5B60E"
    Friend Const enuListRunOptions_GUID As String = "7E99867C-B5E1-4939-A5B5-A6679A2734A5"
    Friend Const enuStrategyExitType_GUID As String = "BF592894-67CB-4F39-987F-689C9EC65842"
    Friend Const enuStrategyOptimizationType_GUID As String = "AFB1C80D-D1A1-4A29-B54D-C5EF4230B992"
    'added 22 Feb 2009
    Friend Const enuPortSimCompareField_GUID As String = "8F5C3FEA-9F6E-4A52-8041-50A359060857"
    ''' <summary>
    ''' enuPortSimCompareField_GUID and typePortSimCompareField_GUID share a base name but hold
    ''' different values. The prefix alone decides which one a reference picks up.
    ''' </summary>
    Friend Const typePortSimCompareField_GUID As String = "0EDA9D13-93FA-4C13-B3F1-DB9C3FE557F2"
    Friend Const enuPivotPointType_GUID As String = "E5334729-BE02-4457-9C0E-16CA654CD29A"
    'added 3 July 2009
    Friend Const TypeSortRecord_GUID As String = "24E0873C-9971-4C1D-832D-3536903329E4"

    Friend Const enuSortType_GUID As String = "B9EEF778-7673-40AF-BD29-0BC61EB2B4C9"
    Friend Const enuPrice_GUID As String = "8A0C2A44-AC16-48E3-9D9E-A859E884FCA8"

    'added 3 August 2009
    Friend Const enuFLGrid_GUID As String = "0A8CD802-9C3B-429A-A1FD-63664AED7A95"

    'added 1 Dec 2009
    Friend Const enuDeleteData_GUID As String = "81C88A41-7CB0-41EA-AA63-F87388884F9C"
    Friend Const enuImportType_GUID As String = "7F4DB82D-B369-4727-B44E-D87D20875777"

    'added 20 Dec 2009
    Friend Const enuSignalAlertDirection_GUID As String = "56E11411-1795-49BB-BF73-26D6C9B93744"
    ''' <summary>
    ''' TypePatterinfo_GUID is spelled as it stands. A reference written with any other spelling
    ''' will not resolve to this constant.
    ''' </summary>
    Friend Const TypePatterinfo_GUID As String = "56D15834-8E3E-4EBD-8619-2935A8F6FE13"
    Friend Const TypeCCSymbol_GUID As String = "C00A4787-B001-4FBF-8C50-8AFA6FBD2453"

    'added 02 Jul 2010
    Friend Const enuPitchforkProp_GUID As String = "4F57A723-9A33-46A6-945E-00E07DA28CBF"

    'added 07 Oct 2010
    Friend Const enuOutRangeProp_GUID As String = "416AEA12-1BD5-4B84-902A-645B38E803A8"
    Friend Const TypeOptionCurvesInfo_GUID As String = "488C30D8-4DDB-4271-891E-8D072A292F4B"

    'added 04 Jan 2011
    Friend Const TypeThrottleTrade_GUID As String = "E1514DF4-D74F-4fe6-9436-E1D538D548F8"
    Friend Const enuHigherTimeframesMethod_GUID As String = "9CD94D40-7AC4-41ae-831A-E569E0F6EC44"
    Friend Const enuTargetMethod_GUID As String = "8BC462C6-C125-491d-B69C-EB9FF68047A8"
    Friend Const enuTargetMode_GUID As String = "729D8969-35FE-4edf-9455-9BA9A2828EC6"

    'added 2 May 2012
    Friend Const enuFLColumnClass_GUID As String = "FE283B75-C689-4642-A85D-7882E44D6FA6"
    ''' <summary>
    ''' enuTradingSession_GUID and enuTradingSessionEx_GUID further down are distinct constants with
    ''' unrelated values. Adding an Ex variant means declaring a new entry, not changing this one.
    ''' </summary>
    Friend Const enuTradingSession_GUID As String = "E56703D1-4DAC-47f1-9CB7-DE6E249F702A"
    Friend Const enuOptionType_GUID As String = "904E01F9-D2E4-451B-9665-54ABF5D02925"
    Friend Const enuModelingDataUpdate_GUID As String = "B420FF9F-14FA-4adf-A31A-94209D7BAC89"
    Friend Const enuNTBCalcPrice_GUID As String = "6C16BC38-0924-4ed8-BC75-4B69F011736D"
    Friend Const enuEventPriority_GUID As String = "B1DCC656-0043-4538-9219-EA55362A205F"

    Friend Const enuInvestmentMethod_GUID As String = "7D0FF41C-3D3F-4e4d-938F-870152F848FF"
    Friend Const enuSeasonalityFloatingPeriod_GUID As String = "74592CE9-5810-439f-8204-4B5ED588D933"
    Friend Const enuSeasonalityPeriodicity_GUID As String = "9A198051-E8D5-4ef1-A1F4-D2EA2F91F76B"

    'added 10 Feb 2013
    Friend Const enuSectorPlacement_GUID As String = "9E6AE322-DD7C-46E8-83B8-3FF5F8A2E4F2"
    ''' <summary>
    ''' Each entry added under a dated header follows the same rule as the rest: one Friend Const
    ''' String per name, readable anywhere in the assembly.
    ''' </summary>
    Friend Const enuFundamentalHistoricalField_GUID As String = "605DAD98-4FC6-4579-BA5D-7D50CFCF31EA"

    'added 02 July 2013
    Friend Const enuOmniScanListType_GUID As String = "98AA033C-BABF-402B-9FE7-FBF043D143EA"

    'added 08 August 2013
    Friend Const enuTestPeriod_GUID As String = "8A276E45-7CA9-41EA-BD47-273048161E41"
    Friend Const enuTimeframeMethod_GUID As String = "17144884-DA46-46D2-8519-28DA3D91AFFB"
    Friend Const TypePatternSystemInfo_GUID As String = "91894887-D394-4C07-BC01-FFC56EA59C85"
    Friend Const enuTradeSizeUnit_GUID As String = "F8EB9B62-81CE-4A17-AC3F-D799B732D458"
    Friend Const enuTimeframe_GUID As String = "8EF29B52-ADC0-41AD-9913-AD6675D6D2B0"

    'added 28 May 2014
    Friend Const enuCysaTroField_GUID As String = "BC51A81F-2C6F-49AA-A0D5-1746F803BC12"
    ''' <summary>
    ''' The CysaTro names are kept exactly as spelled. The enumeration and record entries hold
    ''' separate values.
    ''' </summary>
    Friend Const TypeCysaTroSymbol_GUID As String = "D1B28E40-E1E3-48BF-8A3A-D88F258EECB5"

    'added 13 Jan 2015
    Friend Const enuBrokerDateFilter_GUID As String = "1C2D299D-00DE-4F2B-8B0D-E6CE6FA1EA55"
    Friend Const enuTradingSessionEx_GUID As String = "A648CF27-8531-4D0B-9DCE-597C557759D2"

    'added 2/27/2014 for code migration
    Friend Const ctlBase_GUID As String = "B85DDBE5-9B1C-4B3D-80DE-574EB98F45D4"
    Friend Const ctlNSListViewExtended_GUID As String = "CE07B629-C1E3-4FF4-9AEE-76F3A8EC1EDC"
    Friend Const ctlVB6UserControlBase_GUID As String = "235CC3F6-0D55-4DCB-AC66-B98F714E35DE"

    ''' <summary>
    ''' frmMsgBoxClassID, frmMsgBoxInterfaceID and frmMsgBoxEventID form a set of three independent
    ''' values. Each must be edited on its own, and before adding another entry, search the module
    ''' for the new value as well as the new name, since a duplicated value would compile without
    ''' complaint.
    ''' </summary>
    Friend Const frmMsgBoxClassID As String = "D2EC542D-0624-4133-9C53-C3C6C814F7C6"
    Friend Const frmMsgBoxInterfaceID As String = "105F4D56-50BA-4663-B77A-749C12BF471D"
    Friend Const frmMsgBoxEventID As String = "368E2BE4-039D-46E0-9F54-85EA08226FC1"
End Module
