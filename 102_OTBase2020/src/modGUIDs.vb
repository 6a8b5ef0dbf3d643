''' <summary>
''' Holds fixed identity strings for the program's classes, interfaces, enumerations, structures,
''' user controls and forms, one per identity, as compile-time constants with no methods, state or
''' logic. Each member is a Friend Const String, so it is visible only inside this assembly, and the
''' compiler writes the literal into each place that names it. Nothing here runs or changes at run
''' time. Each value is 36 characters: 32 hex digits in groups of 8, 4, 4, 4 and 12, joined by
''' hyphens and without braces. System.Guid parsing and GuidAttribute accept that form. Changing a
''' published value gives the named type a new identity.
''' </summary>
Module modGUIDs
    ' // hard codded id's


    ' // Legacy id's - do not change. For fulture changes use unic id's for changed class/interface

    Friend Const ASSEMBLY_GUID As String = "1BD63DBC-9C76-4135-A2B1-925B1808B389"

    ''' <summary>
    ''' This constant is paired by name with CBaseLibInterfaceId on the next line. A class id and an
    ''' interface id identify different things, so the two values must stay distinct and must not be
    ''' swapped. A swap still compiles, because both are plain strings, and it would only show when
    ''' something matches ids.
    ''' </summary>
    Friend Const CBaseLibClassId As String = "BBF4362A-4C53-45D5-9BBD-4B562C4A962C"
    Friend Const CBaseLibInterfaceId As String = "5738D4C9-4711-408C-A4BD-CBC2399C960F"


    ''' <summary>
    ''' The only link between a value and the type it identifies is the code that reads this
    ''' constant. Because a Const is inlined at compile time, renaming the constant and its uses
    ''' inside the assembly leaves the compiled value unchanged. Editing the string itself changes
    ''' the identity.
    ''' </summary>
    Friend Const INSVotingSignalsGUID As String = "370B152D-D782-40E3-92D7-A5865835EAAA"

    Friend Const INSVoteLineGUID As String = "D220FF0B-9EE2-4FE9-8CBA-5F324AE5F54A"

    Friend Const INSIndicatorGUID As String = "A6C0D67E-828E-48D1-B76C-87D4ED3D20A1"

    Friend Const INSStopInfoGUID As String = "4F076A15-47EC-4634-9AE9-1E07635817AD"

    ''' <summary>
    ''' Declaration order in this module has no effect. Constants can be regrouped or moved between
    ''' blocks freely, as long as each name and value stays the same.
    ''' </summary>
    Friend Const INSStrategyBlockGUID As String = "41B7CEF3-77B3-48CA-B514-B6775F5FCBEC"

    Friend Const INSMeasureGUID As String = "4C96C3E4-0264-4C6D-9A83-F8005A189DF1"

    ''' <summary>
    ''' Names with the IOT prefix and names with the INS prefix are interleaved in this block. The
    ''' prefix is part of the name only; the compiler treats every constant here the same way.
    ''' </summary>
    Friend Const IOTSystemGUID As String = "AF66544E-B3B4-4050-89FA-B33AFAB70ED3"

    Friend Const INSStopsGUID As String = "FF4A0049-0A65-494F-8B98-AE7868307DA3"

    Friend Const INSSDKTestingGUID As String = "EB903179-AA0B-48BB-9AFF-F629AA32159F"

    Friend Const INSAnalyzeNotifyGUID As String = "0BF23700-F898-4EE3-A3DD-9D0DF6FD5457"

    ''' <summary>
    ''' INSDataNotifyGUID and IOTDataNotifyGUID, further down, are separate constants with different
    ''' values. Passing one where the other is meant still compiles, because both are String. The
    ''' mistake would only show when the ids are compared.
    ''' </summary>
    Friend Const INSDataNotifyGUID As String = "B6A5D876-F3A0-4013-8310-B8A359E9940E"

    Friend Const INSCalculationsGUID As String = "847E2BD8-7725-4CFA-BE41-07C735617E4D"

    Friend Const INSMouseGUID As String = "DBB93576-989E-4558-810A-06EBB7477819"

    Friend Const INSMouseCBGUID As String = "4E36AE9E-762D-49D5-BE66-D4862DCBB696"

    Friend Const INSMouseFormGUID As String = "87103AE0-25D5-4C6F-87C3-8643926A5A73"


    ''' <summary>
    ''' Each value is meant to be generated fresh, not derived from a neighbour. Editing one hex
    ''' digit of an existing value to make a "new" id keeps it looking valid while risking a clash
    ''' with ids generated elsewhere.
    ''' </summary>
    Friend Const INSLoadSaveGUID As String = "ECD2F167-9481-4719-ABD0-D2F0DF103D62"

    ''' <summary>
    ''' The compiler does not check whether a constant's text is a well-formed GUID. A missing digit
    ''' or misplaced hyphen only fails when the string is parsed, for example by Guid.Parse, which
    ''' throws FormatException.
    ''' </summary>
    Friend Const IOTTestingGUID As String = "DE4CF79D-0F3F-4239-83B6-6AE2EC977211"

    Friend Const IOTVBAScriptNotifyGUID As String = "D689E495-E7D8-4390-8F1E-1AF9EAB8589F"
    ''' <summary>
    ''' Three declarations sit on consecutive lines here without blank lines. The spacing in this
    ''' module is layout only and has no effect.
    ''' </summary>
    Friend Const IOTWalkForwardGUID As String = "1F4AC4F1-473F-4B29-814B-BDCF32C398BE"
    Friend Const INSBrokerCommGUID As String = "479D3C85-ADA3-498D-B9D9-AE45CACED8A8"

    ''' <summary>
    ''' Like the other members, this constant is read-only. Any attempt to assign to it is a compile
    ''' error, so the value can only change by editing this line.
    ''' </summary>
    Friend Const IOTDPMgrGUID As String = "01BC769C-CD6D-428B-B045-2FA599460015"

    Friend Const INSSymbolGUID As String = "3C4DA76B-00CF-4E83-8E16-63364D719DB6"

    ''' <summary>
    ''' Guid parsing ignores letter case. A value typed in lower case would name the same identity
    ''' as its upper-case form, but a plain string comparison between the two would report them as
    ''' different.
    ''' </summary>
    Friend Const IOTCotGUID As String = "7AE4ED86-0940-49A3-B599-B493E93E0ACB"
    Friend Const IOTCOTCommodityDataGUID As String = "3CAE4BE3-FEE6-4287-AD7F-3E6860B8B816"
    Friend Const IOTSeasonalityDataGUID As String = "4747F990-3F39-47D6-8736-0C065949ED79"

    ' // INSDP interface ID      
    Friend Const INSDPGUID As String = "1A401288-F7D2-4498-B0A9-E5ECC8DEEAAB"

    Friend Const INSDisplaySettingsGUID As String = "B18F954F-6572-4A2E-B138-D79F04C4EAAD"

    ''' <summary>
    ''' INSPlottableGUID and INSPlottableSettingsGUID on the next constant line are distinct values.
    ''' A settings interface carries its own identity rather than sharing the id of the interface it
    ''' configures.
    ''' </summary>
    Friend Const INSPlottableGUID As String = "97CDCA48-ECB9-47CF-8108-A8DE3C8279DC"

    Friend Const INSPlottableSettingsGUID As String = "B3896C39-4647-446F-AAD1-98BEC8D65378"

    Friend Const INSINIGUID As String = "AD5A33A1-2428-4302-9B10-A1CDDCBF2D1D"

    ''' <summary>
    ''' INSIndicatorLibGUID and INSIndicatorGUID, above, are separate identities despite the shared
    ''' stem in their names.
    ''' </summary>
    Friend Const INSIndicatorLibGUID As String = "197128FB-0E8D-4A6F-86DA-D6C12B1DF5BD"

    ' ' GUIDs + names for the OTControlSystem library (components to be added to VB custom controls)
    Friend Const IOTRTDataGUID As String = "E4B3AA7C-25CB-40AC-80F0-FA6FE5FC6EE8"

    ''' <summary>
    ''' IOTDataNotifyGUID and IOTDataNotifyTicksGUID on the next constant line are unrelated values.
    ''' A suffix on the name does not make one id derived from the other.
    ''' </summary>
    Friend Const IOTDataNotifyGUID As String = "095BF0AE-D247-453F-AE4D-27614822476D"

    Friend Const IOTDataNotifyTicksGUID As String = "B00B6F71-41C3-4CE6-B261-82D1CFBF53C0"

    ''' <summary>
    ''' Every id is a 128-bit value. Two ids match only when all 32 hex digits are equal; there is
    ''' no partial or prefix match.
    ''' </summary>
    Friend Const IOTDPGUID As String = "C7DAD88A-8445-4932-AC43-4A74AF96C45B"

    ''' <summary>
    ''' Identity strings for types with different roles share this one list. Nothing in the
    ''' declaration records what kind of type a value belongs to; only the name hints at it.
    ''' </summary>
    Friend Const INSTradePeriodPCGUID As String = "1CC66F09-44FD-4AFF-AF19-C6E8F1988B7C"

    ' ' GUIDs for the MoneyZoneControl library (components to be used on MoneyZones)

    Friend Const IOTGraphGUID As String = "C2BD7991-6B94-4F40-B0D1-365848FFEA2B"

    Friend Const IOTGraphManagerGUID As String = "BD08028F-0943-4176-B646-229F31B0CF50" ' interface mod042006

    ''' <summary>
    ''' IOTCollectionGUID and INSCollection_GUID, further down, are two distinct constants. Their
    ''' suffixes differ (GUID vs _GUID), so a search for one name will not find the other.
    ''' </summary>
    Friend Const IOTCollectionGUID As String = "7CA75744-B9D8-4822-8213-F9CB87FEA1A0"

    Friend Const IOTPictureGUID As String = "5E0A173E-39CF-435E-A3F3-6F9B7FD0DF7F"

    ' ' IOTIndicator (a specialized IOTGraph object) interface ID
    Friend Const IOTSystemPlotGUID As String = "6EF66814-CAD1-4F4C-A68E-40AB8120B975"

    ''' <summary>
    ''' The Ex value is separate from IOTSystemPlotGUID on the line above. The base id can therefore
    ''' stay exactly as it is while the extended form gets its own identity.
    ''' </summary>
    Friend Const IOTSystemPlotExGUID As String = "C3A0DE5C-375B-4FF6-9068-8F5025CCB4A4"

    ' ' IOTSignals (a specialized IOTSystemPlot object) interface ID
    Friend Const IOTSignalsGUID As String = "47245B2A-14C8-476D-8FC5-00AECECC8E28"
    ''' <summary>
    ''' As with the SystemPlot pair, IOTSignalsExGUID and IOTSignalsGUID must keep different values.
    ''' Giving both the same value would make the two types indistinguishable by id.
    ''' </summary>
    Friend Const IOTSignalsExGUID As String = "3781139D-A500-4F0F-993B-CEA3A8F4564C"

    Friend Const IOTDownloadGUID As String = "BAF407DC-4CEF-49EE-85AC-F6B2D9BF419B"
    ''' <summary>
    ''' The V2 value is a separate identity from IOTDownloadGUID on the line above. Code matching on
    ''' one id will not match the other.
    ''' </summary>
    Friend Const IOTDownloadV2GUID As String = "D92FC97E-D11C-4DC9-A1CB-C171133F5E9C"

    Friend Const IOTProcessGUID As String = "E6573E29-B710-4387-ABAB-6F2E59541729"
    ''' <summary>
    ''' IOTProcessStatusGUID sits between IOTProcessGUID and IOTProcessV2GUID only by placement. Its
    ''' value is independent of both.
    ''' </summary>
    Friend Const IOTProcessStatusGUID As String = "12B7985C-F5B8-458E-8BA2-F54E09616FB1"
    Friend Const IOTProcessV2GUID As String = "366B9F67-8352-4D8B-B79D-2D4C3602B53D"

    Friend Const IOTRealTimeV2GUID As String = "DBD77717-2867-4409-9345-BA3602118A0B"
    ''' <summary>
    ''' IOTRealTimeV2GUID on the line above has no unsuffixed IOTRealTimeGUID in this module. The V2
    ''' suffix is part of the name and implies no companion constant.
    ''' </summary>
    Friend Const IOTRealTimeClientGUID As String = "3455B7D9-065F-4488-A0DB-171BB1C523F7"

    Friend Const INSTimeZoneMgrGUID As String = "A4F2A84C-BFEA-45C3-BF94-0D2AB7E1404B"
    Friend Const INSTimeZoneGUID As String = "F2BAA079-8909-4785-ADCC-FCF2FC7D540A"
    Friend Const INSChartGUID As String = "785472BF-8566-4ED3-ACC5-754805349A3B"
    Friend Const INSChartMenuEventsGUID As String = "E9A20B4C-FCB8-4C3B-918B-847028F56896"
    ''' <summary>
    ''' This enu-named id sits among interface ids. As everywhere in this module, where a constant
    ''' sits has no effect on what it identifies.
    ''' </summary>
    Friend Const enuChartRightClickGUID As String = "B8A6ACF6-0051-4896-BEB6-9E85F25227E8"

    ' ' GUIDs for the InvexEnum library (public enumerations)

    Friend Const IAccount_GUID As String = "B105EC03-B201-482B-8604-5D3F931D3640"

    ''' <summary>
    ''' Suffix style varies across the module: GUID, _GUID, Id, ID, ClassID, InterfaceID and EventID
    ''' all occur. When looking for an id, search by full name or by value, not by a suffix pattern.
    ''' </summary>
    Friend Const IAccountCollection_GUID As String = "DBE831DD-847F-4417-A039-3D201CC45B61"

    Friend Const IAccountEventsNotify_GUID As String = "10ABEE4E-8031-4415-854A-FF29465E46E1"

    Friend Const IAlert_GUID As String = "CC20D895-85F7-4CA1-B4A7-86248F2CE1B6"

    Friend Const IAlertManager_GUID As String = "6B975A64-5E54-4349-A350-290D8F2D39D4"

    Friend Const IAlertNotify_GUID As String = "DB63659C-C965-4BD8-87EB-C327406886A7"
    ''' <summary>
    ''' IFulcrumNotify_GUID shares a line group with the alert ids but is independent of them. Its
    ''' partner ids IFulcrum_GUID and IFulcrumManager_GUID appear further down.
    ''' </summary>
    Friend Const IFulcrumNotify_GUID As String = "A18EA1A2-D0F8-4A3F-AC06-24A2EEB21034"

    Friend Const IAnalyze_GUID As String = "E4D6F2F7-3B1C-4A51-ABEC-D7ABF650D75E"

    Friend Const IAnalyzeManager_GUID As String = "52A22F75-75BB-4E73-8CEA-75D8597FB43E"

    Friend Const IBrokerClient_GUID As String = "A87048E0-965A-4F8F-A1A0-A8538A853E6B"

    Friend Const IBrokerClientCollection_GUID As String = "910953B9-FF10-4710-88E3-BEBD527B8E06"

    Friend Const IBrokerEventsNotify_GUID As String = "CCB35A03-4980-4150-87CF-B85D13FCABF3"

    Friend Const IBrokerManager_GUID As String = "90DBE574-7D3A-41A8-8783-68291F7B91FF"

    Friend Const ICIDE_GUID As String = "E58BB6EA-E08A-4031-B597-657272624CA6"

    ''' <summary>
    ''' This name is used here exactly as declared. VB would resolve any reference to it regardless
    ''' of letter case.
    ''' </summary>
    Friend Const ITelvoDexager_GUID As String = "4D7BFBDB-8301-4816-8584-FB027204C074"

    Friend Const IGameControl_GUID As String = "6334EFFC-9975-4CAF-8FA2-B9A4606A5CD2"

    Friend Const ILabControl_GUID As String = "D5917C79-55ED-4EA0-8110-95ECAAFDA076"

    Friend Const INSBrokerage_GUID As String = "4F27158E-57A8-4C46-9E23-212F541B705D"

    ''' <summary>
    ''' INSCollection_GUID is distinct from IOTCollectionGUID above. The two differ in prefix,
    ''' suffix and value.
    ''' </summary>
    Friend Const INSCollection_GUID As String = "D51AFBC4-35FE-4D0C-837C-3A5A59BC0EC1"

    Friend Const INSGenericCallback_GUID As String = "DB24DC26-19D0-465F-A210-E51282897757"

    ''' <summary>
    ''' The order-related ids from here to IOrderHistoryList_GUID each identify one type.
    ''' Collection, notification and events-notify ids get their own values rather than reusing the
    ''' id of IOrder_GUID.
    ''' </summary>
    Friend Const IOrder_GUID As String = "65C62519-8B51-478A-B9F9-676F8DBFA780"

    Friend Const IOrderNotification_GUID As String = "96A2A374-47C5-462A-921B-5AC41A1156B0"

    Friend Const IOrderNotificationCollection_GUID As String = "61A7577C-2360-431F-8E93-D0FD69163071"

    Friend Const IOrderSupport_GUID As String = "7C67AD33-89D7-4D5D-AF18-07F9B5A59746"

    Friend Const IOrderCollection_GUID As String = "9C07A203-13A2-4E31-A460-7449EECD16CE"

    Friend Const IOrderEventsNotify_GUID As String = "1F0B7B36-DA25-44A3-81EF-644B75FA2B93"

    Friend Const IOrderHistoryList_GUID As String = "532CEFF4-A0E5-4D00-9DB9-C3222DC10DAC"

    ''' <summary>
    ''' IOTAnalyzeNotify_GUID and INSAnalyzeNotifyGUID, near the top, are separate constants with
    ''' different values.
    ''' </summary>
    Friend Const IOTAnalyzeNotify_GUID As String = "CB091ECA-6431-4C2D-A4FB-78DF4D2A6F85"

    Friend Const IOTGraphNotify_GUID As String = "7F15E51E-E9CA-4DCA-9B92-A4FA189BD9D3"


    Friend Const IOTLanbeTro_GUID As String = "6D140B21-9166-4198-B5A7-8EA948C85604"

    Friend Const IOTUIDataServer_GUID As String = "5535CE8C-6EAA-479D-9BCF-D2AE9EB0B37E"

    Friend Const IOTUtility_GUID As String = "2ADA3D1B-8BE6-44A3-A201-08AB2E226AA8"

    ''' <summary>
    ''' IOrderNotificationEventsNotify_GUID is declared apart from the other order ids. Its value is
    ''' unrelated to IOrderNotification_GUID.
    ''' </summary>
    Friend Const IOrderNotificationEventsNotify_GUID As String = "3B92DC9D-0D30-432C-A478-3AF9077FB84B"

    Friend Const IPosition_GUID As String = "D119098A-34C4-4036-A460-651E9260C8A1"

    Friend Const IPositionManager_GUID As String = "9B1DFE41-77D8-48AC-98DA-C2A88056F1E3"

    Friend Const IPositionCollection_GUID As String = "E9628E16-A6C8-4BD2-A464-A5336C2AFCF9"

    ''' <summary>
    ''' IPositionHistCollection_GUID and IPositionCollection_GUID on the line above are two
    ''' identities. A history collection does not share the id of the live collection.
    ''' </summary>
    Friend Const IPositionHistCollection_GUID As String = "B02B5012-9956-49B6-8EF8-1142676943C7"

    Friend Const IPositionEventsNotify_GUID As String = "50C5E03C-F9E6-4E84-8250-8BC242B32451"

    Friend Const IQuoteEventsNotify_GUID As String = "DD590B4B-B425-403C-9154-A3AE4DD539BB"

    Friend Const IQuoteManager_GUID As String = "C6AE7BB0-34E0-409A-B2EA-863EE68355DE"

    Friend Const IRoute_GUID As String = "1A90D0BC-8FC3-4E85-B817-82957B811D75"

    Friend Const IRouteCollection_GUID As String = "F398F6B3-FD4F-4CA5-86BB-7A21581380E0"

    Friend Const IRTManagerEvents_GUID As String = "0D92A425-0900-42ED-8D13-C9072724347A"

    Friend Const IFulcrum_GUID As String = "5763F9F6-5C09-45F9-8314-E4AED71F6F40"

    Friend Const IFulcrumManager_GUID As String = "AA0B4491-ECE3-4C6D-938B-9E6B2A968993"

    ''' <summary>
    ''' ISeasonalityModuleBase_GUID below and IPairTraderModuleBase_GUID further down each have
    ''' their own value, separate from IMoneyZoneModuleBase_GUID here. A shared name suffix does not
    ''' imply a shared id.
    ''' </summary>
    Friend Const IMoneyZoneModuleBase_GUID As String = "DE9CBC04-4C47-45E3-9A03-256C757E60D7"

    Friend Const ISeasonalityModuleBase_GUID As String = "E523F99E-B988-4A8A-B64F-93EF0447E1BF"

    Friend Const ITradeCondition_GUID As String = "50AEC917-612C-43E7-B9CE-C76AD5F575B6"

    Friend Const ITradePlan_GUID As String = "43A32A73-3405-43C9-B1CF-2576B4109930"

    Friend Const ITradePlanTemplate_GUID As String = "21C7655D-D104-4E68-B83C-E6C06554EB13"

    Friend Const ITradePlanManager_GUID As String = "A6080ECB-7B0C-4698-BAF6-09D1F88B19F7"

    ''' <summary>
    ''' An enu-named id placed among the trade-plan interface ids. Its position is irrelevant, and
    ''' its value must still differ from every other constant here.
    ''' </summary>
    Friend Const enuInvestmentMethod_GUID As String = "9D733AA7-4964-4CC4-A6F9-E5260B40CCD3"

    Friend Const ITradePlanOrder_GUID As String = "1D609F5E-ACAF-4A32-8C8F-0EEA6B1AD30E"

    Friend Const ITradePlanState_GUID As String = "77FB7630-BBEF-40A8-8BC1-501FC3646140"

    Friend Const ITradeStep_GUID As String = "EEE32462-1935-4275-9F2B-80A6971574ED"

    Friend Const IMultiLeg_GUID As String = "A6338B01-0936-4926-A42D-7125DAFA04BD"

    Friend Const ITradePlanEventsNotify_GUID As String = "102919EB-ED8C-437E-BB56-BAAE66AA6E69"

    ''' <summary>
    ''' Each id on its own identifies a type. None of these constants is combined with another or
    ''' built from another at compile time.
    ''' </summary>
    Friend Const IWindowInfo_GUID As String = "22C47B0A-A7C7-41D4-8F10-80F7553D3409"

    Friend Const IDataStoreResult_GUID As String = "383A30DA-38A7-4301-B827-BD363B2CBC15"

    Friend Const IProfitData_GUID As String = "640DF20C-2445-4B95-850B-68CE20CB74E2"

    Friend Const ICommandProcessor_GUID As String = "E015D987-A65E-44F8-BAFB-5DDDC5D3128C"

    Friend Const IOTListBoxOwnerDrawn_GUID As String = "7047A454-3CD5-4DFB-9ED1-0AB8F3425985"

    Friend Const IWorld_GUID As String = "07C69783-F514-471B-B15E-5440286E8E41"

    ''' <summary>
    ''' ILanraFen_GUID and ILanraFenList_GUID on the next line hold different values. The List name
    ''' is the only tie between them.
    ''' </summary>
    Friend Const ILanraFen_GUID As String = "332959D4-DED0-420A-B79D-818D1DC83466"
    Friend Const ILanraFenList_GUID As String = "C44EE560-C5EC-4AA3-9BDF-8E4B2AC62C4E"


    Friend Const IDataServer_GUID As String = "C562649F-9A12-40A5-BD1F-8FE622741D7D"
    ''' <summary>
    ''' The EasySetup manager, item and column ids must stay pairwise distinct. Sharing a value
    ''' would make the types indistinguishable by id.
    ''' </summary>
    Friend Const IEasySetupManager_GUID As String = "586DBB8A-F23B-4DB4-8954-5236D4B86C21"
    Friend Const IEasySetup_GUID As String = "455E795A-9FCF-4CC8-A34E-D558B354BFF8"
    Friend Const IEasySetupColumn_GUID As String = "E59D2535-403A-474E-AD4C-2A80F22D93CD"

    Friend Const IDynamicTrendManager_GUID As String = "4269E7BD-7123-4EB1-B9A7-5BC0AF18B040"
    Friend Const IDynamicTrend_GUID As String = "03E56340-06B3-4E55-8A6D-4E3A2CDBA971"

    ''' <summary>
    ''' The option-related ids from here to IOptionSearchDistance_GUID are seven separate values.
    ''' Adding another means generating a new one, not copying a neighbour.
    ''' </summary>
    Friend Const IOptionContract_GUID As String = "D80D65F7-E5D2-4549-9822-DC997CF76FA0"
    Friend Const IOptionable_GUID As String = "8C47C593-4BC1-462B-B816-FB8DDA4EBC39"
    Friend Const IOptionsManager_GUID As String = "D62C0801-A572-4FC7-9EC4-47B24A094453"
    Friend Const IOptionFinderSettings_GUID As String = "2BCD9DCE-B8A8-42A1-A124-5240863F4475"
    Friend Const IOptionSearchSettings_GUID As String = "690F2919-047E-43C8-928C-9168934DE43B"
    Friend Const IOptionSearchEquivalency_GUID As String = "0423000F-241F-4424-9577-674DD9110858"
    Friend Const IOptionSearchDistance_GUID As String = "1CA72F71-619F-4B30-A931-916EA46E8D1F"

    ''' <summary>
    ''' IOmniDataDownload_GUID and IOmniDataBatchDownload_GUID on the next line are independent
    ''' values, as are IOTDownloadGUID and IOTDownloadV2GUID above.
    ''' </summary>
    Friend Const IOmniDataDownload_GUID As String = "B9B9E2B8-694A-48E4-803F-4E5DD36AD9E7"
    Friend Const IOmniDataBatchDownload_GUID As String = "AC27B0D8-EF47-4621-BC47-5DBF7EF9F59B"
    Friend Const IPairTraderModuleBase_GUID As String = "61233298-E881-4B39-9CDB-46C5D6A2665D"
    Friend Const IPeriod_GUID As String = "CC50D03A-E3BC-484F-A96B-AAFCBD96B03A"
    Friend Const IDSSManager_GUID As String = "CD73E760-0EFB-4F09-A621-73C263E5BED2"
    Friend Const IStrategyRunnerManager_GUID As String = "DA832A3A-E059-4DF8-9D7D-DC0FB95A0A2B"
    Friend Const IStrategyRunnerSubscriber_GUID As String = "8F392706-4A0A-4DCB-A7AA-82D5615C1046"
    ''' <summary>
    ''' ISDKAuthorize_GUID is an identity string like the rest. Nothing here checks or enforces
    ''' anything with it.
    ''' </summary>
    Friend Const ISDKAuthorize_GUID As String = "42FCC87B-81AE-43B3-9758-2F634F82608B"
    Friend Const IVotingEngineLib_GUID As String = "51AAA443-4E7D-4B73-A038-CADB4C01D223"
    Friend Const IITSManager_GUID As String = "20987163-CE31-49BA-832C-9F87BE35EDC6"
    Friend Const IPositionDatabase_GUID As String = "3F7407F0-B685-430B-A1FE-66BFFFC38293"
    Friend Const IAnalyzeServer_GUID As String = "8BBBE6AB-94D5-4D13-89AA-A57D28DC8CBD"
    Friend Const IOrderStrategy_GUID As String = "CF869FBD-7B60-4630-A445-CCA0BED2A293"

    ' // project data
    Friend Const CSFDataClassID As String = "C4B5DE4D-FEFC-4BAB-BEAE-919DEC17EACE"
    ''' <summary>
    ''' CSFDataInterfaceID is the interface half of the pair started by CSFDataClassID on the line
    ''' above. As with CBaseLib, the two must stay distinct and must not be swapped.
    ''' </summary>
    Friend Const CSFDataInterfaceID As String = "D911C5C1-8122-4757-B305-15E07C330295"


    ''' <summary>
    ''' The enumeration ids start here. Each enum gets a whole identity of its own, not a number or
    ''' offset within a shared range.
    ''' </summary>
    Friend Const enuAccountValues_GUID As String = "6E2FCE1B-47C5-4D18-A8EE-6A70BFC240A8"

    Friend Const enuBarPos_GUID As String = "949DB0BB-E35F-41B3-88B9-7DBDC041CDF5"

    Friend Const enuBrokerService_GUID As String = "D74815F0-D601-4C11-94BA-2A7F102D6BDF"

    Friend Const enuBasketType_GUID As String = "26ACF82A-C541-4A43-B77B-637E3B4A4CBE"

    Friend Const enuBoxStyle_GUID As String = "39CD9C20-74BC-46A3-9306-9FD5899F16CB"

    Friend Const enuCalculationMethod_GUID As String = "C76D33ED-A484-4714-AED6-EA6B5614FC76"

    Friend Const enuBrokerHistory_GUID As String = "18DE6E99-0FD4-4A09-BEAC-0A48C628E940"

    Friend Const enuCalculationType_GUID As String = "9327F177-91DD-43F8-B1CC-CFF01D2C2E0A"

    Friend Const enuChartColorScheme_GUID As String = "0F0838A3-456F-4290-A7EC-343E90DCDF17"

    Friend Const enuChartField_GUID As String = "B1347E39-CDA5-498D-89F4-E3AD94CA106C"

    Friend Const enuDataChangedType_GUID As String = "4CC0A00E-75FE-4EC1-A070-692D2FCE8161"

    Friend Const enuDPCalculationType_GUID As String = "C9335F6C-E974-40CF-860D-AED7B4FBD7A2"

    ''' <summary>
    ''' enuErrorCode_GUID identifies the enumeration type itself. It carries no error numbers.
    ''' </summary>
    Friend Const enuErrorCode_GUID As String = "7FF83C31-471C-4E74-A439-4F572958B23A"

    Friend Const enuFieldType_GUID As String = "041A1B6B-1B46-441A-BC2E-4D984B25A778"

    Friend Const enuGraphProp_GUID As String = "1F81A861-3450-4D7A-81AC-93C12DA9BF72"
    Friend Const enuGraphType_GUID As String = "8C330DE0-39F8-4D0D-83B6-889DA3C9E2AD"
    ''' <summary>
    ''' Several enu ids here are declared without blank lines between them. Spacing is layout only.
    ''' </summary>
    Friend Const enuAITrain_GUID As String = "2B2EBBCD-19BB-41F7-9AE6-80182E480F52"
    Friend Const enuChartType_GUID As String = "B3E88E28-7DBB-49FB-8CC7-B943826AAA93"
    Friend Const enuTargetMethod_GUID As String = "611DD7B1-0D78-4D05-96CE-89D1200C28B2"
    Friend Const enuTargetMode_GUID As String = "46B0EAEA-BAC0-445A-8134-9BE4D830CA60"
    Friend Const enuDirection_GUID As String = "C68D0724-1BAE-428C-8960-695A7DC2B13D"
    ''' <summary>
    ''' enuDPConfirmation_GUID and enuDPCalculationType_GUID, above, are separate values despite the
    ''' shared DP stem.
    ''' </summary>
    Friend Const enuDPConfirmation_GUID As String = "D60671D2-2AA4-4106-A259-34AAF46F2064"

    Friend Const enuField_GUID As String = "2F088E29-9742-4A86-8643-1739E1F36C09"

    Friend Const enuFillStyle_GUID As String = "E1CDB581-CEFD-400F-A02D-97FFBC523850"

    Friend Const enuKeyMasks_GUID As String = "E5524BDE-3692-4266-BDE3-66811DE81AF7"

    Friend Const enuLineStyle_GUID As String = "10FE9265-1613-4FC1-85AE-86D3A5DA6228"

    Friend Const enuLockType_GUID As String = "20D984BC-400D-422C-8D3A-A5D0A5FECED0"

    ' // moved
    Friend Const enuIndicatorType_GUID As String = "F10FD048-57C6-4CC0-B1D3-C55B4BE58192"

    ''' <summary>
    ''' Both the enu and the enum prefix occur, for example enuLineFlags_GUID and
    ''' enumAcceptableSignals_GUID. The compiler treats these as two unrelated names, so a reference
    ''' must use the prefix actually declared.
    ''' </summary>
    Friend Const enuLineFlags_GUID As String = "C9935F96-0685-4821-9D50-B6B6C20A2F25"

    Friend Const enumAcceptableSignals_GUID As String = "D361DAA6-F059-4FB8-A6FC-A0F86C052708"

    Friend Const enumCalculationArrayType_GUID As String = "2E8214FA-E8D5-437B-BAA1-5E3CE02023A3"

    ''' <summary>
    ''' enumNotifyPriority_GUID, enuPriority_GUID below and enuEventPriority_GUID near the end are
    ''' three different constants with three different values.
    ''' </summary>
    Friend Const enumNotifyPriority_GUID As String = "47DC0A6B-6B6C-424B-B5D8-4DBEDC42244C"

    Friend Const enuMode_GUID As String = "52837809-B2EF-400D-A693-7A45DFF34052"

    Friend Const enuMouseButtons_GUID As String = "ACA37E75-70AE-4DF5-AD44-62D88CF4625E"

    Friend Const enumShutdownMethod_GUID As String = "8734ECDE-F013-4BE0-8DF4-6738DBFE46C0"

    Friend Const enuNeuralNetworkPass_GUID As String = "82279E8B-0975-4596-9344-B89F712F9974"

    Friend Const enuAnalyzedStrategies_GUID As String = "4EDDF1BA-E9BE-40DE-9575-7478F757A7B8"

    Friend Const enuOrderModification_GUID As String = "9F76B85F-1F0A-4E51-B332-D2161B5490B4"

    Friend Const enuOrderTransactions_GUID As String = "46EFF932-3017-429D-BBA7-B456061E5F97"

    Friend Const enuMousePointers_GUID As String = "C7516C94-1E21-4948-AD7B-20FAC0B9C961"

    Friend Const enumVBAScriptType_GUID As String = "214CB5DE-0927-4151-94FE-CE2F8206EB11"

    Friend Const enuNSTimeZone_GUID As String = "B33FA318-5224-42C9-831E-EE9D70738B1D"

    Friend Const enuParamType_GUID As String = "C6DFCA77-7156-4EA7-85D6-85C09B52CED9"

    Friend Const enuPatternPower_GUID As String = "8A3C9629-07E8-4BA6-A358-329076EEDF5C"

    Friend Const enuPCDChartZone_GUID As String = "AA9A02B1-F51C-4C86-A133-6F685B57D25F"

    Friend Const enuPCDGraphMode_GUID As String = "CC474CDA-765C-4C9C-9C30-FC6D21493B80"

    ''' <summary>
    ''' enuPeriodicity_GUID and enuSeasonalityPeriodicity_GUID, further down, are separate
    ''' identities. A name stem does not make one id derive from another.
    ''' </summary>
    Friend Const enuPeriodicity_GUID As String = "9FDD4052-9FA2-4615-AC86-02D8D0B1FA99"

    Friend Const enuPlotScale_GUID As String = "F28FE599-5287-44B0-9E87-D630B852E496"

    Friend Const enuPriceScalePosition_GUID As String = "7A8CACA1-B5E7-4556-A134-B356F8C85850"

    Friend Const enuPriority_GUID As String = "627D2CEA-6312-4D81-858C-5B417F9B8C97"

    Friend Const enuReportTypes_GUID As String = "5BC2D342-5800-42D1-ADF1-3156BDBF6874"

    ''' <summary>
    ''' enuPlaceOrderResult_GUID is independent of TypePlaceOrderDetails_GUID, further down. One
    ''' name is enu-prefixed and the other Type-prefixed.
    ''' </summary>
    Friend Const enuPlaceOrderResult_GUID As String = "4923AD18-56EF-475C-A926-9E75F1E29ECF"

    Friend Const enuPCDDrawMode_GUID As String = "DBB9B6E2-9700-4114-A66B-2BC8027765EB"

    Friend Const enuPlotType_GUID As String = "BA664562-03E6-4951-A79C-C8378CC20FC3"

    Friend Const enuRecalcChart_GUID As String = "C4027E78-0A2A-4C99-A094-D14F6237CB5D"

    Friend Const enuRTStatistic_GUID As String = "A305114F-8B0A-4060-96DE-F143C50FB554"

    Friend Const enuService_GUID As String = "D4C8D58F-839D-49BB-9E69-7C5E1D51297F"

    Friend Const enuSignalSign_GUID As String = "D1C9A0D1-D7F3-4FCD-8A0C-BBBE8FF16B4E"

    ''' <summary>
    ''' enuSymbolClass_GUID, enuSymbolType_GUID and enuSymbolSource_GUID, further down, each have a
    ''' value of their own.
    ''' </summary>
    Friend Const enuSymbolClass_GUID As String = "80D91E44-0E64-4D01-9419-9FA8707B9769"

    Friend Const enuSystemClass_GUID As String = "0B0E8968-533F-41CB-AFC0-A57F0C753207"

    Friend Const enuTerm_GUID As String = "2470995B-88D3-4251-A858-BB6D416EF051"

    Friend Const enuSystemSignalsMethod_GUID As String = "5B81FC44-79C2-457A-9C9B-D7A4FC1E6DF3"

    Friend Const enuTextAlign_GUID As String = "4BF861D5-EC02-425D-B88F-238A335E44CC"

    Friend Const enuTrackType_GUID As String = "062DDD85-90F9-43B3-B3F4-2225C7E8BB14"

    ''' <summary>
    ''' enuVotingStrategy_GUID and enuGroupVotingMethod_GUID, further down, name two enumerations
    ''' with two distinct ids.
    ''' </summary>
    Friend Const enuVotingStrategy_GUID As String = "DD2CF9DA-E575-48EA-BFF2-9E4A8D9A8C05"

    Friend Const enuZOrder_GUID As String = "14C7942A-5992-4B40-931C-D1A039C2018A"

    Friend Const enuOrderTimeFrame_GUID As String = "34563645-7C84-43AA-9F19-3802C9CBBB21"

    Friend Const enuPatternDirection_GUID As String = "EF1CB1DC-9935-43D8-AB19-4B9E86074161"

    Friend Const enuPatternType_GUID As String = "A4E97886-67B0-4BB4-A967-67537EB8E196"

    ' // not used
    Friend Const enuPCDPalette_GUID As String = "45F2AECD-4DAB-4B46-BD71-E64C71E53A71"

    ''' <summary>
    ''' enuPriceUnit_GUID and enuPrice_GUID, further down, are different constants. A prefix match
    ''' on the name will find both.
    ''' </summary>
    Friend Const enuPriceUnit_GUID As String = "7F8DE2ED-3789-45C3-9C5E-B1BD8A921963"

    Friend Const enuMoneyZoneUnit_GUID As String = "2FCDF702-7662-48F7-B7A1-2C03724AD942"

    Friend Const enuMoneyZoneHistorical_GUID As String = "3114D413-9AE9-4978-B482-49F487846E0A"

    Friend Const enuRTStartup_GUID As String = "171C685E-985A-4E5B-B4C4-E607BF2992E0"

    ' // not used
    Friend Const enuSignals_GUID As String = "63B4ED61-E616-423B-AFDD-720B3FF81917"

    ''' <summary>
    ''' Like every member, this constant keeps its value even if no code reads it. A Const with no
    ''' references costs nothing at run time.
    ''' </summary>
    Friend Const enuSymbolType_GUID As String = "B20D6C78-72D9-4CE4-ADBF-A82347886014"

    Friend Const enuSystemPlotType_GUID As String = "2DB685C8-4E7F-4465-969E-E0D64ECA8092"

    Friend Const enuTextFormat_GUID As String = "5C74ED22-877C-4DC1-ACF5-E6201FF809CF"

    Friend Const enuVBACompileProject_GUID As String = "00DE95E2-610B-45CB-AAA4-ED5200A3F515"

    ' // scroll direction
    Friend Const ScrollDirection_GUID As String = "C22653B6-FA7C-4325-AD7B-A7E4B6D87810"

    ''' <summary>
    ''' enuRTStatusCode_GUID, enuRTStatistic_GUID and enuRTStartup_GUID are three independent ids
    ''' despite the common RT stem.
    ''' </summary>
    Friend Const enuRTStatusCode_GUID As String = "FCFC89EA-D779-41D2-A5D1-B0290D37E51E"

    Friend Const enuStops_GUID As String = "81BA9504-E177-44AD-B2BD-23510252E612"
    Friend Const enuSystemPalette_GUID As String = "215C0A69-EFCC-45BF-8CA0-748331066762" ' enum moved


    Friend Const enuTestPeriodType_GUID As String = "C3ABBA47-37C2-4288-B003-AD71A7178F0E"
    Friend Const enuUnitType_GUID As String = "D8DA882A-B38D-43A4-9967-A3642E4C1664"
    ''' <summary>
    ''' GivenProperty_GUID follows no prefix pattern, unlike its neighbours. References must use
    ''' this exact name.
    ''' </summary>
    Friend Const GivenProperty_GUID As String = "49596F0D-8315-49EF-9713-7693B960DD8D"

    ' ' GUIDs for the InvexEnum library (6/22/02)
    Friend Const enuGlobalCurrencyIndicator_GUID As String = "270462D9-ACF0-4844-A3BA-0D06DB7E7443"

    ''' <summary>
    ''' The block from here to enuSimulationPeriod_GUID lists enum ids one per line. As in the rest
    ''' of the module, each value must be unique among all constants, not just within this block.
    ''' </summary>
    Friend Const enuAccountType_GUID As String = "F3F0AB60-3987-4260-A6FA-0618D772792D"
    Friend Const enuAlertStatus_GUID As String = "25CF73D6-7997-4E77-8D30-E8BF2AB7B2AA"
    Friend Const enuAlertType_GUID As String = "75A7C994-8685-4768-B1A6-48303715B66F"
    Friend Const enuAnalysisChangedType_GUID As String = "9F481C08-4CD3-4CBA-9124-4CFFFF774039"
    Friend Const enuCheckState_GUID As String = "9DDC739B-08E8-419F-AC43-C51FCA3E53E1"
    Friend Const enuCommissionReference_GUID As String = "A2CDD963-9A20-41A3-98A5-BE2BA5F81132"
    Friend Const enuBadTicksFilter_GUID As String = "91FF112F-4DC0-4C7E-ABBE-28FBDED56C28"
    Friend Const enuOptionsSimData_GUID As String = "6C07171B-70FC-4191-B474-EED05096F84A"
    Friend Const enuTemplateTarget_GUID As String = "4B419178-EB77-45A3-A0E2-294F65EF225F"
    Friend Const enuOptionsClass_GUID As String = "6B1B791E-3FC6-47C0-BE55-471E569993F0"
    Friend Const enuConditionType_GUID As String = "5C07D199-087F-49E1-9722-F373A1F5A123"
    Friend Const enuEntryType_GUID As String = "C38D4979-6EFC-4378-9DC3-1AF5FC6567B7"
    Friend Const enuMarketSide_GUID As String = "E8FBDDE8-37D9-4009-BE7B-6FE74D5E2A3C"
    ''' <summary>
    ''' The four Fulcrum rule, condition and state ids, together with enuFulcrumProp_GUID further
    ''' down, are five distinct values.
    ''' </summary>
    Friend Const enuFulcrumTradeRule_GUID As String = "CCB673DC-1C68-4174-866E-B6DBB4A9A0F4"
    Friend Const enuFulcrumArmedRule_GUID As String = "03BA0766-A700-4C65-B496-7E00DC0CA309"
    Friend Const enuFulcrumTradeCondition_GUID As String = "D00BCACE-EF22-4746-B00B-7931F680143D"

    Friend Const enuFulcrumState_GUID As String = "A671B3D8-A582-402E-89C8-B7C5C88A44F9"
    Friend Const enuOrderAction_GUID As String = "87183623-00CB-4FF9-ABF2-6678273D89A4"
    Friend Const enuOrderEvent_GUID As String = "CC25522A-F7D3-4C15-91F2-1DE49C022F1B"
    Friend Const enuOrderType_GUID As String = "DBF7B674-71A3-4752-8B55-A8927B7B4781"
    Friend Const enuOrderClass_GUID As String = "FA4265DE-224A-4C18-B76D-5B0B198140AC"
    Friend Const enuOffsetDirection_GUID As String = "82E2BE42-AB4C-4EA9-A99A-7159CD8B5C15"
    Friend Const enuOffsetUnit_GUID As String = "A5BFEBA3-CC9C-4B5A-AB16-3033BF6C9EA8"
    ''' <summary>
    ''' enuSDKCollectionType_GUID is the enum id, unrelated to INSCollection_GUID and
    ''' IOTCollectionGUID.
    ''' </summary>
    Friend Const enuSDKCollectionType_GUID As String = "5D18E375-C63E-4511-A396-A400D4FA43F5"
    Friend Const enuTaxType_GUID As String = "147C8014-FF2C-41AE-BF73-7CA4FF9EE4AA"
    Friend Const enuTimeInForce_GUID As String = "8B1F5B15-0C9C-433D-BE35-1F99DFE8EFDF"
    Friend Const enuTransactionType_GUID As String = "9B728446-E1C9-4E79-ABF4-1856290FC7D7"
    Friend Const enuTSType_GUID As String = "B5F42504-4449-4C36-99E0-7108E2B36A70"
    Friend Const enuValidationError_GUID As String = "7A71FDEC-C4BF-47B9-A5D1-D0A74A90414F"
    Friend Const enuVirtualType_GUID As String = "F6DB5476-BAA6-4183-B062-B2A73336049E"
    Friend Const enuSimulationPeriod_GUID As String = "7ACA1184-3693-4905-9987-073A89567F26"

    Friend Const enuSymbolSource_GUID As String = "8D4BA227-0CA0-47FE-B5E7-C7A9F0DB47DA"
    Friend Const enuAllocationMode_GUID As String = "613FC3F8-5CBA-4F33-96FA-A7B30CD3079B"
    Friend Const enuOptimizationGoal_GUID As String = "45382924-4C05-4DC6-B161-95EB4EFEE2F2"
    Friend Const enuPositionUnit_GUID As String = "F2C866A3-C9B1-4F94-BBD3-AD6147641D38"
    ''' <summary>
    ''' enuCommandId_GUID is itself a GUID string, even though its name contains Id. It holds no
    ''' command number.
    ''' </summary>
    Friend Const enuCommandId_GUID As String = "15FFA565-B8ED-444D-A20B-D246B486D2C3"
    Friend Const enuDrawCommand_GUID As String = "75173EDB-E7E9-4F34-9055-1CB3C9A41739"
    Friend Const enuProfileMode_GUID As String = "7DE38FDC-38FF-4DCA-A986-E3747C44C4C8"
    Friend Const enuProfileType_GUID As String = "ED3A6E7A-55A7-47D4-8871-2BA3EAF38F44"
    Friend Const enuEntryCalcOptions_GUID As String = "7DA9740D-B239-448A-AC39-42A515A98729"

    ''' <summary>
    ''' enuOwnerDrawn_GUID and IOTListBoxOwnerDrawn_GUID, above, belong to different types and hold
    ''' different values.
    ''' </summary>
    Friend Const enuOwnerDrawn_GUID As String = "68CD3D6D-0565-466E-8703-2673848FF2B0"
    Friend Const enuScanList_GUID As String = "ACBE7C10-9B1A-4BDB-B37C-4531BB07A0FB"
    Friend Const enuSymbolCommand_GUID As String = "3C882628-6FE8-4958-92B9-4E304AC0E64F"
    Friend Const enuSymbolTestPriority_GUID As String = "93711345-1692-4D4F-81D4-C19B67290D06"
    Friend Const enuProcessRequire_GUID As String = "C9870EB1-CBE9-4A5C-BFA9-05E6D61B6F02"

    ''' <summary>
    ''' The option-finder and option-search enum ids are separate from the interface ids
    ''' IOptionFinderSettings_GUID and IOptionSearchSettings_GUID, above. An enum and a settings
    ''' interface never share a value here.
    ''' </summary>
    Friend Const enuOptionTargetType_GUID As String = "0788E74C-BBC2-4288-B601-02C9264BA536"
    Friend Const enuOptionFinderDirection_GUID As String = "3C55C3AE-249E-47F3-A8FD-9906109FEE0A"
    Friend Const enuOptionLabelJustify_GUID As String = "E1885C2F-6D9B-4E7E-9554-5A38D1FFA677"
    Friend Const enuOptionSearchObjective_GUID As String = "82BDA787-6A8C-4BE5-885D-50B69BE81C0D"
    Friend Const enuLegOperator_GUID As String = "042896DD-B531-43D0-BF87-72D031933A9E"
    Friend Const enuReleaseType_GUID As String = "0D28ED74-6661-4B36-8D6F-80183EA0EA0E"
    Friend Const enuLeverageMode_GUID As String = "927C8D68-4B54-473E-AD68-B4508CD728AF"

    ''' <summary>
    ''' TSTATS_GUID and TypeSysStats_GUID, below, are unrelated constants. The upper-case name is
    ''' just a name; VB identifiers ignore case anyway.
    ''' </summary>
    Friend Const TSTATS_GUID As String = "4BA54C7D-FB65-4626-801C-DA514306126E"
    Friend Const tTrendLine_GUID As String = "814CD3CF-43EE-4F69-9552-835EF62BDEF9"

    ' ' GUIDs for the OTDataLibTypes library
    Friend Const TypeOrderRec_GUID As String = "60F085BF-FF55-4D49-96C0-81FB52099F79"
    ''' <summary>
    ''' The structure ids start here, mostly with a Type prefix. A few use t or tSymbol, so
    ''' searching for Type alone will miss some.
    ''' </summary>
    Friend Const TypePatternData_GUID As String = "C501105E-D81F-4A27-B328-04CAB6A51A17"
    Friend Const TypePlotTemplate_GUID As String = "5C70A691-D968-4C9E-9F43-935F3122C099"
    Friend Const TypeSymbolInfo_GUID As String = "654F1CF2-F06C-434F-A31E-BCF3F49BEB4F"

    Friend Const TypeResult_GUID As String = "46099D2E-F0FD-4902-8A84-19D6268003B8"
    Friend Const TypePatternResult_GUID As String = "8DE61918-F0BC-49F0-B7CC-1AB0701DD9F6"

    Friend Const TypeAnalyzeSettings_GUID As String = "BCA7B1AB-E019-4A82-984A-5B46CFC99446"

    ' ' structure of an OrderStrategy
    Friend Const tSymbol_GUID As String = "89E61EE2-FF09-46A7-9B09-35C385CAB8E2"

    ''' <summary>
    ''' TypeSysStats_GUID through TypeAccountCommission_GUID are four separate structure identities.
    ''' </summary>
    Friend Const TypeSysStats_GUID As String = "7F4BCBCC-F8EE-4231-88F1-7E9E5DC0A837"
    Friend Const TypeTradeCommissions_GUID As String = "89861B7B-8496-4FFA-9336-D4E723C90059"
    Friend Const TypeAccountTransaction_GUID As String = "AD4A97F5-6722-4861-837D-2D296E494C9A"
    Friend Const TypeAccountCommission_GUID As String = "E0D54910-1CC7-47FF-99EF-5C283A35FBB3"

    Friend Const TypeLevel2Quote_GUID As String = "AC43CE32-B2B3-4482-A0F6-250CA74DB0A0"
    Friend Const TypePositionTransaction_GUID As String = "495F42A8-C728-4946-BE24-8550E977C533"
    Friend Const TypeQuote_GUID As String = "275A321B-05D5-44B4-B529-5AA4F7A35889"

    ''' <summary>
    ''' TypeTradePlanState_GUID and its Virtual, Fulcrum and Order variants below are four distinct
    ''' values. They are separate from the interface id ITradePlanState_GUID, above.
    ''' </summary>
    Friend Const TypeTradePlanState_GUID As String = "89131804-1222-4B0F-89AE-F79C2609FC4D"
    Friend Const TypeTradePlanStateVirtual_GUID As String = "A19F4D90-ABD8-4BC8-9739-AD60B4AD8A96"
    Friend Const TypeTradePlanStateFulcrum_GUID As String = "39ADA8EC-2297-4287-A034-4261B702A6FF"
    Friend Const TypeTradePlanStateOrder_GUID As String = "946CFEE1-FFF0-4BFA-B094-37B3D2DECDC3"

    ''' <summary>
    ''' TypeTSQuote_GUID, TypeQuote_GUID and TypeQuoteInfo_GUID, further down, are three separate
    ''' ids.
    ''' </summary>
    Friend Const TypeTSQuote_GUID As String = "317C0E81-7E30-4B2E-96BA-56F959233FC5"

    Friend Const TypePlaceOrderDetails_GUID As String = "05139027-98A5-46E5-871B-FC068412BD99"
    Friend Const TypeExitInfo_GUID As String = "C9A27FC0-B4E8-4A02-8951-880AE332A116"

    Friend Const TypeStopInfo_GUID As String = "1AAEDA03-B205-4ACC-A649-12F176C96753"
    Friend Const TypeSimulationParams_GUID As String = "89E01E1B-0DED-4206-A647-8442886FAB75"
    ''' <summary>
    ''' The five HotStrategyFinder structure ids from here down each identify one structure. Keep
    ''' them unique if more are added.
    ''' </summary>
    Friend Const TypeHotStrategyFinderSettings_GUID As String = "4477BC79-AB4D-4CFC-AA94-6686DDA34D8A"
    Friend Const TypeStrategyRecord_GUID As String = "7FA26E2E-DEAE-496C-8927-FE5EEA7582DF"
    Friend Const TypeHotStrategyFinderStats_GUID As String = "86C2DCAB-374C-41A4-9034-FF3F0FF317F2"
    Friend Const TypeHotStrategyFinderResults_GUID As String = "CCEB4EE7-DB28-4A6E-96DC-FB8692E5FA14"
    Friend Const TypeHotStrategyFinderBin_GUID As String = "9366B976-4A4F-45F0-A079-F76C564EF804"
    Friend Const TypeHotStrategyFinderRunResults_GUID As String = "9BC0C4E3-AC9D-4277-89BF-9A6C7DAB5625"
    ''' <summary>
    ''' tScale_GUID and TypeUserScale_GUID on the next line are independent values.
    ''' </summary>
    Friend Const tScale_GUID As String = "1669AE91-04F7-4A3C-B82C-C7831666F831"
    Friend Const TypeUserScale_GUID As String = "65A8E2CA-3E23-462D-9D2C-51BBFB053EDC"
    ''' <summary>
    ''' COrderStrategy_GUID identifies a class and is separate from IOrderStrategy_GUID, above. The
    ''' class and the interface must keep different ids.
    ''' </summary>
    Friend Const COrderStrategy_GUID As String = "FD6AEBC7-A66B-46BD-9F35-BEA8212400D9"

    Friend Const COrderTradePlan_GUID As String = "C92B2560-9AFB-4B84-9B8C-622DD0F8E1B0"

    ''' <summary>
    ''' The CEquity, CEntryDetails and CPNF ids identify classes. Each is one value with no paired
    ''' interface constant in this module.
    ''' </summary>
    Friend Const CEquityParameters_GUID As String = "A63C1C40-2250-4307-8E23-FFF8CF5B045D"
    Friend Const CEquityOrder_GUID As String = "177A9BE9-A4E0-4014-B0B6-0C1F473F42DF"
    Friend Const CEquityStatistics_GUID As String = "EC381118-7659-48EB-BCEF-A06626288DC1"
    Friend Const CEquityRunDetails_GUID As String = "D98011E4-7044-4BE1-B298-D2D7FED2F7D3"
    Friend Const CEntryDetails_GUID As String = "62D81B92-FC5C-4161-8E6D-41047D5B2AC6"
    Friend Const CPNFBox_GUID As String = "8D14B61A-FF98-4D23-A8B4-C65E951A9BB9"
    Friend Const CPNFColumn_GUID As String = "DE57A1F0-C29A-47E6-9024-528B73111EEA"

    ' // moved
    Friend Const enuGroupVotingMethod_GUID As String = "DF0C1E62-7B53-4808-A85D-26570DBA107B"

    ' // moved
    Friend Const TypeGroupTraderSettings_GUID As String = "2AD5B38A-2B9C-4D42-9EA8-096E278997ED"
    Friend Const enuTrendlineProp_GUID As String = "04BB6D1F-32A3-4F8E-9B95-CFF35AB6C619"

    ' // moved
    Friend Const enuFulcrumProp_GUID As String = "321CE1DB-8E2E-4003-86A3-8C95D67E4A81"
    ''' <summary>
    ''' TypePoint_GUID, t_RTFieldChange_GUID, TypeBarInfo_GUID and TypeQuoteInfo_GUID follow three
    ''' naming styles. References must match each declared spelling.
    ''' </summary>
    Friend Const TypePoint_GUID As String = "71EC9797-D625-46F4-887A-827614DB3A54"
    Friend Const t_RTFieldChange_GUID As String = "4B9ACD3F-7478-4CED-A098-CD770E21D21F"
    Friend Const TypeBarInfo_GUID As String = "9FD3AE7E-30C6-4BBF-A569-7721B69FBC06"
    Friend Const TypeQuoteInfo_GUID As String = "F6826242-DBD1-4722-8CF0-6F56FAD3FF50"

    Friend Const enuChartSpeed_GUID As String = "9EBC5053-F247-4B04-BF84-1CD2BFDD4EDD"


    ' // enum moved
    Friend Const enumRunType_GUID As String = "B55053BD-1E42-4919-A0E4-11FC05CC92E6"

    ''' <summary>
    ''' enuTradeTypes_GUID and enumRunType_GUID, on the constant line above, differ in prefix style,
    ''' and each reference must use its own form.
    ''' </summary>
    Friend Const enuTradeTypes_GUID As String = "A7D1E962-39B8-41F8-B6B2-ED0213351CA9"

    Friend Const enuListRunOptions_GUID As String = "445B737E-8EBC-4A3B-977B-47FE10048B64"

    Friend Const enuStrategyExitType_GUID As String = "C81580BE-C9C9-49BF-9DE4-294F3E98CAC7"

    Friend Const enuStrategyOptimizationType_GUID As String = "483BCFBB-228C-4000-B6BB-590BAC38D989"

    ' // enum moved
    Friend Const enuPortSimCompareField_GUID As String = "3C9D40E8-3C89-4998-BD96-FBE05EF29907"

    ' // type moved
    Friend Const typePortSimCompareField_GUID As String = "693BDC27-E9EC-4168-A95D-41209B051763"

    Friend Const enuPivotPointType_GUID As String = "96B94436-EE33-4ACD-B734-DC7B66305959"
    Friend Const TypeSortRecord_GUID As String = "FBAC6781-E2B9-4558-B0E4-ECB39D91A88B"

    ''' <summary>
    ''' enuSortType_GUID and TypeSortRecord_GUID on the line above identify an enum and a structure.
    ''' They are distinct values.
    ''' </summary>
    Friend Const enuSortType_GUID As String = "B71D4624-78F0-4B27-AC0C-DCE1294CFF8C"
    Friend Const enuPrice_GUID As String = "765FCD23-518E-4BDE-A389-6E664F5E18DA"
    Friend Const enuFLGrid_GUID As String = "AD5D6658-7500-499F-80FE-5797636D8D77"
    Friend Const enuDeleteData_GUID As String = "87DA783B-D98B-4815-BA02-89A456A39A41"
    Friend Const enuImportType_GUID As String = "3B312CAB-D6FB-40B1-9FE7-0597101E6C5A"
    Friend Const enuSignalAlertDirection_GUID As String = "F62864F8-824D-4D56-97A0-E28F1EA97FF3"
    ''' <summary>
    ''' The spelling TypePatterinfo_GUID is the declared name, and references must use it. Declaring
    ''' TypePatternInfo_GUID as well would create a separate constant, which then needs its own
    ''' distinct value.
    ''' </summary>
    Friend Const TypePatterinfo_GUID As String = "462BC374-9D42-4FE4-95B5-1171D42C4849"
    Friend Const TypeCCSymbol_GUID As String = "1FF1F90E-9BD9-402F-87EA-60D28A90195A"

    ' // moved
    Friend Const enuPitchforkProp_GUID As String = "2FDFAD31-44DE-45EF-B017-53B878DF03F7"

    ' // moved
    Friend Const enuOutRangeProp_GUID As String = "3A13A258-0CA6-422F-B8D9-772F88FF2FC2"
    ''' <summary>
    ''' TypeOptionCurvesInfo_GUID and TypeThrottleTrade_GUID are structure ids placed among enum
    ''' ids. Placement has no effect.
    ''' </summary>
    Friend Const TypeOptionCurvesInfo_GUID As String = "1232D2F4-6DAD-43BD-81C4-0867EFB333E6"
    Friend Const TypeThrottleTrade_GUID As String = "E8CF1F43-DAA7-4491-9DBD-6E6F0F79B48D"

    ' // moved
    Friend Const enuFLColumnClass_GUID As String = "8DAE5CD1-1874-4FDD-91B2-D1F26F5A2366"
    ''' <summary>
    ''' The enum ids from here to enuTimeframeMethod_GUID are declared one per line.
    ''' enuHigherTimeframesMethod_GUID and enuTimeframeMethod_GUID are separate values.
    ''' </summary>
    Friend Const enuHigherTimeframesMethod_GUID As String = "2FB2184D-4A5F-41AA-88D5-92C818DBCDBC"
    Friend Const enuTradingSession_GUID As String = "1A3D6993-D626-429B-9026-3504B99EB4D8"
    Friend Const enuOptionType_GUID As String = "AF13EE11-8F65-4BC6-B648-3FE0BDA9BAB3"
    Friend Const enuModelingDataUpdate_GUID As String = "97490431-E932-4C34-8C0D-5CA41D4A86E3"
    Friend Const enuNTBCalcPrice_GUID As String = "A0A8B9E6-457D-49E8-ADE3-FACC6E0BCD02"
    Friend Const enuSeasonalityPeriodicity_GUID As String = "1921562B-17F6-484F-B1A1-2C7FFE3BA034"
    Friend Const enuSeasonalityFloatingPeriod_GUID As String = "1C301184-ABB9-4EE4-B2FF-72B3A93F31DE"
    Friend Const enuEventPriority_GUID As String = "869CB805-AE09-4BCF-B2DE-BADFADBA1E17"
    ''' <summary>
    ''' enuSectorPlacement_GUID, enuFundamentalHistoricalField_GUID and enuOmniScanListType_GUID
    ''' each carry their own value.
    ''' </summary>
    Friend Const enuSectorPlacement_GUID As String = "93C6B4D9-6B77-4868-9383-71A97F8F0353"
    Friend Const enuFundamentalHistoricalField_GUID As String = "8F41F511-2C3D-488A-9F32-A4CB7AE2E906"
    Friend Const enuOmniScanListType_GUID As String = "FE8DB80B-28C5-497A-90FD-F9AF1FA7C8E4"
    ''' <summary>
    ''' enuTestPeriod_GUID and enuTestPeriodType_GUID, above, are two different constants and two
    ''' different ids.
    ''' </summary>
    Friend Const enuTestPeriod_GUID As String = "6412F384-CC7A-4C2C-9572-D68ACE825A08"
    Friend Const enuTimeframeMethod_GUID As String = "80DE0DA2-CD16-4F07-9413-B3D8865AD1BD"


    ''' <summary>
    ''' TypePatternSystemInfo_GUID is independent of TypePatterinfo_GUID and TypePatternResult_GUID,
    ''' above.
    ''' </summary>
    Friend Const TypePatternSystemInfo_GUID As String = "A8403BD7-DED0-45D5-BE10-A84E06FAD7A8"

    ' ' User Components
    Friend Const ctlBase_GUID As String = "EB154FFC-EF3A-43F3-8955-95CDCE0DC3F7"

    ' // user components - refactored
    Friend Const ctlNSListViewExtended_GUID As String = "BD11534F-FB4A-44F6-8FF5-9AC9D1FE57C1"
    ''' <summary>
    ''' ctlVB6UserControlBase_GUID and ctlNSListViewExtended_GUID on the line above are independent
    ''' of ctlBase_GUID. A control gets its own id and does not reuse its base's.
    ''' </summary>
    Friend Const ctlVB6UserControlBase_GUID As String = "7AF68A1D-9AEE-4C9F-9BCA-D2E36A7D454F"

    ' //  forms interfaces
    Friend Const frmMsgBoxClassID As String = "7A636DB2-33EE-492A-8946-1DED2B7539BB"
    ''' <summary>
    ''' frmMsgBoxInterfaceID follows frmMsgBoxClassID on the line above. With frmMsgBoxEventID on
    ''' the next line, the three form the class, interface and events id set that ComClassAttribute
    ''' takes as three separate strings, and all three must differ.
    ''' </summary>
    Friend Const frmMsgBoxInterfaceID As String = "787FF552-9F56-409A-820C-661106CCC619"
    ''' <summary>
    ''' An events id is a third identity alongside the class and interface ids. Reusing either of
    ''' the other two values here would make the events interface indistinguishable from them.
    ''' </summary>
    Friend Const frmMsgBoxEventID As String = "6DC7B602-9714-4DE0-9597-830E5D56C59A"

End Module
