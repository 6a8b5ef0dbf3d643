' Holds the fixed GUID strings that identify this assembly's type library and its COM-facing
' classes, interfaces, enums, structures and user controls, one Friend Const per identity, each
' with a trailing comment naming the type it is meant for. Nothing here runs; other code in the
' same assembly reads the values by name. Because they are Const, they can be passed as attribute
' arguments, which must be compile-time constants. Each value is a string in the hyphenated
' 8-4-4-4-12 form without braces, which Guid parsing accepts.
Imports VB = Microsoft.VisualBasic

Module modGUIDs

    '~~> Class specific GUIDs
    Friend Const ASSEMBLY_GUID                   As String = "B24F30EF-FFAE-482A-8F98-6D27AAF9E621" '<assembly>.tlb
    ''' <summary>
    ''' This constant and the next form a pair. A COM-visible class needs one GUID as its class
    ''' identifier and a different one for its class interface, so these two values must stay
    ''' distinct from each other.
    ''' </summary>
    Friend Const CBaseLibClassId                 As String = "46DA143A-5853-4C46-A391-750D2B6E12F8" '<assembly>.clsBaseLib
    ''' <summary>
    ''' The leading underscore in the trailing comment matches the name COM interop gives a class's
    ''' default class interface: an underscore plus the class name. That is why this value belongs
    ''' to the interface and the one above to the class itself.
    ''' </summary>
    Friend Const CBaseLibInterfaceId             As String = "C5C2D8B7-850D-4838-97F1-84DC0A6F44E1" '<assembly>._clsBaseLib


    '~~> Interface specific GUIDs
    Friend Const INSVotingSignalsGUID            As String = "4D928267-325D-4EF6-952D-6241511D512A" '<assembly>.NSVotingSignals
    ''' <summary>
    ''' Each constant from here identifies an interface. Under COM rules, once an interface layout
    ''' has been published under an identifier, that identifier must not be reused for a changed
    ''' layout. A changed interface therefore gets a new constant instead of an edited value.
    ''' </summary>
    Friend Const INSVoteLineGUID                 As String = "BF20A305-115A-41D4-B007-FAFF1E8701B1" '<assembly>.NSVoteLine
    ''' <summary>
    ''' Being Const, each string is copied by the compiler into every place that reads it. With
    ''' Friend scope, all of those places are inside this assembly, so rebuilding the assembly is
    ''' enough for a changed value to reach them.
    ''' </summary>
    Friend Const INSIndicatorGUID                As String = "F96E193E-EF1B-4424-9A4F-8AB4B55837E8" '<assembly>.NSIndicator
    ''' <summary>
    ''' The values are plain strings, not Guid objects. Comparing one with a Guid means converting
    ''' first, for example with New Guid(value) or Guid.Parse, both of which accept this hyphenated
    ''' form.
    ''' </summary>
    Friend Const INSStopInfoGUID                 As String = "62C9C6F1-1996-450A-9A5B-557F6815AAB4" '<assembly>.NSStopInfo
    Friend Const INSStrategyBlockGUID            As String = "1AB66C24-C13E-4092-83E2-6DFBB9E548AD" '<assembly>.NSStrategyBlock
    Friend Const INSMeasureGUID                  As String = "60C5241B-E1E2-481C-A6AE-A344EF2BA7AA" '<assembly>.NSMeasure
    Friend Const IOTSystemGUID                   As String = "58894612-1AE8-4884-8C45-4B6727C276EF" '<assembly>.igtsystem
    Friend Const INSStopsGUID                    As String = "FFEEAAE0-5B35-4F05-9056-1307A223612E" '<assembly>.NSstops
    Friend Const INSSDKTestingGUID               As String = "C352D270-E75D-4A0E-A2A1-32F25981B900" '<assembly>.NSSDKTesting
    Friend Const INSAnalyzeNotifyGUID            As String = "BF94B71B-F2AF-4945-9D02-CB0168BC670A" '<assembly>.NSAnalyzeNotify
    Friend Const INSDataNotifyGUID               As String = "2395D419-B955-43D6-8BD2-1BE1D3DC647C" '<assembly>.PrilaVikNotify
    Friend Const INSCalculationsGUID             As String = "DAF343B7-2AC0-4C35-806C-F8984C99C61E" '<assembly>.NSCalculations
    Friend Const INSMouseGUID                    As String = "9B4AC4EC-0FD7-4EC7-8880-6CF8FE7E01C3" '<assembly>.NSMouse
    Friend Const INSMouseCBGUID                  As String = "9B9795A2-6624-44AE-8C22-AF7147581043" '<assembly>.NSMouseCB
    Friend Const INSMouseFormGUID                As String = "F9217D13-A53F-45F5-976E-E79FF61871E5" '<assembly>.NSMouseForm
    Friend Const INSLoadSaveGUID                 As String = "C093813B-61AF-4BEB-906A-C3E5C2EBD8B3" '<assembly>.NSLoadSave
    Friend Const IOTTestingGUID                  As String = "4E371A33-7015-4E15-819D-D6F1407B4047" '<assembly>.IGOTesting
    Friend Const IOTVBAScriptNotifyGUID          As String = "F6A153A7-38EC-4AC9-ACBE-AB468C0E01CF" '<assembly>.IGOTVBAScriptNotify
    Friend Const IOTWalkForwardGUID              As String = "C4E2FAF4-22C9-491A-9B14-D77357BE2EAC" '<assembly>.IGOTWalkForward
    Friend Const INSBrokerCommGUID               As String = "D4A5153F-EDEB-42CD-868D-DBDF3E7B7505" '<assembly>.NSBrokerComm
    Friend Const IOTDPMgrGUID                    As String = "39B7ECFE-8BC5-44ED-8718-B1C2BE10DDDE" '<assembly>.iotDPMgr
    ''' <summary>
    ''' A new entry needs a freshly generated GUID. Copying an existing line and changing only the
    ''' name would give two types the same identity, and one GUID can name only one COM type.
    ''' </summary>
    Friend Const INSSymbolGUID                   As String = "00D3C7CF-CB32-4583-8979-EAD5E3D2490E" '<assembly>.NSSymbol
    Friend Const IOTCotGUID                      As String = "7E7539EE-2FF8-4BDD-8DFE-272683308300" '<assembly>.IGOTCOT
    Friend Const IOTCOTCommodityDataGUID         As String = "DE01ED41-58E2-46A9-AC15-178534C99874" '<assembly>.iotCOTCommodityData
    Friend Const IOTSeasonalityDataGUID          As String = "6D9FCD19-757C-42F7-A194-A2E3F652F70A" '<assembly>.IGotseasonalityData
    Friend Const INSDPGUID                       As String = "F11B99DF-F35B-435F-857D-4887DF8DB5DB" '<assembly>.NSDP
    Friend Const INSDisplaySettingsGUID          As String = "4A5D7943-5970-49B3-94A8-DA14E9D0780A" '<assembly>.NSDisplaySettings
    Friend Const INSPlottableGUID                As String = "F75C23A7-C151-49C9-AB1E-8580517C0AB0" '<assembly>.NSPlottable
    Friend Const INSPlottableSettingsGUID        As String = "BC57FDFF-DB38-471D-A254-1C3245D5A0C9" '<assembly>.NSPlottableSettings
    Friend Const INSINIGUID                      As String = "ECBB2873-085A-493F-BF29-20410F9932BF" '<assembly>.NSINI
    Friend Const INSIndicatorLibGUID             As String = "5981673F-D097-4044-B9D8-60761AD33BA0" '<assembly>.NSIndicatorLib
    Friend Const IOTRTDataGUID                   As String = "6E4000E9-FD6C-49D7-A9D5-7F70F972A118" '<assembly>.IGOTRTData
    Friend Const IOTDataNotifyGUID               As String = "75E53637-9C35-4CD4-AA45-F47C721BF11E" '<assembly>.IGOTDataNotify
    Friend Const IOTDataNotifyTicksGUID          As String = "E384CF29-C141-4F5A-BFD9-03C4ADE9FE5A" '<assembly>.IGOTDataTicksNotify
    ''' <summary>
    ''' This value differs from IOTDPMgrGUID and INSDPGUID above. Constants whose names share a
    ''' fragment still identify separate types and are not interchangeable.
    ''' </summary>
    Friend Const IOTDPGUID                       As String = "7B277C99-5BCD-4055-9B3F-BEDE6B7A38FA" '<assembly>.IGOTDP
    Friend Const INSTradePeriodPCGUID            As String = "59BD019E-BB41-4071-BE13-FC4B2490D6B0" '<assembly>.NSTradePeriodPC
    Friend Const IOTGraphGUID                    As String = "6736252F-1C9A-4F2C-87DB-40508E7DC0BF" '<assembly>.IGOTGraph
    Friend Const IOTGraphManagerGUID             As String = "B09A6A60-CB73-41D9-AA70-A4A3CCCF5930" '<assembly>.IGOTGraphManager
    Friend Const IOTCollectionGUID               As String = "8C4F2D2E-B8AF-4279-9742-53E3FFA1CDF2" '<assembly>.IGOTCollection
    Friend Const IOTPictureGUID                  As String = "1BC950F6-9293-41E0-9877-B3ABECAE5BA9" '<assembly>.IGOTPicture
    Friend Const IOTSystemPlotGUID               As String = "B8F97F5B-1A8A-4E4B-AC2E-D667DE025A12" '<assembly>.IGOTSystemPlot
    ''' <summary>
    ''' This Ex constant holds a value different from IOTSystemPlotGUID. The two identifiers can
    ''' therefore stand for separate interfaces at the same time, with a caller asking for either
    ''' one by its own GUID.
    ''' </summary>
    Friend Const IOTSystemPlotExGUID             As String = "346AC11B-AF4F-4803-929C-07ED766A38F4" '<assembly>.IGOTSystemPlot
    Friend Const IOTSignalsGUID                  As String = "81EACF55-2017-46DD-935B-7010723B8DDE" '<assembly>.IGOTSignals
    ''' <summary>
    ''' As with the plot pair above, this Ex value is separate from IOTSignalsGUID. Code that looks
    ''' up the signals interface by identifier must use the constant that matches the interface it
    ''' expects.
    ''' </summary>
    Friend Const IOTSignalsExGUID                As String = "8F4920CD-94B5-4262-9E8A-B5D7308C77C9" '<assembly>.IGOTSignals
    Friend Const IOTDownloadGUID                 As String = "2C1A09D4-7471-4F89-9AEC-F5D7278C4829" '<assembly>.igotdownload
    Friend Const IOTProcessGUID                  As String = "3D0A06E1-ACA2-4541-B33F-20DA899EEEB2" '<assembly>.igotprocess
    Friend Const IOTProcessStatusGUID            As String = "64211E0D-1DA1-4FCF-9ADE-21027705B57D" '<assembly>.igotprocessstatus
    ''' <summary>
    ''' A separate value from IOTProcessGUID. A later interface generation takes its own identifier
    ''' instead of reusing the earlier one, so both generations can be implemented and requested
    ''' side by side.
    ''' </summary>
    Friend Const IOTProcessV2GUID                As String = "04BD6700-77EC-47E3-A0BB-8996464434D2" '<assembly>.IGOTProcessV2
    Friend Const IOTRealTimeV2GUID               As String = "3E2F25F0-FEDB-437B-9953-9E6F4381349C" '<assembly>.IGOTRealTimeV2
    Friend Const IOTRealTimeClientGUID           As String = "41CE0620-8910-4F79-A872-9B19922D0B72" '<assembly>.IGOTRealTimeClient
    Friend Const INSTimeZoneMgrGUID              As String = "E9B274C9-67ED-49D9-B564-DC0C8D6D1E48" '<assembly>.NSTimeZoneMgr
    Friend Const INSTimeZoneGUID                 As String = "89F38524-B5FF-4069-8756-E88200A25C40" '<assembly>.NSTimeZone
    Friend Const INSChartGUID                    As String = "0851F588-56A8-4C64-9663-8591EF698F01" '<assembly>.NSChart
    Friend Const INSChartMenuEventsGUID          As String = "677CD2DD-0065-48C9-87B9-4A6D2DC73F9A" '<assembly>.NSChartMenuEvents
    Friend Const enuChartRightClickGUID          As String = "BE1040E8-A8F9-43BD-B818-F95EF16C3329" '<assembly>.enuChartRightClick
    ''' <summary>
    ''' From here on, names end in _GUID rather than GUID. The suffix is only part of each
    ''' constant's name, and callers refer to each by its exact spelling, so renaming a constant
    ''' means changing every use in the assembly.
    ''' </summary>
    Friend Const IAccount_GUID                   As String = "A1D6B0DE-730B-4EAA-95F0-624FB1C2708B" '<assembly>.Account
    Friend Const IAccountCollection_GUID         As String = "B58F0466-1983-4CAA-B7EA-A52C8E2E9B4F" '<assembly>.AccountCollection
    Friend Const IAccountEventsNotify_GUID       As String = "84164487-7F6D-430B-883F-C38AEAC2EA57" '<assembly>.AccountEventsNotify
    Friend Const IAlert_GUID                     As String = "B8539339-C893-4C8D-979B-61F1B3F8331F" '<assembly>.Alert
    Friend Const IAlertManager_GUID              As String = "9DA4E5E8-DA57-40C3-97A3-DBCE044472B5" '<assembly>.AlertManager
    Friend Const IAlertNotify_GUID               As String = "99A4E33C-5CB6-46CD-837A-A9E3E2FF8071" '<assembly>.AlertNotify
    Friend Const IFulcrumNotify_GUID             As String = "BF96C5C3-3F2F-496A-89F3-BAF98AB354F1" '<assembly>.FulcrumNotify
    Friend Const IAnalyze_GUID                   As String = "D328F673-C5F0-4C5C-B569-1BAF570DD0BC" '<assembly>.Analyze
    Friend Const IAnalyzeManager_GUID            As String = "BD36F9E7-E46F-4605-9187-BDE75C0E1EB7" '<assembly>.AnalyzeManager
    Friend Const IBrokerClient_GUID              As String = "8CB8B560-45CC-4F48-8EE4-D846024F7442" '<assembly>.BrokerClient
    Friend Const IBrokerClientCollection_GUID    As String = "E920F31A-ACA2-4494-809D-E3B87A5CE18B" '<assembly>.BrokerClientCollection
    Friend Const IBrokerEventsNotify_GUID        As String = "88E9ED18-95AF-4DA6-BCB9-FC4A12F21276" '<assembly>.BrokerEventsNotify
    Friend Const IBrokerManager_GUID             As String = "A69AE17F-B99E-4A6B-AFAA-1DAEB245E325" '<assembly>.BrokerManager
    Friend Const ITelvoDexager_GUID               As String = "FCB764BE-F103-4C8E-B5E7-8A01428B97F6" '<assembly>.TelvoDexager
    Friend Const IGameControl_GUID               As String = "81396B30-864E-4797-93B9-FD45E0C37B75" '<assembly>.GameControl
    Friend Const ILabControl_GUID                As String = "DD93A63D-BDF5-4574-8CD9-18E42B80FEFF" '<assembly>.LabControl
    Friend Const INSBrokerage_GUID               As String = "E9A14F40-CA1E-4792-A0C6-F278E7EA87E1" '<assembly>.NSBrokerage
    Friend Const INSCollection_GUID              As String = "F90785A8-A92C-461A-B3A0-E4A46A8EC772" '<assembly>.NSCollection
    Friend Const INSGenericCallback_GUID         As String = "25D5AE84-7834-45E3-AE2A-57A1818211BF" '<assembly>.NSGenericCallback
    Friend Const IOrder_GUID                     As String = "501C0B4F-7FDE-4C8D-95E5-EA0177919FB1" '<assembly>.Order
    Friend Const IOrderNotification_GUID         As String = "5D6AE419-9E1E-4A66-BA17-37D698FE924B" '<assembly>.OrderNotification
    Friend Const IOrderNotificationCollection_GUID As String = "9BFC1BDD-534E-42AB-B87C-DE5E81088A9E" '<assembly>.OrderNotificationCollection
    Friend Const IOrderSupport_GUID              As String = "DF875E4B-1301-4AE8-B452-D5F00F134F25" '<assembly>.OrderSupport
    Friend Const IOrderCollection_GUID           As String = "1DD56D93-EC96-40FF-9DFC-F56A86FCEDE7" '<assembly>.OrderCollection
    Friend Const IOrderEventsNotify_GUID         As String = "8B3096A2-B111-4387-9A85-4B72B48E8502" '<assembly>.OrderEventsNotify
    Friend Const IOrderHistoryList_GUID          As String = "376511EF-3F99-40C6-AC8D-29234940D38F" '<assembly>.OrderHistoryList
    Friend Const IOTAnalyzeNotify_GUID           As String = "9475288B-975C-449E-8F28-3CDA4593F952" '<assembly>.IGOTAnalyzeNotify
    Friend Const IOTGraphNotify_GUID             As String = "A841ED10-067D-46AE-B0A7-98EF373DDC82" '<assembly>.IGOTGraphNotify
    Friend Const IOTLanbeTro_GUID             As String = "4CFA873E-073D-4B5A-A6DA-AE1F00319AF5" '<assembly>.IGOTLanbeTro
    Friend Const IOTUIDataServer_GUID            As String = "ACB9C313-858E-470C-9B3F-C4725AF9157A" '<assembly>.IGOTUIDataServer
    Friend Const IOTUtility_GUID                 As String = "6731F2AC-48BF-4FC9-8081-7173A600F3F3" '<assembly>.IGOTUtility
    ''' <summary>
    ''' Names longer than the alignment column push the As clause to the right. Spacing has no
    ''' effect on the value, only on how the line lines up.
    ''' </summary>
    Friend Const IOrderNotificationEventsNotify_GUID As String = "B1C84441-AD74-4B51-94AD-DBFDD9FA26B0" '<assembly>.OrderNotificationEventsNotify
    Friend Const IPosition_GUID                  As String = "3DEAE3D2-38F6-4AB3-B51C-0CD76CD0DF5F" '<assembly>.Position
    Friend Const IPositionManager_GUID           As String = "49AB81E4-B35E-4F22-A993-8A10A2D93699" '<assembly>.PositionManager
    Friend Const IPositionCollection_GUID        As String = "67DCA3BC-B993-4DB2-AF35-089443F05BD9" '<assembly>.PositionCollection
    Friend Const IPositionHistCollection_GUID    As String = "70BCC678-8AA8-4345-BFE3-C5F5605DF8E6" '<assembly>.PositionHistCollection
    Friend Const IPositionEventsNotify_GUID      As String = "75322A66-EC50-402B-8C9D-37F9147661EA" '<assembly>.PositionEventsNotify
    Friend Const IQuoteEventsNotify_GUID         As String = "4ACEF855-57F4-4FA2-BF26-F8577293B06E" '<assembly>.QuoteEventsNotify
    Friend Const IQuoteManager_GUID              As String = "148F26D1-AF42-45EC-90F6-70F94A52D4AE" '<assembly>.QuoteManager
    Friend Const IRoute_GUID                     As String = "1164088C-47D1-4A68-B1CC-3C43AB715B81" '<assembly>.Route
    Friend Const IRouteCollection_GUID           As String = "CBE55BCE-94F7-43BC-8CF9-94CBFE577C5F" '<assembly>.RouteCollection
    Friend Const IRTManagerEvents_GUID           As String = "F478E684-4B85-482C-AF56-316E8812071D" '<assembly>.RTManagerEvents
    Friend Const IFulcrum_GUID                   As String = "3FB41A7E-CC39-4F30-9F65-FC82C2685D70" '<assembly>.Fulcrum
    Friend Const IFulcrumManager_GUID            As String = "335AFD52-0667-4FAD-8C9A-74446F336BF1" '<assembly>.FulcrumManager
    Friend Const IMoneyZoneModuleBase_GUID       As String = "F6A0ED5B-1E5A-4BD9-A26E-6D1B414E4D80" '<assembly>.MoneyZoneModuleBase
    Friend Const ISeasonalityModuleBase_GUID     As String = "955A1997-2DDA-4474-B2FB-BFB37DDFAD1D" '<assembly>.SeasonalityModuleBase
    Friend Const ITradeCondition_GUID            As String = "9195760F-018F-4660-B168-01AF305A25C1" '<assembly>.TradeCondition
    Friend Const ITradePlan_GUID                 As String = "84BD4EA7-8935-45F1-A2CD-D1A527D267D9" '<assembly>.TradePlan
    Friend Const ITradePlanTemplate_GUID         As String = "3A9FDB73-DCC2-4631-985E-DEA0489EC4CA" '<assembly>.TradePlanTemplate
    Friend Const ITradePlanManager_GUID          As String = "5C3E9731-3AEB-4E5B-943A-F0FFB88C1946" '<assembly>.TradePlanManager
    Friend Const enuInvestmentMethod_GUID        As String = "7CCB7847-1D3F-4F91-AC3C-EDC21F47E75A" '<assembly>.enuInvestmentMethod
    Friend Const ITradePlanOrder_GUID            As String = "D4ABFD33-928E-40EF-92F4-461718F07A0A" '<assembly>.TradePlanOrder
    Friend Const ITradePlanState_GUID            As String = "D310232B-9632-4E7E-B8BB-33F1F197DCAE" '<assembly>.TradePlanState
    Friend Const ITradeStep_GUID                 As String = "C736A1EF-A156-4AA0-81D9-1C6A08C26A05" '<assembly>.TradeStep
    Friend Const ITradePlanEventsNotify_GUID     As String = "0F02C929-7064-450B-8DC9-8DC288CA77D7" '<assembly>.TradePlanEventsNotify
    Friend Const IWindowInfo_GUID                As String = "507C4274-C082-4675-853D-23860AA9C658" '<assembly>.WindowInfo
    Friend Const IDataStoreResult_GUID           As String = "3D8AAAAD-5DBC-4BFA-AF9A-1F6B64115770" '<assembly>.DataStoreResult
    Friend Const IProfitData_GUID                As String = "A929E3BA-01AB-4419-9968-08E6AE517331" '<assembly>.ProfitData
    Friend Const ICommandProcessor_GUID          As String = "AC78E3E9-D14A-4490-B72A-9F5985E42A5A" '<assembly>.CommandProcessor
    Friend Const IOTListBoxOwnerDrawn_GUID       As String = "BB0E474B-4E61-4220-8D1D-1F12060AA44A" '<assembly>.IGOTListBoxOwnerDrawn
    Friend Const IWorld_GUID                     As String = "A9F7A4A2-5864-4329-9343-BCCF83451815" '<assembly>.World
    Friend Const ILanraFen_GUID                 As String = "9A1A1B82-784B-4576-B404-A6A235D84A0D" '<assembly>.LanraFen
    Friend Const IDataServer_GUID                As String = "E2FDDB45-FEC9-4D20-B39A-523BEB90D587" '<assembly>.DataServer
    Friend Const IEasySetupManager_GUID          As String = "BC984C71-2B2C-462F-99E9-014D4F42414F" '<assembly>.EasySetupManager
    Friend Const IEasySetup_GUID                 As String = "B47403DF-65D3-47E1-925C-8D06DF22D2B3" '<assembly>.EasySetup
    Friend Const IEasySetupColumn_GUID           As String = "B48293D1-BBB8-4AAB-85A3-F9D2FED49AE0" '<assembly>.EasySetupColumn
    Friend Const IOptionContract_GUID            As String = "ACC97341-62E0-4B0C-9828-141789688EF0" '<assembly>.OptionContract
    Friend Const IOptionable_GUID                As String = "A0573278-55BF-43A3-B6F0-00B2CBF8F98F" '<assembly>.Optionable
    Friend Const IOptionsManager_GUID            As String = "D11A71E1-1CA2-4740-B483-F0F353605A72" '<assembly>.OptionsManager
    Friend Const IOptionFinderSettings_GUID      As String = "4CA33580-0BFD-4170-A80D-79AEA67C7BBB" '<assembly>.OptionFinderSettings
    Friend Const IOptionSearchSettings_GUID      As String = "0B37449D-C72C-4A50-ACFA-765F048B05B4" '<assembly>.OptionSearchSettings
    Friend Const IOptionSearchEquivalency_GUID   As String = "D5917595-716F-4169-9D3B-EB988561785A" '<assembly>.OptionSearchEquivalency
    Friend Const IOptionSearchDistance_GUID      As String = "A7D38651-3807-43F4-8AD1-3406222EBC80" '<assembly>.OptionSearchDistance
    Friend Const IOmniDataDownload_GUID          As String = "9F6A029C-1FB1-4331-BF47-A30D0363D631" '<assembly>.OmniDataDownload
    Friend Const IOmniDataBatchDownload_GUID     As String = "584124B5-31DD-4FAD-AC81-0E09014316B8" '<assembly>.OmniDataBatchDownload
    Friend Const IPairTraderModuleBase_GUID      As String = "A97B35FC-9724-4386-B400-1D5FC4AF2921" '<assembly>.PairTraderModuleBase
    Friend Const IPeriod_GUID                    As String = "81DECC18-8D9E-4337-8590-723F3A9C62CE" '<assembly>.Period
    ''' <summary>
    ''' This is a second class and class-interface pair, kept by the same rule as CBaseLibClassId
    ''' and CBaseLibInterfaceId: the class value and the value for its underscore-named class
    ''' interface must differ.
    ''' </summary>
    Friend Const CSFDataClassID                  As String = "27A2DF08-2954-43BC-9993-6D62828743F0" '<assembly>.clsDataSF
    Friend Const CSFDataInterfaceID              As String = "ADCD9BAA-2AA5-4436-8645-38B537B6F5EB" '<assembly>._clsDataSF

    '~~> enum specific GUIDs
    Friend Const enuAccountValues_GUID           As String = "7EEB5AD9-220F-4104-93CD-D050EFC6AAF8" '<assembly>.enuAccountValues
    ''' <summary>
    ''' The enum identifiers give exported enums a fixed identity in the type library. The Guid
    ''' attribute may be placed on an enum, and without an explicit value the export tool assigns
    ''' one itself, so fixing the value here keeps the enum's identity stable across builds.
    ''' </summary>
    Friend Const enuBarPos_GUID                  As String = "93F1BC4D-5FC5-46F5-8528-B15417281CD5" '<assembly>.enuBarPos
    Friend Const enuBrokerService_GUID           As String = "AD5BDD65-0767-497F-A88D-D60493F1CB30" '<assembly>.enuBrokerService
    Friend Const enuBasketType_GUID              As String = "CED96DE3-C312-4A20-B179-CE6BCC354491" '<assembly>.enuBasketType
    Friend Const enuBoxStyle_GUID                As String = "DA4CCED8-1A43-40E9-9772-40AB55E7C805" '<assembly>.enuBoxStyle
    Friend Const enuCalculationMethod_GUID       As String = "4163E6EE-DC33-446B-9B1E-79E745D2BB77" '<assembly>.enuCalculationMethod
    Friend Const enuBrokerHistory_GUID           As String = "08907DD7-CBEE-4379-BA28-C773C346613C" '<assembly>.enuBrokerHistory
    Friend Const enuCalculationType_GUID         As String = "5701F768-27B1-4133-9204-B354F0301EEE" '<assembly>.enuCalculationType
    Friend Const enuChartColorScheme_GUID        As String = "ACCF5BFD-78DF-485C-ACEE-D96E13D50225" '<assembly>.enuChartColorScheme
    Friend Const enuChartField_GUID              As String = "79D7BD43-0D87-4211-90DD-DB0E1747AF4C" '<assembly>.enuChartField
    Friend Const enuDataChangedType_GUID         As String = "D8DF55BC-2172-4C58-8832-550EF1146EA7" '<assembly>.enuDataChangedType
    Friend Const enuDPCalculationType_GUID       As String = "113A13DD-192A-4104-A425-AA6B75336328" '<assembly>.enuDPCalculationType
    Friend Const enuErrorCode_GUID               As String = "5A82FCF6-4467-4CDB-BBAF-E9F843008AA3" '<assembly>.enuErrorCode
    Friend Const enuFieldType_GUID               As String = "5D1344E4-0C25-40DC-B8D1-34F7FB71810B" '<assembly>.enuFieldType
    Friend Const enuGraphProp_GUID               As String = "DC710D99-BE0C-4B9C-BA91-62E6FBAA4273" '<assembly>.enuGraphProp
    Friend Const enuGraphType_GUID               As String = "1AE71627-2FF6-4FD1-A1F8-CC28316022B7" '<assembly>.enuGraphType
    Friend Const enuAITrain_GUID                 As String = "3CAB2684-00BB-4BE8-8FF3-AC44C4D12A07" '<assembly>.enuAITrain
    Friend Const enuChartType_GUID               As String = "A0079815-6F94-4FA8-AA1E-A5F7D01F6841" '<assembly>.enuChartType
    Friend Const enuTargetMethod_GUID            As String = "94198565-FA4C-4AF2-AFAA-4433D62D2D38" '<assembly>.enuTargetMethod
    Friend Const enuTargetMode_GUID              As String = "14A429E8-358E-4CE6-A541-ACC62CEFDC15" '<assembly>.enuTargetMode
    Friend Const enuDirection_GUID               As String = "7F95A2C3-0652-421C-A41D-630312B0DF2F" '<assembly>.enuDirection
    Friend Const enuDPConfirmation_GUID          As String = "18BC1FC4-2A7F-434B-A594-C49F59AA3B31" '<assembly>.enuDPConfirmation
    Friend Const enuField_GUID                   As String = "1BAF2594-D06D-4093-8C09-A543BF47E279" '<assembly>.enuField
    Friend Const enuFillStyle_GUID               As String = "A37091EC-6AEF-4754-ACAD-514B5B103671" '<assembly>.enuFillStyle
    Friend Const enuKeyMasks_GUID                As String = "6D48396A-4B52-4715-A8EE-C576D2CD8821" '<assembly>.enuKeyMasks
    Friend Const enuLineStyle_GUID               As String = "C75658F8-9EF2-487B-9B1E-FC69C9527B74" '<assembly>.enuLineStyle
    Friend Const enuLockType_GUID                As String = "1D9F27B0-FD7E-4371-9381-C68AC4FD7B1F" '<assembly>.enuLockType
    Friend Const enuIndicatorType_GUID           As String = "6C957E0A-CB9D-4FB8-A982-05890F08FB43" '<assembly>.enuIndicatorType
    Friend Const enuLineFlags_GUID               As String = "D669B266-04C1-42E6-81DA-8D3719443F66" '<assembly>.enuLineFlags
    Friend Const enumAcceptableSignals_GUID      As String = "D6EA6DDE-04B3-4528-8BF1-5A3FA51F1A23" '<assembly>.enumAcceptableSignals
    Friend Const enumCalculationArrayType_GUID   As String = "49071509-AE3C-4E50-A267-8DC44385EDE9" '<assembly>.enumCalculationArrayType
    Friend Const enumNotifyPriority_GUID         As String = "96A72E84-7A33-43A6-BA6B-50ECEFE8F96C" '<assembly>.enumNotifyPriority
    Friend Const enuMode_GUID                    As String = "09CC2124-7BA6-4960-8004-4D4A94B7F13E" '<assembly>.enuMode
    Friend Const enuMouseButtons_GUID            As String = "504C3796-5896-4F8F-BA6B-CD9832A61A27" '<assembly>.enuMouseButtons
    Friend Const enumShutdownMethod_GUID         As String = "0734BA3E-24A9-4D5A-95C0-2A6F929C36AE" '<assembly>.enumShutdownMethod
    Friend Const enuNeuralNetworkPass_GUID       As String = "601EB69C-EA56-4C33-AC23-97F1AFDA416A" '<assembly>.enuNeuralNetworkPass
    Friend Const enuAnalyzedStrategies_GUID      As String = "EA068CED-9FC8-462C-B240-D172FF43B65B" '<assembly>.enuAnalyzedStrategies
    Friend Const enuOrderModification_GUID       As String = "FAD25F5F-2304-41D0-B4A5-6111388DFC2B" '<assembly>.enuOrderModification
    Friend Const enuOrderTransactions_GUID       As String = "B6F7952C-A150-429C-A7AE-5CD99A179ED3" '<assembly>.enuOrderTransactions
    Friend Const enuMousePointers_GUID           As String = "922BFAB2-0A16-4AFE-AAC9-9A896C3A00A7" '<assembly>.enuMousePointers
    Friend Const enumVBAScriptType_GUID          As String = "A46571E4-D137-4DB5-957E-A33CFEE4CE03" '<assembly>.enumVBAScriptType
    Friend Const enuNSTimeZone_GUID              As String = "AEFAD20B-F818-4A64-B9C6-295D9F32D7F4" '<assembly>.enuNSTimeZone
    Friend Const enuParamType_GUID               As String = "0D96AC01-B5E7-46CE-B7E1-0C85AE4F1E32" '<assembly>.enuParamType
    Friend Const enuPatternPower_GUID            As String = "9CFD25DE-D374-44B4-8CE1-5A830656A509" '<assembly>.enuPatternPower
    Friend Const enuPCDChartZone_GUID            As String = "6A587CDA-871C-4BD9-89D0-761938E172D3" '<assembly>.enuPCDChartZone
    Friend Const enuPCDGraphMode_GUID            As String = "22F634A6-5ED1-482B-91E6-57EC30BB95F8" '<assembly>.enuPCDGraphMode
    ''' <summary>
    ''' Enum identifiers are kept separate from interface identifiers even when names overlap. A
    ''' GUID value from one section must not be reused in another.
    ''' </summary>
    Friend Const enuPeriodicity_GUID             As String = "A5A4A075-4BE4-4122-99B7-63B0408B7169" '<assembly>.enuPeriodicity
    Friend Const enuPlotScale_GUID               As String = "F9294F30-CF2C-48C9-A7F6-887C1409F539" '<assembly>.enuPlotScale
    Friend Const enuPriceScalePosition_GUID      As String = "AB9631B3-A552-4493-96C8-CC84573043A5" '<assembly>.enuPriceScalePosition
    Friend Const enuPriority_GUID                As String = "8DAB4F8A-2713-4AD4-BDFD-CB17A4B14FBB" '<assembly>.enuPriority
    Friend Const enuReportTypes_GUID             As String = "16B119FA-4F54-4942-A067-C1F562145D8E" '<assembly>.enuReportTypes
    Friend Const enuPlaceOrderResult_GUID        As String = "E31A2821-724B-42EA-BB41-748AC63A1C58" '<assembly>.enuPlaceOrderResult
    Friend Const enuPCDDrawMode_GUID             As String = "7C2AE607-C1F3-4587-AEDC-2A4F5E755116" '<assembly>.enuPCDDrawMode
    Friend Const enuPlotType_GUID                As String = "40A70E6B-AA4A-4E52-881D-26A42BB2B91A" '<assembly>.enuPlotType
    Friend Const enuRecalcChart_GUID             As String = "7BB23D2B-5EC6-4867-BC41-A3AA81F82B46" '<assembly>.enuRecalcChart
    Friend Const enuRTStatistic_GUID             As String = "DC663151-D6EA-4B47-A7B5-C8BFE007E182" '<assembly>.enuRTStatistic
    Friend Const enuService_GUID                 As String = "F55D9EDF-1C1A-487F-9CA1-D1A369AB9916" '<assembly>.enuService
    Friend Const enuSignalSign_GUID              As String = "D88B64A9-8379-4809-AB16-DFE7DF45D23A" '<assembly>.enuSignalSign
    Friend Const enuSymbolClass_GUID             As String = "AD415ABB-376D-48A9-8207-D402565660A6" '<assembly>.enuSymbolClass
    Friend Const enuSystemClass_GUID             As String = "0453C99F-24B4-4162-9ECA-5EF6668483EB" '<assembly>.enuSystemClass
    Friend Const enuTerm_GUID                    As String = "E77F50E6-9752-45E2-92BC-3C296EF94BB6" '<assembly>.enuTerm
    Friend Const enuSystemSignalsMethod_GUID     As String = "AB24D6D8-EF0F-482E-9181-442E5FC99848" '<assembly>.enuSystemSignalsMethod
    Friend Const enuTextAlign_GUID               As String = "381D3717-9DE5-4975-B00E-674E3F36C9BB" '<assembly>.enuTextAlign
    Friend Const enuTrackType_GUID               As String = "6BDF880C-5957-434A-84FC-D58B2CACE8BF" '<assembly>.enuTrackType
    Friend Const enuVotingStrategy_GUID          As String = "E55510E6-66A9-4D63-9E23-BEFC6523078B" '<assembly>.enuVotingStrategy
    Friend Const enuZOrder_GUID                  As String = "FF15F411-E83E-4A8D-9594-DEA72AA2EE54" '<assembly>.enuZOrder
    Friend Const enuOrderTimeFrame_GUID          As String = "3934CA97-80DF-47F5-BCE8-CC6B7250B4B5" '<assembly>.enuOrderTimeFrame
    Friend Const enuPatternDirection_GUID        As String = "BAF5A025-8CC6-40F7-B0C0-F43BD8FE35D4" '<assembly>.enuPatternDirection
    Friend Const enuPatternType_GUID             As String = "8C370C69-CFE9-4F4B-B7DB-5FB095391F5B" '<assembly>.enuPatternType
    Friend Const enuPCDPalette_GUID              As String = "E39407B0-4A2F-4A00-BFFF-E400BB3201E7" '<assembly>.enuPCDPalette
    Friend Const enuPriceUnit_GUID               As String = "BD49BA7C-EE99-4D6D-B3E6-AB66D4FEDB4E" '<assembly>.enuPriceUnit
    Friend Const enuMoneyZoneUnit_GUID           As String = "9244176A-CB69-48D5-80A5-70ECFC8A3D8F" '<assembly>.enuMoneyZoneUnit
    Friend Const enuMoneyZoneHistorical_GUID     As String = "2ABF3EF4-F69F-41C5-9868-3EA482058378" '<assembly>.enuMoneyZoneHistorical
    Friend Const enuRTStartup_GUID               As String = "0CEB9279-8261-4380-8B9E-BB81F31B4888" '<assembly>.enuRTStartup
    Friend Const enuSignals_GUID                 As String = "A6179771-766E-4316-B789-352059061B14" '<assembly>.enuSignals
    Friend Const enuSymbolType_GUID              As String = "674BBB39-C9D4-433C-9BD4-8133A24D7945" '<assembly>.enuSymbolType
    Friend Const enuSystemPlotType_GUID          As String = "98F98AC7-B236-44F7-BAF8-BF4FFA0C5B75" '<assembly>.enuSystemPlotType
    Friend Const enuTextFormat_GUID              As String = "86EB919C-BB42-4FCB-890D-4241490D2135" '<assembly>.enuTextFormat
    Friend Const enuVBACompileProject_GUID       As String = "B334FEC8-9BA4-4FEE-88E2-B86B80727369" '<assembly>.enuVBACompileProject
    Friend Const ScrollDirection_GUID            As String = "CDC77EFF-CFBA-4BD3-8672-FA3C16ADFB89" '<assembly>.ScrollDirection
    Friend Const enuRTStatusCode_GUID            As String = "9F81F524-F765-4BE8-8C6C-BF0F3CF41F88" '<assembly>.enuRTStatusCode
    Friend Const enuStops_GUID                   As String = "2904E0DE-8F58-44CC-A9F2-012483446C7A" '<assembly>.enuStops
    Friend Const enuSystemPalette_GUID           As String = "9BB76D46-22DC-4BB5-8FEF-B774332A8508" '<assembly>.enuSystemPalette
    Friend Const enuTestPeriodType_GUID          As String = "3E542E60-0E30-4B30-8578-224504E3050A" '<assembly>.enuTestPeriodType
    Friend Const enuUnitType_GUID                As String = "531CD823-4328-4773-B8F1-04EEDD6AB3A0" '<assembly>.enuUnitType
    Friend Const GivenProperty_GUID              As String = "E8EDB2F0-8116-4CD4-A50D-C04F76035CC3" '<assembly>.GivenProperty
    Friend Const enuGlobalCurrencyIndicator_GUID As String = "8838D650-ED3E-4582-8A35-8A9E9FB7B344" '<assembly>.enuGlobalCurrencyIndicator
    Friend Const enuAccountType_GUID             As String = "1F15465D-DA5B-4269-B231-C2E6931D04E5" '<assembly>.enuAccountType
    Friend Const enuAlertStatus_GUID             As String = "8B88C84C-4BF3-4C72-97CF-B80F19211447" '<assembly>.enuAlertStatus
    Friend Const enuAlertType_GUID               As String = "371C168C-CD88-460E-8695-54194AB8EA9E" '<assembly>.enuAlertType
    Friend Const enuAnalysisChangedType_GUID     As String = "38B81F46-5DEC-4845-9D05-677E1302ADD8" '<assembly>.enuAnalysisChangedType
    Friend Const enuCheckState_GUID              As String = "5FCB6A7B-8798-48C8-B2DD-8F9A04884007" '<assembly>.enuCheckState
    Friend Const enuCommissionReference_GUID     As String = "AE11E73F-3C83-4B33-993C-DFD4EBEC839F" '<assembly>.enuCommissionReference
    Friend Const enuBadTicksFilter_GUID          As String = "57C0B2FA-6328-4F5C-B83A-E97006834E1E" '<assembly>.enuBadTicksFilter
    Friend Const enuTemplateTarget_GUID          As String = "89141B7F-E748-49E6-B0AF-6A7A5B2C092E" '<assembly>.enuTemplateTarget
    Friend Const enuOptionsClass_GUID            As String = "264E4111-965D-4A77-B641-18C678EA8C0C" '<assembly>.enuOptionsClass
    Friend Const enuConditionType_GUID           As String = "DE1E9E13-83B8-4D09-9F5D-EE31767BA859" '<assembly>.enuConditionType
    Friend Const enuEntryType_GUID               As String = "DF086980-CB2A-4F16-9860-8985301552FD" '<assembly>.enuEntryType
    Friend Const enuMarketSide_GUID              As String = "70893606-9B18-4606-9BD9-F9CD3C93E107" '<assembly>.enuMarketSide
    Friend Const enuFulcrumTradeRule_GUID        As String = "0E12F535-2C18-4DAB-9D70-F1A0BD064DC5" '<assembly>.enuFulcrumTradeRule
    Friend Const enuFulcrumArmedRule_GUID        As String = "CC5A6166-16C1-4770-BB01-EFF1FC9944F5" '<assembly>.enuFulcrumArmedRule
    Friend Const enuFulcrumTradeCondition_GUID   As String = "CB655184-F472-4E3E-98D1-B885E749A23D" '<assembly>.enuFulcrumTradeCondition
    Friend Const enuFulcrumState_GUID            As String = "3B2DCE14-29DC-4767-8F71-F06F2BDFB65C" '<assembly>.enuFulcrumState
    Friend Const enuOrderAction_GUID             As String = "E9C57712-FB52-49DB-A4CA-489B015CD45A" '<assembly>.enuOrderAction
    Friend Const enuOrderEvent_GUID              As String = "5E4217E7-2FFA-438B-A34D-8711184CF7F2" '<assembly>.enuOrderEvent
    Friend Const enuOrderType_GUID               As String = "27ADFC68-1924-4577-950D-5514812D338F" '<assembly>.enuOrderType
    Friend Const enuOrderClass_GUID              As String = "F627EC8A-D08E-4A66-BABB-90A3D30C9A48" '<assembly>.enuOrderClass
    Friend Const enuOffsetDirection_GUID         As String = "24080BF0-A73E-48D0-8D2D-0DD2E2E6791F" '<assembly>.enuOffsetDirection
    Friend Const enuOffsetUnit_GUID              As String = "C983514E-92D4-4E8A-A7F2-0EE0CB9ACFBD" '<assembly>.enuOffsetUnit
    Friend Const enuSDKCollectionType_GUID       As String = "12F3106A-3911-417A-BBCC-8EB0FF3AEAC7" '<assembly>.enuSDKCollectionType
    Friend Const enuTaxType_GUID                 As String = "34010865-DC00-4029-B1F9-EF95731AD06D" '<assembly>.enuTaxType
    Friend Const enuTimeInForce_GUID             As String = "EEB1CFD6-507A-43E9-99BA-2C8FB925AD5D" '<assembly>.enuTimeInForce
    Friend Const enuTransactionType_GUID         As String = "3DDEF0EE-0AEF-454C-9114-385AA758FF05" '<assembly>.enuTransactionType
    Friend Const enuTSType_GUID                  As String = "517222EB-4B9C-4C6F-993E-DAE147507031" '<assembly>.enuTSType
    Friend Const enuValidationError_GUID         As String = "CDC10F3E-2650-4892-9996-382AFCEB42AD" '<assembly>.enuValidationError
    Friend Const enuVirtualType_GUID             As String = "70C3D07D-7CCB-4C98-8F72-C6691AC47179" '<assembly>.enuVirtualType
    Friend Const enuSimulationPeriod_GUID        As String = "5881CD80-64AD-4A87-8B1C-58FC5F45C354" '<assembly>.enuSimulationPeriod
    Friend Const enuSymbolSource_GUID            As String = "980E664D-4549-4335-AD2D-6722D0A8552F" '<assembly>.enuSymbolSource
    Friend Const enuAllocationMode_GUID          As String = "0F4C7BD3-6ABC-4375-8A99-8829E852E262" '<assembly>.enuAllocationMode
    Friend Const enuPositionUnit_GUID            As String = "56CA027A-0FBE-48EF-AD16-EF3590F7E3E3" '<assembly>.enuPositionUnit
    Friend Const enuCommandId_GUID               As String = "299FF42E-ED4F-4010-A297-B064F42176D5" '<assembly>.enuCommandId
    Friend Const enuDrawCommand_GUID             As String = "BFE9996D-A654-409E-8850-0DABA28E3B7B" '<assembly>.enuDrawCommand
    Friend Const enuProfileMode_GUID             As String = "D0FB5559-836F-4C99-A717-941E857730C6" '<assembly>.enuProfileMode
    Friend Const enuProfileType_GUID             As String = "A4CA60DC-67B5-479F-B765-78D1F6FB65B9" '<assembly>.enuProfileType
    Friend Const enuEntryCalcOptions_GUID        As String = "B01C5B28-A1BB-49BC-A00C-33878372D16F" '<assembly>.enuEntryCalcOptions
    Friend Const enuOwnerDrawn_GUID              As String = "14A9CFEF-7054-41B0-A946-8274911AD228" '<assembly>.enuOwnerDrawn
    Friend Const enuScanList_GUID                As String = "38C0D212-69B9-41AE-A553-3CB5EADCF350" '<assembly>.enuScanList
    Friend Const enuSymbolCommand_GUID           As String = "FCE4A22E-70FE-4A71-B362-14D0E7A05EA6" '<assembly>.enuSymbolCommand
    Friend Const enuSymbolTestPriority_GUID      As String = "5FBAD233-1D76-4550-909D-761BA973EBC3" '<assembly>.enuSymbolTestPriority
    Friend Const enuProcessRequire_GUID          As String = "E7E1BBA2-701A-4613-91D8-1672C5FE5A0F" '<assembly>.enuProcessRequire
    Friend Const enuOptionTargetType_GUID        As String = "8F489EFA-CE5A-42E4-88E9-C47804E28DB4" '<assembly>.enuOptionTargetType
    Friend Const enuOptionFinderDirection_GUID   As String = "4E7D34E2-4E05-4426-87D2-357CCBD1EA93" '<assembly>.enuOptionFinderDirection
    Friend Const enuOptionSearchObjective_GUID   As String = "4197D92E-033C-4C3F-8C6A-6B80CCA2BD18" '<assembly>.enuOptionSearchObjective
    Friend Const enuLegOperator_GUID             As String = "71B6F7AE-BFE1-4248-B3F1-29E68D879C5C" '<assembly>.enuLegOperator
    Friend Const enuReleaseType_GUID             As String = "4BE54D09-997A-40BC-934E-8BD7F7FC99F5" '<assembly>.enuReleaseType

    '~~> Type specific GUIDs
    Friend Const TSTATS_GUID                     As String = "077B1FF1-F9FF-4983-937E-5FA256B09305" '<assembly>.tStats
    ''' <summary>
    ''' Structure identifiers matter when a record is exported to COM. A user-defined type carried
    ''' inside a Variant or safe array is described by record information, which is found through
    ''' the GUID recorded for that structure in the type library.
    ''' </summary>
    Friend Const tTrendLine_GUID                 As String = "521525CE-57B2-4B2F-8990-37997DAF587E" '<assembly>.tTrendLine
    ''' <summary>
    ''' The constant name and the type named in its trailing comment need not be spelled the same.
    ''' Code refers to the constant name, and the value is the only thing that reaches COM.
    ''' </summary>
    Friend Const TypeOrderRec_GUID               As String = "A3E638C5-20CD-492D-B549-AE23E533A46F" '<assembly>.TypeOrderRecord
    Friend Const TypePatternData_GUID            As String = "029DC595-AD84-4668-933C-9F0B520356E9" '<assembly>.TypePatternData
    Friend Const TypePlotTemplate_GUID           As String = "3075A99B-5D20-477A-98BE-9F1E13BDD090" '<assembly>.TypePlotTemplate
    Friend Const TypeSymbolInfo_GUID             As String = "57EF2659-657E-49B8-9A3F-BF33D76B4709" '<assembly>.TypeSymbolInfo
    Friend Const TypeResult_GUID                 As String = "A54FF205-79D5-41D0-B7B6-7E2E7CDB8430" '<assembly>.TypeResult
    Friend Const TypePatternResult_GUID          As String = "9BBD038C-7D41-401D-A9F2-E7D0D544F356" '<assembly>.TypePatternResult
    Friend Const TypeAnalyzeSettings_GUID        As String = "8DAE4F27-750A-4B1D-AD11-8DBC49D9E409" '<assembly>.TypeAnalyzeSettings
    Friend Const tSymbol_GUID                    As String = "3A6820F7-4721-4C06-B16F-DC9B269163D7" '<assembly>.tSymbol
    Friend Const TypeSysStats_GUID               As String = "0595EFB9-E1A7-4D4A-AC7B-27979815702F" '<assembly>.TypeSysStats
    Friend Const TypeTradeCommissions_GUID       As String = "A30712BD-0B58-4682-B7B9-2CD247C11015" '<assembly>.TypeTradeCommissions
    Friend Const TypeAccountTransaction_GUID     As String = "2B49FBA0-5EDF-48FE-B0C9-3C4A0DED7384" '<assembly>.TypeAccountTransaction
    Friend Const TypeAccountCommission_GUID      As String = "57185296-4425-4FBF-AD7B-8CEB60FE9D4B" '<assembly>.TypeAccountCommission
    Friend Const TypeLevel2Quote_GUID            As String = "606603F7-CDD1-4E5A-A8F3-C00E751A7852" '<assembly>.TypeLevel2Quote
    Friend Const TypePositionTransaction_GUID    As String = "2F28CB44-BC93-41CD-B99E-BE54CDA0707D" '<assembly>.TypePositionTransaction
    Friend Const TypeQuote_GUID                  As String = "C2270BE6-81E5-40F9-A28C-E186FB9B9A96" '<assembly>.TypeQuote
    Friend Const TypeTradePlanState_GUID         As String = "9DCE5AA0-44F2-46D8-B51F-3B351B897613" '<assembly>.TypeTradePlanState
    Friend Const TypeTradePlanStateVirtual_GUID  As String = "A0A0F812-F746-4D2E-81F3-812153A5A310" '<assembly>.TypeTradePlanStateVirtual
    Friend Const TypeTradePlanStateFulcrum_GUID  As String = "79BCD4A7-ED0B-4B44-854F-BE2874814632" '<assembly>.TypeTradePlanStateFulcrum
    Friend Const TypeTradePlanStateOrder_GUID    As String = "C0051A89-7DC1-483C-B474-E0534D700968" '<assembly>.TypeTradePlanStateOrder
    Friend Const TypeTSQuote_GUID                As String = "D098652A-CFB6-4E24-9A22-4C0DF1514090" '<assembly>.TypeTSQuote
    Friend Const TypePlaceOrderDetails_GUID      As String = "9A5366C5-5ECC-4C88-B818-A9F027684606" '<assembly>.TypePlaceOrderDetails
    Friend Const TypeExitInfo_GUID               As String = "8F9B8CC1-3F95-4A93-9667-F3366E8EF30E" '<assembly>.TypeExitInfo
    Friend Const TypeStopInfo_GUID               As String = "281BEEDA-60A3-43E8-8A79-BCF81E85C709" '<assembly>.TypeStopInfo
    Friend Const TypeSimulationParams_GUID       As String = "50211169-373B-44C2-B304-EA9A9D7E3FFC" '<assembly>.TypeSimulationParams
    ''' <summary>
    ''' Related structures such as these finder settings, stats, results, bins and run results each
    ''' carry their own value. They are separate records to COM even though their names share a
    ''' stem.
    ''' </summary>
    Friend Const TypeHotStrategyFinderSettings_GUID As String = "8A1EEC0C-2BE3-4FC5-AB6D-9852332C6068" '<assembly>.TypeHotStrategyFinderSettings
    Friend Const TypeStrategyRecord_GUID         As String = "8515D5B0-1382-4C39-AA9B-B810F673DE8F" '<assembly>.TypeStrategyRecord
    Friend Const TypeHotStrategyFinderStats_GUID As String = "C1B4BB9C-6310-4E86-812C-B89E8509D957" '<assembly>.TypeHotStrategyFinderStats
    Friend Const TypeHotStrategyFinderResults_GUID As String = "377768F9-B5B2-439B-832F-24A06E1BDE1B" '<assembly>.TypeHotStrategyFinderResults
    Friend Const TypeHotStrategyFinderBin_GUID   As String = "394315CB-6CD8-4DBE-A8F8-A261ACCBB7D4" '<assembly>.TypeHotStrategyFinderBin
    Friend Const TypeHotStrategyFinderRunResults_GUID As String = "CC23B0F5-8598-42E5-9B34-6C497DD2B9D3" '<assembly>.TypeHotStrategyFinderRunResults
    Friend Const tScale_GUID                     As String = "F673DE6D-FFCD-481A-8E1A-40F972FC3E8F" '<assembly>.tScale
    Friend Const TypeUserScale_GUID              As String = "ADBD92C8-6AF3-48A2-A31A-2F73B2EE2129" '<assembly>.TypeUserScale


    '~~> Class specific GUIDs
    Friend Const COrderStrategy_GUID             As String = "F9DABBE6-107F-4104-8A5C-C449CBFC1C9C" '<assembly>.COrderStrategy
    ''' <summary>
    ''' The section headers in this module are plain comments. They carry no meaning to the
    ''' compiler, and a constant is reached only by its name, wherever it sits in the module.
    ''' </summary>
    Friend Const COrderTradePlan_GUID            As String = "B24F0351-52AB-4F0F-9AAC-BD98571A1545" '<assembly>.COrderTradePlan
    Friend Const CEquityParameters_GUID          As String = "2FDE4D0D-6440-44AA-8DA5-78EE61BB6AC9" '<assembly>.CEquityParameters
    Friend Const CEquityOrder_GUID               As String = "CD5C3CB8-27DD-4579-AAD6-1EAC622AE7ED" '<assembly>.CEquityOrder
    Friend Const CEquityStatistics_GUID          As String = "D390359E-3FAD-452D-9388-E54F497329DD" '<assembly>.CEquityStatistics
    Friend Const CEquityRunDetails_GUID          As String = "CE332DDB-C3B1-4A11-8A5C-971FEAB1E356" '<assembly>.CEquityRunDetails
    Friend Const CEntryDetails_GUID              As String = "C1C90579-3911-4298-8A29-290990068784" '<assembly>.CEntryDetails
    Friend Const CChromosome_GUID                As String = "1ACDC38B-502C-4DC5-8653-67F8B0F9029A" '<assembly>.CChromosome
    Friend Const CPNFBox_GUID                    As String = "BBDB5C23-422D-467F-A87E-F9BBDCA466E6" '<assembly>.CPNFBox
    Friend Const CPNFColumn_GUID                 As String = "13F74407-8926-466F-9CCD-FBEA193B8A2C" '<assembly>.CPNFColumn
    Friend Const enuGroupVotingMethod_GUID       As String = "7BFF256D-4C54-46CA-8E2B-D9FA40894CB3" '<assembly>.enuGroupVotingMethod
    Friend Const TypeGroupTraderSettings_GUID    As String = "7C22973A-12B9-4763-9269-CD400C502008" '<assembly>.TypeGroupTraderSettings
    Friend Const enuTrendlineProp_GUID           As String = "08E04043-3FAF-4E1A-A84F-7D01D8F7C2C4" '<assembly>.enuTrendlineProp
    Friend Const enuFulcrumProp_GUID             As String = "BD852A42-78E8-4F6B-9F72-1C0B9B4DF415" '<assembly>.enuFulcrumProp
    Friend Const TypePoint_GUID                  As String = "6A84A2AB-4613-43A6-8EA2-22BB8A7C03AD" '<assembly>.TypePoint
    ''' <summary>
    ''' The t_ prefix here is part of the constant's name as written. Callers must use this exact
    ''' spelling.
    ''' </summary>
    Friend Const t_RTFieldChange_GUID            As String = "F70EC8B3-1C24-4643-A161-A15DA492AD1F" '<assembly>.t_RTFieldChange
    Friend Const TypeBarInfo_GUID                As String = "6B211800-EFAC-4DEF-8E53-D5D571E443FB" '<assembly>.TypeBarInfo
    Friend Const TypeQuoteInfo_GUID              As String = "EA00EC8A-9318-4030-91F6-02223BC711F3" '<assembly>.TypeQuoteInfo
    Friend Const enuChartSpeed_GUID              As String = "6436E8D0-49F9-43FD-B663-C8FDB4A97945" '<assembly>.enuChartSpeed
    Friend Const enumRunType_GUID                As String = "E4B62A2C-D443-4CEA-84AF-CB0BCA254874" '<assembly>.enumRunType
    Friend Const enuTradeTypes_GUID              As String = "A3DE507F-99F2-4F58-8E83-B83C2C4B8BCB" '<assembly>.enuTradeTypes
    Friend Const enuListRunOptions_GUID          As String = "58DC27F3-3B34-4180-B425-8ABC5DA16DD6" '<assembly>.enuListRunOptions
    Friend Const enuStrategyExitType_GUID        As String = "633D02BE-4EE0-4735-849D-DCD708296A87" '<assembly>.enuStrategyExitType
    Friend Const enuStrategyOptimizationType_GUID As String = "86EEEEE5-3F35-4FE5-A291-6E43295C437A" '<assembly>.enuStrategyOptimizationType
    Friend Const enuPortSimCompareField_GUID     As String = "B4505BB0-C1C1-4FCB-BD4E-5C15D51E6F79" '<assembly>.enuPortSimCompareField
    Friend Const typePortSimCompareField_GUID    As String = "E87A04BB-EDE2-4CB2-8ADB-66242847FDC0" '<assembly>.typePortSimCompareField
    Friend Const enuPivotPointType_GUID          As String = "57237A4F-5A65-4C85-B62B-09E54FDE1974" '<assembly>.enuPivotPointType
    Friend Const TypeSortRecord_GUID             As String = "D0A978E7-231E-4725-AB06-74C50625065D" '<assembly>.TypeSortRecord
    Friend Const enuSortType_GUID                As String = "E8F04D7A-E64B-41E9-939C-8A06D436C493" '<assembly>.enuSortType
    Friend Const enuPrice_GUID                   As String = "1875A474-EBFC-4B41-9193-54EB3254A9C1" '<assembly>.enuPrice
    Friend Const enuFLGrid_GUID                  As String = "EEBE1A6C-E152-477B-80EE-9E4CD6E87756" '<assembly>.enuFLGrid
    Friend Const enuDeleteData_GUID              As String = "C50132BD-7F1F-4AAC-AD82-8F233108F3E5" '<assembly>.enuDeleteData
    Friend Const enuImportType_GUID              As String = "C85201EC-D858-4DB5-8093-2F019268B487" '<assembly>.enuImportType
    Friend Const enuSignalAlertDirection_GUID    As String = "5A3A8320-BD26-4D9F-9112-A246A9367EFC" '<assembly>.enuSignalAlertDirection
    Friend Const TypePatterinfo_GUID             As String = "00B827B4-3F48-4530-8CF7-3EC949C0E526" '<assembly>.TypePatterinfo
    Friend Const TypeCCSymbol_GUID               As String = "EA7D5C24-3BEC-454C-8E29-40F54F8E9EF4" '<assembly>.TypeCCSymbol
    Friend Const enuPitchforkProp_GUID           As String = "4A8001C8-0478-456A-BEC4-A97EDFB3359C" '<assembly>.enuPitchforkProp
    Friend Const enuOutRangeProp_GUID            As String = "C03BD1D9-8BC2-4630-A96C-7FC7BB37E009" '<assembly>.enuOutRangeProp
    Friend Const TypeOptionCurvesInfo_GUID       As String = "239E6236-E7D3-4E7D-A35D-58A70EDF64FB" '<assembly>.TypeOptionCurvesInfo
    ''' <summary>
    ''' Part of this value is in lowercase, unlike most values in the module. Parsing into a Guid
    ''' ignores case and gives the same identifier, but an ordinal string comparison against an
    ''' all-uppercase spelling of the same GUID would not match.
    ''' </summary>
    Friend Const TypeThrottleTrade_GUID          As String = "D2F45981-DFC1-48fa-BBD3-D6D0F2E4F5A2" '<assembly>.TypeThrottleTrade
    Friend Const enuFLColumnClass_GUID           As String = "936F7011-B15A-4413-BDED-467348141F5E" '<assembly>.enuFLColumnClass
    Friend Const enuHigherTimeframesMethod_GUID  As String = "6136DEE1-4B8A-448A-9EEE-F2325958659A" '<assembly>.enuHigherTimeframesMethod
    Friend Const enuTradingSession_GUID          As String = "E1B3EC27-827D-4FC8-AEB7-4E3CEC9A0D53" '<assembly>.enuTradingSession
    Friend Const enuOptionType_GUID              As String = "904E01F9-D2E4-451B-9665-54ABF5D02925" '<assembly>.enuOptionType
    ''' <summary>
    ''' This value and the two below also mix lowercase hex into otherwise uppercase groups. They
    ''' convert to the same Guid as their uppercase spelling, but they differ from it as strings.
    ''' </summary>
    Friend Const enuModelingDataUpdate_GUID      As String = "F2CBC829-B4AF-45c1-A687-A7D934C800F2" '<assembly>.enuModelingDataUpdate
    Friend Const enuNTBCalcPrice_GUID            As String = "4D619C21-8F67-497e-B475-219EC4F67D0D" '<assembly>.enuNTBCalcPrice
    Friend Const enuEventPriority_GUID           As String = "675C46D3-86C9-4f0b-81D8-7A8E4227597B" '<assembly>.enuEventPriority
    'VB6 UserControls
    Friend Const ctlBase_GUID                    As String = "42606F64-753B-487F-82E6-41E9A265B06B" '<assembly>.ctlBase
    ''' <summary>
    ''' This value and its neighbours identify user controls, and a COM control is created from its
    ''' class identifier. Changing one of these values means the control must be registered again
    ''' under the new value before anything can create it by that identifier.
    ''' </summary>
    Friend Const ctlNSListViewExtended_GUID      As String = "35FA16D2-0E7D-4506-86F6-4F6C9DDA56FF" '<assembly>.ctlNSListViewExtended
    Friend Const ctlVB6UserControlBase_GUID      As String = "73EB4498-E0BF-49F5-B712-C4D47C5B0E17" '<assembly>.ctlVB6UserControlBase

End Module
