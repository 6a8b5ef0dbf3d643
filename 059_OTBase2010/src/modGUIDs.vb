'==================================================================================================
'Purpose:  GUID's and class ID's for the OTBase 2010 components.
'==================================================================================================

Module modGUIDs

    ''' <summary>
    ''' Friend scope lets any code in this assembly use the name and hides it from other assemblies.
    ''' As a Const, the string is substituted at compile time wherever it is read, so a new value
    ''' takes effect everywhere only after a rebuild. The text uses the 36-character hyphenated
    ''' 8-4-4-4-12 hexadecimal form without braces, which New Guid(String) and Guid.Parse accept
    ''' directly.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "C338ECDC-888A-4253-A375-2F5D167FFE7D"
    ''' <summary>
    ''' Holds a class identifier that belongs with the interface identifier on the next line. Both
    ''' use the same brace-free form as the assembly value above.
    ''' </summary>
    Friend Const CBaseLibClassId As String = "35423061-B6BE-4525-810E-45ABE49F2987"
    ''' <summary>
    ''' Like every entry in the module, this is a compile-time constant. It can therefore be passed
    ''' as an attribute argument, which a variable or a Guid instance could not be.
    ''' </summary>
    Friend Const CBaseLibInterfaceId As String = "56295FB2-E46B-4571-B38C-65FE60CB20E7"
    ' INTERFACES (Aphrodites.dll)
    Friend Const INSVotingSignalsGUID As String = "CBA1D98D-EE28-4507-833E-D4EDCA9B8505"
    ''' <summary>
    ''' Each constant in this block holds one interface identifier. The module only stores the
    ''' strings. Nothing here checks that a value is well formed or unique, so a mistyped character
    ''' would surface only where the string is parsed or compared.
    ''' </summary>
    Friend Const INSVoteLineGUID As String = "7A009E2A-2902-4713-AEFB-4E7DEA356DA5"
    Friend Const INSIndicatorGUID As String = "F1C322CD-5288-488F-976E-CE8C77170CDB"
    Friend Const INSStopInfoGUID As String = "6EA7C794-1123-45EF-81D8-9EE785D847B4"
    Friend Const INSStrategyBlockGUID As String = "5EDF4BC5-AF87-42A7-83A9-3FDA060E872A"
    Friend Const INSMeasureGUID As String = "294917A0-C0B4-40CA-9D87-5ACD760F1ACB"
    Friend Const IOTSystemGUID As String = "BB20ACFA-5D83-4071-98F1-DED7D0F333A9"
    Friend Const INSStopsGUID As String = "20EDC3F7-4B32-4D3F-B731-9AEC659AC393"
    Friend Const INSSDKTestingGUID As String = "D7A08091-E83A-4E94-802E-E08B29AD9A3F"
    Friend Const INSAnalyzeNotifyGUID As String = "BD8464F6-9A87-44E9-B260-04C0D14389A1"
    Friend Const INSDataNotifyGUID As String = "A98EDCD2-57ED-41A5-83AB-D1D67608F72B"
    Friend Const INSCalculationsGUID As String = "22C19D68-BBB3-4C23-8385-FFDE530C4A48"
    Friend Const INSMouseGUID As String = "DE084A76-E181-4CCD-8F8F-7F100FB35FDC"
    Friend Const INSMouseCBGUID As String = "367AF405-3131-41D9-8909-4F0E3E5D6C7E"
    Friend Const INSMouseFormGUID As String = "572D13EB-F661-4520-9C25-DFEC630CBCA2"
    Friend Const INSLoadSaveGUID As String = "428C4106-9610-44F4-8F31-C004286F33C1"
    Friend Const IOTTestingGUID As String = "FB7C8B3F-9CEF-4463-BE7B-36D75EBB9E2D"
    Friend Const IOTVBAScriptNotifyGUID As String = "1549DD5A-9638-47F5-BA6E-4CB2E15690D4"
    Friend Const IOTWalkForwardGUID As String = "EA961054-9827-4FB2-9D22-3ACDBFB92985"
    Friend Const INSBrokerCommGUID As String = "08FBC588-9D53-4131-92DF-83FF5343AD3D"
    Friend Const IOTDPMgrGUID As String = "EF1BD723-9263-4AE8-ADEA-29C0DD4B4805"
    Friend Const INSSymbolGUID As String = "C67CC22F-E766-4E23-BADD-F96C22B13A4E"
    ''' <summary>
    ''' IOTCotGUID and IOTCOTCommodityDataGUID differ by more than letter case. Visual Basic
    ''' identifiers ignore case, so two constants whose names differed only by case would be
    ''' rejected as duplicate declarations in this module.
    ''' </summary>
    Friend Const IOTCotGUID As String = "F7CDE70A-1A43-4865-AF35-0C7BF2B818EE"
    Friend Const IOTCOTCommodityDataGUID As String = "6DFF2A64-0321-421B-88F7-129158B4C90A"
    Friend Const IOTSeasonalityDataGUID As String = "30F163CA-5F4B-42D6-834C-6D470BF00EE9"
    Friend Const INSDPGUID As String = "A995D53E-F62D-42B8-9437-18CDA46D2D80"
    Friend Const INSDisplaySettingsGUID As String = "755DEA55-EDA3-419F-988D-A8D0522396CF"
    Friend Const INSPlottableGUID As String = "663BA8A7-0B9B-4878-A215-BC4ED328E1B3"
    Friend Const INSPlottableSettingsGUID As String = "721C6762-D874-4462-AFE3-CBA2C46C4BFF"
    Friend Const INSINIGUID As String = "49AE1FAA-55FB-4A8F-84B5-CD6BA9C5464E"
    Friend Const INSIndicatorLibGUID As String = "5A01214B-08FE-480F-848A-7BBAA187D593"
    Friend Const IOTRTDataGUID As String = "167F80E3-98F7-4317-8497-005F9FFC74DC"
    Friend Const IOTDataNotifyGUID As String = "0015627D-1DE8-4003-8EF0-1E0F41D2D913"
    Friend Const IOTDataNotifyTicksGUID As String = "881CBEA8-52C6-48C9-843F-E7776BD7B820"
    Friend Const IOTDPGUID As String = "46EFCBB4-361E-47B3-8A00-E44B50767D09"
    Friend Const INSTradePeriodPCGUID As String = "F1BEEB7D-D2A3-4238-996B-83AE9E4A69D5"
    Friend Const IOTGraphGUID As String = "C51D851F-1811-4375-9F5A-F6971962187C"
    Friend Const IOTGraphManagerGUID As String = "406A5E24-C712-450F-85E9-DE2237BDD6B4"
    Friend Const IOTCollectionGUID As String = "F534DBFE-FDE0-4110-868B-CE394E061560"
    Friend Const IOTPictureGUID As String = "A7EE2E86-4154-43AC-AFE6-738E9B52806F"
    Friend Const IOTSystemPlotGUID As String = "3F1E2343-54A5-42E7-B130-830B04C30D0E"
    Friend Const IOTSystemPlotExGUID As String = "66003CB2-DE4E-4C4D-8D06-43EE70582B7B"
    Friend Const IOTSignalsGUID As String = "BC5E9113-E6B0-4EA7-A2A1-92A288BDB404"
    Friend Const IOTSignalsExGUID As String = "40CB562A-530D-400F-9EAD-8E9AD35AF4AF"
    Friend Const IOTDownloadGUID As String = "BBCF9E8C-EA08-4E26-85D8-70CBA4F64633"
    Friend Const IOTProcessGUID As String = "04507243-3AD9-495C-B401-732890A6CEB8"
    Friend Const IOTProcessStatusGUID As String = "4BD51A3F-2B46-46EC-BE19-FBB7848B8C0E"
    Friend Const IOTProcessV2GUID As String = "E69B5F01-9827-469A-B351-49F6095DA271"
    Friend Const IOTRealTimeV2GUID As String = "58233453-7B0C-404A-90FB-9649AA404FA6"
    Friend Const IOTRealTimeClientGUID As String = "1282580B-0A24-4D83-9A44-3E3AA0E380F5"
    Friend Const INSTimeZoneMgrGUID As String = "172F4FF9-6AD5-4D38-814B-38F5BA807B23"
    Friend Const INSTimeZoneGUID As String = "3D102021-C1F5-4FDF-9C39-24327F2A75FB"
    Friend Const INSChartGUID As String = "1E387745-C3F7-4CC2-8DD8-DFE3AAD800B1"
    Friend Const INSChartMenuEventsGUID As String = "F6A66074-1470-4201-A266-A92E6B679990"
    ''' <summary>
    ''' Declaration order and section headings mean nothing to the compiler. This entry sits in the
    ''' interface block but is an ordinary string constant like the others, and moving it to another
    ''' section changes nothing.
    ''' </summary>
    Friend Const enuChartRightClickGUID As String = "BB219C35-E293-4652-977B-4832A2AECD4B"
    ' INTERFACES (OTGodsManager.dll)
    Friend Const IAccount_GUID As String = "2508756A-BCDC-4C8D-A733-C5BF080359E8"
    Friend Const IAccountCollection_GUID As String = "148234CD-3043-4C4B-B444-A68F3D878CAC"
    Friend Const IAccountEventsNotify_GUID As String = "D622996F-0BB0-43F0-8573-BF0C64C6801D"
    Friend Const IAlert_GUID As String = "E1C9539A-3154-4429-88AD-1F6183B1E192"
    Friend Const IAlertManager_GUID As String = "32D1C7AB-CADC-4FF6-8B14-3FF14D2B3839"
    Friend Const IAlertNotify_GUID As String = "8456DCCF-8DC2-4D18-9700-FA332EAD7F94"
    Friend Const IFulcrumNotify_GUID As String = "61EA0E5A-5316-423F-8B68-9070EB0E14F2"
    Friend Const IAnalyze_GUID As String = "B6A5D9A3-C10F-4A76-A027-16F170766092"
    Friend Const IAnalyzeManager_GUID As String = "2262879A-B96F-4A5C-A7E4-360ABC2DDC5E"
    Friend Const IBrokerClient_GUID As String = "7CFC01FA-9DEC-40E1-ACA2-1EB18C94F346"
    Friend Const IBrokerClientCollection_GUID As String = "AE1FD90D-7E20-400B-9383-1CAA5CEE54F6"
    Friend Const IBrokerEventsNotify_GUID As String = "BD51C2F7-3C74-43D2-AE10-E8E4BEFE2768"
    Friend Const IBrokerManager_GUID As String = "0C06D8BF-AD0D-446A-8BDC-B90DA6F5CC10"
    Friend Const ITelvoDexager_GUID As String = "4D4151CD-C967-495F-B7FF-8B675FE23DDC"
    Friend Const IGameControl_GUID As String = "AF0AB328-5B19-4DD6-9F8C-4DF449924ED4"
    Friend Const ILabControl_GUID As String = "84E7EE65-E702-4A49-AAE6-06E3F17EEC61"
    Friend Const INSBrokerage_GUID As String = "2FDA9F82-1DC9-4F7E-9E4D-E3E6C5C49BA4"
    Friend Const INSCollection_GUID As String = "EF696161-A67E-4694-B1F0-3709108330B1"
    Friend Const INSGenericCallback_GUID As String = "562C9057-7516-4625-A275-8E50AFFE5D32"
    Friend Const IOrder_GUID As String = "9522E4DA-15B4-4A49-B0E3-DA6A1A1B5B18"
    Friend Const IOrderNotification_GUID As String = "9658EDA6-94F7-4299-8D8E-70D73B394714"
    Friend Const IOrderNotificationCollection_GUID As String = "85662751-4121-4A6D-B5B0-68B9C120B29B"
    Friend Const IOrderSupport_GUID As String = "B8399429-1A2B-4D6E-9F4E-8918BF25CF71"
    Friend Const IOrderCollection_GUID As String = "38674E92-96C5-4E52-BAA3-F04B6B0C6F56"
    Friend Const IOrderEventsNotify_GUID As String = "3F0C3AAA-CD90-4697-8C25-AC6324A6A296"
    Friend Const IOrderHistoryList_GUID As String = "11A774D7-C474-4296-AA59-DABF87CEE741"
    Friend Const IOTAnalyzeNotify_GUID As String = "9CB02395-82D0-4D1A-8A59-D59740E89327"
    Friend Const IOTGraphNotify_GUID As String = "2CF09CB0-54CB-4A2F-90F1-324B435B7A59"
    Friend Const IOTLanbeTro_GUID As String = "0B810002-FD49-477F-B391-D715A1965FCD"
    Friend Const IOTUIDataServer_GUID As String = "34A55F20-A92D-4EC8-A770-EF1CF24F79FA"
    Friend Const IOTUtility_GUID As String = "06DE4B3E-BEB5-4866-AB12-B85132606623"
    Friend Const IOrderNotificationEventsNotify_GUID As String = "219525EB-289D-422C-8C86-01B40621FE3C"
    Friend Const IPosition_GUID As String = "2D14C44B-E9DD-4952-9EA7-20E22AFB90ED"
    ''' <summary>
    ''' This value mixes lowercase hex digits with uppercase, as a few others in the module do.
    ''' System.Guid parses either case to the same value. An ordinal text comparison against an
    ''' all-uppercase form would call them different, so such comparisons agree only after both
    ''' sides are parsed to Guid.
    ''' </summary>
    Friend Const IPositionManager_GUID As String = "1E3894B5-5039-404d-A6DF-FFA96EE10B6C"
    Friend Const IPositionCollection_GUID As String = "E1DEF870-69E6-4EAC-B3E7-49E550E8EE02"
    Friend Const IPositionHistCollection_GUID As String = "931CAACD-BB10-493b-849A-ADC03B2F00B6"
    Friend Const IPositionEventsNotify_GUID As String = "E284B79A-709B-4EF1-8268-35347577D21A"
    Friend Const IQuoteEventsNotify_GUID As String = "ED33356B-AB98-498C-A32C-62E1CAB28D44"
    Friend Const IQuoteManager_GUID As String = "3075DF3B-0498-42AC-904F-45093BE47451"
    Friend Const IRoute_GUID As String = "4F066117-C414-43D5-B575-3734171761C9"
    Friend Const IRouteCollection_GUID As String = "9276CDD3-D2D4-45EF-965E-0F8EFF2D76FE"
    Friend Const IRTManagerEvents_GUID As String = "54506108-289C-4053-82B1-CD4A5F87F016"
    Friend Const IFulcrum_GUID As String = "4004F768-ACC8-4AA5-8057-D21CC7EF4465"
    Friend Const IFulcrumManager_GUID As String = "D642D661-1FE6-4E60-A279-2B963BBA46A7"
    ''' <summary>
    ''' Lowercase digits appear in the second group here. The same rule applies: the value equals
    ''' its uppercase form as a Guid but not as ordinal text.
    ''' </summary>
    Friend Const IMoneyZoneModuleBase_GUID As String = "A57500A0-4BBF-48af-859C-96636D108448"
    Friend Const ISeasonalityModuleBase_GUID As String = "A48047C5-01D1-4F33-A10B-FDFDF723D997"


    '
    ' INTERFACES (OTGodsTradePlanner.dll)
    '
    Friend Const ITradeCondition_GUID As String = "41258BFC-5B8C-478E-A323-853A8BD7186A"
    ''' <summary>
    ''' These constants end in an underscore plus GUID, while the earlier interface block ends in
    ''' GUID with no underscore. The suffix is part of the identifier, so references must use the
    ''' spelling that is declared.
    ''' </summary>
    Friend Const ITradePlan_GUID As String = "B968E72D-47B1-496D-8A94-48BAE908CC37"
    Friend Const ITradePlanTemplate_GUID As String = "C9F71F32-400D-4C1F-96A3-1C4001C93675"
    Friend Const ITradePlanManager_GUID As String = "6FB5CF53-D5BE-4C38-BAB8-46BA7452803E"
    Friend Const ITradePlanOrder_GUID As String = "26B7B14F-9132-477B-A464-B9A56F00E413"
    Friend Const ITradePlanState_GUID As String = "53B568F5-7E97-420D-BE8A-CA77E435A20B"
    Friend Const ITradeStep_GUID As String = "31D43D85-1B9C-405C-804F-B531D2C0BEA6"
    Friend Const ITradePlanEventsNotify_GUID As String = "8D5843B7-B49C-41C8-9B49-749485A26055"


    'INTERFACES (dash.dll)
    Friend Const IWindowInfo_GUID As String = "5E2427DA-0642-4914-B4EF-6A1D6408A040"


    'INTERFACES (otglobalsclient.dll)
    Friend Const IDataStoreResult_GUID As String = "E7927A35-33D2-4407-AE70-D108B4A9C81F"
    Friend Const IProfitData_GUID As String = "8E37FE14-6B08-444E-A5ED-61EB802251AB"
    Friend Const ICommandProcessor_GUID As String = "CCCAE220-7678-4312-BF14-13CD767C7EA1"
    Friend Const IOTListBoxOwnerDrawn_GUID As String = "748795CD-B041-4321-86B7-DD29AE803039"


    'INTERFACES (otomniscanactivex.dll)
    Friend Const IWorld_GUID As String = "7BDA9094-E20C-4040-B9F7-9BA6722BF696"
    Friend Const ILanraFen_GUID As String = "D9DB7A7E-E53A-4DD7-85EF-E99E655BAB66"


    'INTERFACES (OTGodsDataServer.dll)
    Friend Const IDataServer_GUID As String = "25BF5B42-C9A5-415D-8348-087B07D3C53C"


    'INTERFACES (OTEasyOptions.dll)
    Friend Const IEasySetupManager_GUID As String = "200342F0-F3F1-4081-9044-D5BBFB06D09A"
    ''' <summary>
    ''' Several values in this block use lowercase hex digits in their later groups. Parsing to Guid
    ''' ignores case, and Guid.ToString writes lowercase by default. A round trip through a Guid
    ''' therefore changes the text of uppercase entries but not the value of any entry.
    ''' </summary>
    Friend Const IEasySetup_GUID As String = "EEC6E8D7-8CC1-4cc6-8F38-82EC1453E1A7"
    Friend Const IEasySetupColumn_GUID As String = "DB148F4E-E644-40f3-A10C-32C1270D6CB7"
    Friend Const IOptionContract_GUID As String = "DFA84AEB-5EBD-4e49-8BB8-5B910B1F30FF"
    Friend Const IOptionable_GUID As String = "639A3F75-4E2A-4bc1-B371-C76B5673D765"
    Friend Const IOptionsManager_GUID As String = "29017DAF-3AB9-4629-B1F3-3DCD1BDE695D"
    Friend Const IOmniDataDownload_GUID As String = "BAD67C4A-54FE-4e0a-906A-E7BA1B8DCB78"
    Friend Const IOmniDataBatchDownload_GUID As String = "1018F58D-B6DE-4cda-B3DF-4645ED74173C"


    'CLASS ID'S (CSharpExtensionData.dll)
    Friend Const CSFDataClassID As String = "437FC113-0B2F-4F22-8943-AF411C981691"
    Friend Const CSFDataInterfaceID As String = "B25D7775-2924-44D2-9E6C-8475DE01AE5E"
    '=====================================================================================================================================================================
    'GUIDs for all of the ENUMS in the system. Nothing should be commented out, as this should be complete.

    '*** DO NOT REMOVE ANYTHING FROM THIS PRE-COMPILED MODULE ***
    Friend Const enuAccountValues_GUID As String = "4E4740B5-E873-4C4A-990C-61967E3E775B"
    ''' <summary>
    ''' From here the constants are tied by name to enumerations, and further down to structures and
    ''' classes. As strings they hold no enumeration members or fields, only identifiers.
    ''' </summary>
    Friend Const enuBarPos_GUID As String = "5BDC10D6-D5A0-453D-8A56-383678C59345"
    Friend Const enuBrokerService_GUID As String = "42134C15-8680-42CB-9A24-C9AEB5A512C8"
    Friend Const enuBasketType_GUID As String = "D067FCEB-A7F7-4B4A-B825-48B59952F13A"
    Friend Const enuBoxStyle_GUID As String = "0254DF4F-D391-4289-A430-2095E0635F51"
    Friend Const enuCalculationMethod_GUID As String = "F83728CC-AC9C-4D7F-A3EF-DFC030665CE3"
    Friend Const enuBrokerHistory_GUID As String = "3B42A543-2102-4613-A3B6-A653933D7970"
    Friend Const enuCalculationType_GUID As String = "CB5DE452-D6BE-429A-9A1D-7B7B40528456"
    Friend Const enuChartColorScheme_GUID As String = "9809D2D7-027E-4D01-BD25-81CB7EFC84D6"
    Friend Const enuChartField_GUID As String = "E1A9404B-6D23-4C60-92AE-63427E1C6356"
    Friend Const enuDataChangedType_GUID As String = "4B14F367-4A4C-49CA-A0DD-78A12A775423"
    Friend Const enuDPCalculationType_GUID As String = "7E02028D-C82D-41F2-A7E8-E8E8A55BAA64"
    Friend Const enuErrorCode_GUID As String = "93A98B96-EC8A-4841-8C50-4C45F15C1BF5"
    Friend Const enuFieldType_GUID As String = "F30520FE-0806-46DD-83B7-6D147FDBF3E4"
    Friend Const enuGraphProp_GUID As String = "C85D686A-E8A2-4E33-8820-200D59958594"
    Friend Const enuGraphType_GUID As String = "2A032C66-2BDF-4B74-B0CF-B77DFF4BEE3A"
    Friend Const enuAITrain_GUID As String = "7C6383BF-EE04-40A6-8EE3-C1AE05B16FE5"
    Friend Const enuChartType_GUID As String = "F4639CFE-3ED7-4935-9BB0-F31189BCB5E4"
    Friend Const enuDirection_GUID As String = "4EBD3BC8-A09F-4CF5-B845-58A954868525"
    Friend Const enuDPConfirmation_GUID As String = "08DE32B0-9C85-4C6E-A121-96D6FE419B15"
    Friend Const enuField_GUID As String = "8CC5BB02-E4EF-4B09-8856-2DE0916DC7E6"
    Friend Const enuFillStyle_GUID As String = "711C7209-6516-4FDC-AB45-1C3020A054CB"
    Friend Const enuKeyMasks_GUID As String = "6D3C971F-DBB6-4B2F-B00C-BB0ADC9CCC61"
    Friend Const enuLineStyle_GUID As String = "1042E47D-AD8A-4AA3-B86F-0AE8278E5C1C"
    Friend Const enuLockType_GUID As String = "DE0A0273-98FA-4CCE-B8B6-E6B63D8F4A10"
    Friend Const enuIndicatorType_GUID As String = "F7F6319A-08A3-4F68-AF2B-859810C76729"
    Friend Const enuLineFlags_GUID As String = "106D3966-5E45-400A-A2D7-2EDFF43C606F"
    ''' <summary>
    ''' Names in this module begin with enu, enum, Type, type, t, C or no prefix, and the prefix has
    ''' no effect on behaviour. A reference must match the declared letters, but its case may differ
    ''' because Visual Basic matches identifiers without regard to case.
    ''' </summary>
    Friend Const enumAcceptableSignals_GUID As String = "7A6D9710-1F80-440A-98DE-AC0FCF3EF960"
    Friend Const enumCalculationArrayType_GUID As String = "777D8A64-FCD2-4104-A34F-73036DD56AFE"
    Friend Const enumNotifyPriority_GUID As String = "1671B27B-65C6-48FD-8AD9-534B7437F99B"
    Friend Const enuMode_GUID As String = "04FF7B9C-A3B3-4D81-8D61-03E4EB91FED0"
    Friend Const enuMouseButtons_GUID As String = "A4E230B9-6B0F-43FC-BDBB-267B8E66FF9B"
    Friend Const enumShutdownMethod_GUID As String = "B57C2801-A923-4D0F-BEB4-2242B86E36D0"
    Friend Const enuNeuralNetworkPass_GUID As String = "07225280-7793-4DBE-BD75-7767A77B9997"
    Friend Const enuAnalyzedStrategies_GUID As String = "CF6642E7-F106-4AA4-833D-1BE23FB15A5C"
    Friend Const enuOrderModification_GUID As String = "51D88C67-B0C6-4FD7-AED9-A96E531BD8B9"
    Friend Const enuOrderTransactions_GUID As String = "B685C10E-2C6A-4868-BA30-AC3825A93A89"
    Friend Const enuMousePointers_GUID As String = "12F3B497-097B-43C2-A68F-276A352E7161"
    Friend Const enumVBAScriptType_GUID As String = "63364081-A79D-4570-9928-F8291BE12B6C"
    Friend Const enuNSTimeZone_GUID As String = "D0043373-71BD-4DDA-ACE5-1378E3B66196"
    Friend Const enuParamType_GUID As String = "587707F7-EF7C-434D-82E2-248812615A30"
    Friend Const enuPatternPower_GUID As String = "97D1A8D6-73C3-4A8E-9060-47CEE0B720D0"
    Friend Const enuPCDChartZone_GUID As String = "6431560D-B483-4FA7-A461-EEA8AE2AD26C"
    Friend Const enuPCDGraphMode_GUID As String = "AF4EB757-6AD8-46E0-9C5F-CB1B985B8F7D"
    Friend Const enuPeriodicity_GUID As String = "55A3172A-0621-4309-8AB7-6D863C33EE2B"
    Friend Const enuPlotScale_GUID As String = "F01AF45C-62F0-4F32-93F2-CBE5947E5A19"
    Friend Const enuPriceScalePosition_GUID As String = "F9B54ABC-5B3B-4C1A-92E7-BA0C774B2AB2"
    Friend Const enuPriority_GUID As String = "E711DF60-A121-407D-9650-AC2FEE5A7207"
    Friend Const enuReportTypes_GUID As String = "E428F5F9-7213-409F-85D7-C6F744F532C3"
    Friend Const enuPlaceOrderResult_GUID As String = "92C3D483-A57A-4CB7-BBD9-B03348A2FBCB"
    Friend Const enuPCDDrawMode_GUID As String = "91CD6402-6297-48D8-8189-66D4E3582D2F"
    Friend Const enuPlotType_GUID As String = "A4542B71-1309-4448-A402-88C8DAF40268"
    Friend Const enuRecalcChart_GUID As String = "982E6DAE-F03A-44A3-AFED-1B29C435FB1D"
    Friend Const enuRTStatistic_GUID As String = "1E1504D9-1DB0-4F97-A381-B05896C98EFE"
    Friend Const enuService_GUID As String = "0456751D-2287-4A7D-B92E-7580EE950D7D"
    Friend Const enuSignalSign_GUID As String = "338D191A-DD64-4270-A523-294D10A09FF8"
    Friend Const enuSymbolClass_GUID As String = "B418FF87-16F1-4CF0-83A3-43C869001372"
    Friend Const enuSystemClass_GUID As String = "6130025A-9236-4BA1-A3B5-B24D78D06D0B"
    Friend Const enuTerm_GUID As String = "03CD2FF6-6B4C-4D65-B1BA-F45FF5BED42D"
    Friend Const enuSystemSignalsMethod_GUID As String = "40213A01-E50C-4540-90FC-D138132FF507"
    Friend Const enuTextAlign_GUID As String = "2F8F98AD-E367-4FB4-B2EA-655CCA86283C"
    Friend Const enuTrackType_GUID As String = "16A25F2D-7CAC-45EE-8698-039485D3CB80"
    Friend Const enuVotingStrategy_GUID As String = "762D5E90-B6DB-486E-AF6B-26FD28467E83"
    Friend Const enuZOrder_GUID As String = "5BBB23B5-43B0-48D2-9CC6-D33F421877AA"
    Friend Const enuOrderTimeFrame_GUID As String = "144180B0-CC9A-4B5D-BCCE-A9BC65961131"
    Friend Const enuPatternDirection_GUID As String = "BEDB4C4C-6B5D-470F-970F-5DB5AF3207CF"
    Friend Const enuPatternType_GUID As String = "93979D62-8908-43DE-B1F6-EDA385D2FE5D"
    Friend Const enuPCDPalette_GUID As String = "0EDE394A-4595-4D30-BA8C-22DDF3EC870E"
    Friend Const enuPriceUnit_GUID As String = "A4050E5C-183F-4484-B38F-BDD5F5DE6BC9"
    Friend Const enuMoneyZoneUnit_GUID As String = "150E0EAA-55D4-40a1-9D18-189FC56E4A96"
    Friend Const enuMoneyZoneHistorical_GUID As String = "21B956DE-A341-4373-9380-8435E09F05D2"
    Friend Const enuRTStartup_GUID As String = "1E23D778-75A0-4705-B116-8D44DEEDEF78"
    Friend Const enuSignals_GUID As String = "B9530BF8-1278-4DAE-B99F-D02CD63BC85B"
    Friend Const enuSymbolType_GUID As String = "757A1B5F-4FC7-4E30-9F7F-1AB99DB136A2"
    Friend Const enuSystemPlotType_GUID As String = "E35D733C-D221-443B-9A4A-96B2DD52B753"
    Friend Const enuTextFormat_GUID As String = "60CBC4C5-792B-4796-9FAB-E8DBE8104DD5"
    Friend Const enuVBACompileProject_GUID As String = "CCC7CAE9-9343-48D0-8FA8-2B4D96CCD0DF"
    ''' <summary>
    ''' This name has no prefix and is used exactly as declared.
    ''' </summary>
    Friend Const ScrollDirection_GUID As String = "9DACBFD4-2CB1-4461-AC0C-BFE90132A5BB"
    Friend Const enuRTStatusCode_GUID As String = "D5AFB3B3-E2DA-4D44-AC36-240EA2E1BBE9"
    Friend Const enuStops_GUID As String = "52D75020-0935-4995-AA28-4BED8F5842B5"
    Friend Const enuSystemPalette_GUID As String = "25496290-46F4-4164-964A-C719BCCAF8AA"
    Friend Const enuTestPeriodType_GUID As String = "462272E8-97C6-435D-8E4A-BA4DFB4B1062"
    Friend Const enuUnitType_GUID As String = "063A2EE1-11C0-46AE-BE0C-46A6FD5A42E9"
    Friend Const GivenProperty_GUID As String = "F05D666F-9B21-482B-9F78-7FEDB63E8B6E"
    Friend Const enuGlobalCurrencyIndicator_GUID As String = "ACB8302F-6EA9-4141-9027-314CE7CFCCF7"

    '
    ' OTGodsAccounts.dll ENUMS
    '
    Friend Const enuAccountType_GUID As String = "731FB4D9-15B1-4A05-ABE9-A65FDF348921"


    '
    ' OTGodsManager.dll ENUMS
    '
    Friend Const enuAlertStatus_GUID As String = "764D5D89-B04F-4C9A-8EDA-DA4226B928FC"
    Friend Const enuAlertType_GUID As String = "22D6ACCA-9055-47AD-8692-CB1DCC507FA2"
    Friend Const enuAnalysisChangedType_GUID As String = "4098877D-3C2E-4A4F-B119-C38B930DA14F"
    Friend Const enuCheckState_GUID As String = "B78A15F4-4EEB-4B45-B982-AEA90B0D26CF"
    Friend Const enuCommissionReference_GUID As String = "B5019E82-65CE-4A99-BAB2-55E50C8926E2"
    ''' <summary>
    ''' Lowercase hex digits appear again in the later groups of this value and the next. Parsed as
    ''' Guid they equal their uppercase forms.
    ''' </summary>
    Friend Const enuBadTicksFilter_GUID As String = "CDCCD8F0-DE83-43c2-9474-8ECFF163EE39"
    Friend Const enuTemplateTarget_GUID As String = "7D084FAA-9B47-4e05-A26A-F235667A4FF2"
    Friend Const enuOptionsClass_GUID As String = "C58B8B64-5965-4947-85A1-6F90D2C895D5"
    Friend Const enuConditionType_GUID As String = "EA20CB57-D623-4047-8E39-41B329D2BE9B"
    Friend Const enuEntryType_GUID As String = "A4D525A0-0A9D-4A42-ADE4-6102FE196691"
    Friend Const enuMarketSide_GUID As String = "25404EAE-F0D7-4626-9CE8-0AE5CEF2928F"

    '
    ' OTGodsTradePlanner.dll ENUMS
    '
    Friend Const enuFulcrumTradeRule_GUID As String = "B29568F8-AB38-4AF3-A0D5-68D7CD7DA40E"
    Friend Const enuFulcrumArmedRule_GUID As String = "43BB1A5F-16EA-4A5D-BC03-39BAB1B6DA27"
    Friend Const enuFulcrumTradeCondition_GUID As String = "F51CFF5F-AC8D-4218-A72D-8553D08E3496"
    Friend Const enuFulcrumState_GUID As String = "252F244C-7EE5-42D2-B1CF-F9810357D5C8"
    Friend Const enuOrderAction_GUID As String = "BB276458-F582-4383-911A-D73B7AF47E17"
    Friend Const enuOrderEvent_GUID As String = "AD7271FF-C1A7-4CA0-B6E3-1E9BF1D757A1"
    Friend Const enuOrderType_GUID As String = "AEF7EA5D-0A69-4942-94EC-66E8257007AA"
    Friend Const enuOrderClass_GUID As String = "62A77568-F8AE-43ee-A00F-2AA1FABE6724"
    Friend Const enuOffsetDirection_GUID As String = "BB23A7C2-5C5A-4F68-A89A-60A622AB8843"
    Friend Const enuOffsetUnit_GUID As String = "F41E2A7E-2DF4-4EEA-9C99-BA436714F0A0"
    Friend Const enuSDKCollectionType_GUID As String = "10F3EA9E-13EB-4CC0-9738-16C90ABD2C85"
    Friend Const enuTaxType_GUID As String = "B7D17038-DDAF-4E07-A8AE-DC6E78A59AC6"
    Friend Const enuTimeInForce_GUID As String = "87C9481E-911C-46DF-A0BC-651C87ED8006"
    Friend Const enuTransactionType_GUID As String = "788917FC-C3B1-4570-BABF-43A0C4B4BD86"
    Friend Const enuTSType_GUID As String = "F0DF2FB1-ACAB-4464-BDA5-1AD20E91E630"
    Friend Const enuValidationError_GUID As String = "AF54C9D8-CBD3-4AE1-AE31-8BF006061311"
    Friend Const enuVirtualType_GUID As String = "6DD9404D-C733-4220-8F53-5D79806E9E9B"
    Friend Const enuSimulationPeriod_GUID As String = "CA4170EE-76DD-4096-9B13-B51F8291A08C"
    Friend Const enuSymbolSource_GUID As String = "6574EAAA-D6EF-43D1-85DD-09A8E23B2582"
    Friend Const enuAllocationMode_GUID As String = "1E3C378D-78FF-4435-A711-200D87018749"
    Friend Const enuPositionUnit_GUID As String = "BE955E1A-F364-4A7F-B579-8C49E751A464"

    '
    ' OTGlobalsClient.dll ENUMS
    '
    Friend Const enuCommandId_GUID As String = "8FAC9348-C928-4ABE-A7D8-9C2C86FBA1AA"
    Friend Const enuDrawCommand_GUID As String = "79D35CAC-9439-414F-AF76-3D546EF1EA41"
    Friend Const enuProfileMode_GUID As String = "5BC44DBC-4CBB-4AB5-A09E-3ADE54C4BFE8"
    Friend Const enuProfileType_GUID As String = "463EDF3E-230C-41CE-AFAD-09147532D0A6"
    Friend Const enuEntryCalcOptions_GUID As String = "4316E4A7-DB52-4F9E-86F4-03ED0E554E2E"

    '
    ' OTCompostite.dll
    '
    Friend Const enuOwnerDrawn_GUID As String = "D8942896-5C67-426D-98A9-237933707E4B"
    Friend Const enuScanList_GUID As String = "9906591A-5960-4EF4-987A-48FA5547AF8F"
    Friend Const enuSymbolCommand_GUID As String = "E58A9960-950C-450D-BB8A-7F1337B3626C"

    '
    ' OTGods.dll enums
    '
    Friend Const enuSymbolTestPriority_GUID As String = "A47D0588-E9D8-4C53-8A26-DB386EE9DC6E"
    Friend Const enuProcessRequire_GUID As String = "187FA440-C7B2-4B79-A334-59DF97DE6172"
    Friend Const enuReleaseType_GUID As String = "FD2FD4A6-89CE-49F9-BDB2-1F67F07E509F"

    '
    ' OTGODs STRUCTS
    '
    Friend Const TSTATS_GUID As String = "F679574D-30F5-4B9B-9289-C28D0C973E44"
    Friend Const tTrendLine_GUID As String = "91D77D51-2757-4BC6-8C2A-D95131B3E038"
    Friend Const TypeOrderRec_GUID As String = "AF0B4E36-BD3C-4B32-91B3-AB2E1C8B71AC"
    Friend Const TypePatternData_GUID As String = "7256E16B-D00B-4075-B5E9-C6249A607E9C"
    Friend Const TypePlotTemplate_GUID As String = "2D475DC7-B08A-4ED8-92C3-6A2EA27C1000"
    Friend Const TypeSymbolInfo_GUID As String = "6A24DF29-70F1-42B8-AF27-01D8A71B2CA2"
    Friend Const TypeResult_GUID As String = "104FAC96-2215-4EF8-896C-9DB6DBD9E558"
    '
    ' THESE ARE TYPES (autotraderdlls.dll)
    '
    Friend Const TypePatternResult_GUID As String = "29602186-E385-479B-B606-638E20FDE591"
    Friend Const TypeAnalyzeSettings_GUID As String = "D71C6B8F-7CEE-4245-B5C7-EB7CCA03EF1E"
    Friend Const tSymbol_GUID As String = "CB17BB77-99EC-4CF2-B68B-D74349C97F2A"
    Friend Const TypeSysStats_GUID As String = "1AA560AD-2482-4194-8288-5C11D900663C"
    Friend Const TypeTradeCommissions_GUID As String = "F2A5F317-7B8B-4FD7-87BD-0E451AFAFB17"
    '
    ' TYPES IN OTGodsAccounts.dll
    '
    Friend Const TypeAccountTransaction_GUID As String = "9087AE43-E12E-4996-886C-7675AB7A12A5"
    Friend Const TypeAccountCommission_GUID As String = "8F6D2CA5-25D3-494C-AE58-44B9AC4B626F"
    Friend Const TypeLevel2Quote_GUID As String = "B30E8ED0-E992-4A23-8B7E-EF129815E1E7"
    Friend Const TypePositionTransaction_GUID As String = "095528A4-EF01-4891-B34F-C1DD9AD12856"
    Friend Const TypeQuote_GUID As String = "6495D189-B2B4-4D62-80D0-A5055EECD06D"

    '
    ' OTGodsTradePlanner.dll
    '
    Friend Const TypeTradePlanState_GUID As String = "E50602B8-3033-4053-87D5-42D71296539E"
    ''' <summary>
    ''' Lowercase letters in the third group of this value and the next two do not change their
    ''' parsed Guid values.
    ''' </summary>
    Friend Const TypeTradePlanStateVirtual_GUID As String = "0C85331E-8B27-4ff7-B45E-74622A7684A0"
    Friend Const TypeTradePlanStateFulcrum_GUID As String = "10A75A8D-CD82-48bd-B23A-332DE811C8A3"
    Friend Const TypeTradePlanStateOrder_GUID As String = "2BD78170-0DAC-40d2-BE83-F46C38D684CB"

    '
    ' OTGodsManager.dll Types
    '
    Friend Const TypeTSQuote_GUID As String = "F1C91F93-644A-4719-87A5-549D59B5C210"
    Friend Const TypePlaceOrderDetails_GUID As String = "DCBB841A-595C-4EFB-9363-E91D05C5C1E3"
    Friend Const TypeExitInfo_GUID As String = "36B5A1BA-92B8-4A6A-84E0-5583EA0D6385"
    ''' <summary>
    ''' The second group here uses lowercase digits. As with the others, the parsed Guid is
    ''' unaffected, but ordinal text comparison against an uppercase copy is not.
    ''' </summary>
    Friend Const TypeStopInfo_GUID As String = "6D97C8D4-915B-4e66-8345-784D71A068BE"
    Friend Const TypeSimulationParams_GUID As String = "610842F2-C5B4-4EAE-AF6D-39426CE72920"


    '
    ' OTGodsHotStratGen.dll Types
    '
    Friend Const TypeHotStrategyFinderSettings_GUID As String = "CD93A8F1-098F-4B8F-B405-A74155FABFD8"
    Friend Const TypeStrategyRecord_GUID As String = "730DDD87-B487-447B-B677-57B16F8409A2"
    Friend Const TypeHotStrategyFinderStats_GUID As String = "38911680-1D7B-4B70-9522-654E61059C1D"
    Friend Const TypeHotStrategyFinderResults_GUID As String = "9B1FD732-6252-41C2-9B6F-631D5712E7A0"
    Friend Const TypeHotStrategyFinderBin_GUID As String = "74296DF6-43CA-4E23-8F22-5069734A839F"
    Friend Const TypeHotStrategyFinderRunResults_GUID As String = "6CB3EB05-51C9-4027-B599-5C26BD2F9232"


    '
    ' OTBase.dll Types
    '
    Friend Const tScale_GUID As String = "DC17592E-3D25-4FFD-B467-D0BDC1ED9C6A"
    Friend Const TypeUserScale_GUID As String = "30408424-0DFC-407A-8AB7-E7641C4187DB"

    '
    ' OTGods.dll Types
    '
    Friend Const COrderStrategy_GUID As String = "8703F79C-C16A-4385-8142-C56C519CC841"
    Friend Const COrderTradePlan_GUID As String = "270D6566-C49B-4B05-925A-B75B711E3CA1"

    '
    ' WMGui.dll Types
    '
    Friend Const CEquityParameters_GUID As String = "F73A5093-0FA7-464A-B856-F935945526BF"
    Friend Const CEquityOrder_GUID As String = "2B7B5F35-5BC7-4410-B945-AFB58F3F2CC5"
    Friend Const CEquityStatistics_GUID As String = "F008DEE6-AF05-481F-9F29-F52456ED8854"
    Friend Const CEquityRunDetails_GUID As String = "CE121FC8-4CC1-47CF-9C59-4CA4A408733B"
    Friend Const CEntryDetails_GUID As String = "7D9FC866-B316-4417-B046-AE7D0AF8C209"
    Friend Const CChromosome_GUID As String = "3DCAA5DA-822F-47C5-A78E-5E9DFF8456D2"
    Friend Const CPNFBox_GUID As String = "BB901A98-A713-4BA3-A7FC-AEC5813968C0"
    Friend Const CPNFColumn_GUID As String = "87F2BB56-6492-46A0-B66E-DD840D4EAB9A"
    ''' <summary>
    ''' An enumeration identifier placed among type identifiers. As with every entry, its position
    ''' has no effect.
    ''' </summary>
    Friend Const enuGroupVotingMethod_GUID As String = "8B4BF7B3-08EA-48EA-BFA0-F33BEEECD1C9"
    Friend Const TypeGroupTraderSettings_GUID As String = "D5DF41B0-A569-4DAF-B8CB-8BE346289247"
    Friend Const enuTrendlineProp_GUID As String = "CCE4EF9C-AE2F-45E3-B10D-9DA043D0D692"
    Friend Const enuFulcrumProp_GUID As String = "4621C594-01F6-4E27-BEF9-1F878E6C1941"

    '
    ' OTBASE.DLL Types
    '
    Friend Const TypePoint_GUID As String = "1B32E456-7E3F-486A-BB14-35B04B61F689"
    Friend Const t_RTFieldChange_GUID As String = "5621DF69-685F-40E7-8AF4-42C228B0AC47"
    Friend Const TypeBarInfo_GUID As String = "DC6C2AF9-101F-4F8A-AC5C-6BD194047FAA"
    Friend Const TypeQuoteInfo_GUID As String = "909928A3-D6E5-4ABE-B50F-00CF4E680BEE"


    '
    ' OTGods.dll
    '
    Friend Const enuChartSpeed_GUID As String = "BA7AACBA-4C87-4A6C-A28E-082B5AF5BEDC"
    Friend Const enumRunType_GUID As String = "69A581D2-3A39-49A4-A4E8-147A5F991BD3"
    Friend Const enuTradeTypes_GUID As String = "F159CF53-138A-4905-A95C-8C9B93B42AB0"
    Friend Const enuListRunOptions_GUID As String = "62E17FBB-A434-48C9-B04F-AAC47D37D407"
    Friend Const enuStrategyExitType_GUID As String = "60B6E68B-5879-446A-8A6F-BB88D0DC9352"
    Friend Const enuStrategyOptimizationType_GUID As String = "4EFDC3CF-62F3-41DA-B4B6-1FDC8724AE10"

    '
    'OTBASE.DLL
    '
    Friend Const enuPortSimCompareField_GUID As String = "0AEEBB38-BDA6-4830-A6B5-9B7C7C05D365"
    ''' <summary>
    ''' This name starts with a lowercase type. Because identifiers ignore case, a declaration named
    ''' TypePortSimCompareField_GUID could not sit alongside it in this module.
    ''' </summary>
    Friend Const typePortSimCompareField_GUID As String = "EB393E8A-79EE-47B9-99EC-8862994C612A"
    Friend Const enuPivotPointType_GUID As String = "FB657B20-8B4A-4412-959D-718C72966925"
    Friend Const TypeSortRecord_GUID As String = "6EFEAFE6-8EB0-430B-8C88-763E2F7CB5A7"
    Friend Const enuSortType_GUID As String = "252690A2-FC7A-4AD9-90E9-EEAB592FB7F6"
    Friend Const enuPrice_GUID As String = "07753A18-C28C-46FE-9C6D-B0BE51F5331E"
    Friend Const enuFLGrid_GUID As String = "7FD4BEFC-4AD7-4EAE-ABF2-91ECCE883001"
    Friend Const enuDeleteData_GUID As String = "0AFA8A77-090C-423E-A0E3-DDF0AB9793B1"
    Friend Const enuImportType_GUID As String = "3F100A70-50DD-4B23-8E7F-5ADD9FA8E616"
    Friend Const enuSignalAlertDirection_GUID As String = "897C5CC5-3232-46A7-B156-D84EC39536BF"
    Friend Const TypePatterinfo_GUID As String = "EE1C201E-3A4E-4BC5-A44E-BA6D81B69703"
    Friend Const TypeCCSymbol_GUID As String = "ED903B39-AF6E-4749-B88B-6707F2D519EC"
    '
    ' OTVBCOntrols.dll
    '
    Friend Const enuPitchforkProp_GUID As String = "444FA656-5425-4c4d-87A3-19CE9F865838"
    Friend Const enuOutRangeProp_GUID As String = "08A94FB7-6D61-43dc-A750-ACBE70CF8E83"
    Friend Const TypeOptionCurvesInfo_GUID As String = "6F376613-32D4-4158-A9EA-EA270E48814E"
    Friend Const ctlBase_GUID As String = "8E46C2CA-D1DB-4C07-B4DB-2C0B8774877A"
    Friend Const ctlNSListViewExtended_GUID As String = "E3E8B969-ADD9-4304-9193-4D10451BAD5F"
    ''' <summary>
    ''' This is the last entry, but new constants may go anywhere inside the module. Nothing here
    ''' stops two constants from holding the same string, so any added value has to be distinct by
    ''' construction.
    ''' </summary>
    Friend Const ctlVB6UserControlBase_GUID As String = "6885BB1A-CF2E-4EB0-94BC-781942376758"
    '*** DO NOT REMOVE ANYTHING FROM THIS PRE-COMPILED MODULE ***

End Module
