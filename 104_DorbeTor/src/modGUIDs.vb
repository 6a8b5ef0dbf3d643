' Declares GUID strings as Friend constants, each named after the class, interface, enum, type,
' control or form it is listed for, and grouped under heading comments. There are no methods,
' fields or state: every member is a compile-time constant, so nothing here runs and no call order
' applies. Each value is written in the hyphenated 8-4-4-4-12 hexadecimal form without braces,
' which System.Runtime.InteropServices.GuidAttribute and Microsoft.VisualBasic.ComClassAttribute
' accept. Option Strict Off lets the declarations omit an As clause, and each constant still takes
' the String type from its literal.
Option Strict Off
Option Explicit On

''' <summary>
''' Members of a module are implicitly Shared, and their names can be written unqualified elsewhere
''' in the project, so a use site refers to ASSEMBLY_GUID rather than modGUIDs.ASSEMBLY_GUID. Friend
''' keeps every constant out of reach of other assemblies. Because they are Const, the compiler
''' copies each literal into the code that uses it, and a changed value only reaches that code when
''' it is rebuilt.
''' </summary>
Module modGUIDs
	' -------------------------------------------------------
	' MODULE INTENDED AS ONLY A DOCUMENTATION FOR GUID
	' -------------------------------------------------------

' BASE120 - Assembly GUID: FF973C09-8BB2-4CC5-B529-A189C2B286E7

' --Base120 namespace
	Friend Const BASE_NAMESPACE = "DorbeTor"

	''' <summary>
	''' Repeats, character for character, the value in the assembly comment above. The two class and
	''' interface constants that follow also match their own comments. A changed value therefore
	''' needs its comment changed with it, or the note no longer describes the code.
	''' </summary>
	Friend Const ASSEMBLY_GUID = "FF973C09-8BB2-4CC5-B529-A189C2B286E7"
	' Assembly Class GUID: BE92CB70-84C2-4554-AA17-EAA78E9BB0E4
	Friend Const CBaseLibClassId = "BE92CB70-84C2-4554-AA17-EAA78E9BB0E4"
	' Assembly Interface GUID: 6593D8EB-894F-496A-B7BB-17C22357758B
	Friend Const CBaseLibInterfaceId = "6593D8EB-894F-496A-B7BB-17C22357758B"

' --Class CGlobals
	Friend Const CGlobalsClassId = "172A1478-B8B0-444F-A16B-8CF3B0C3762F"
	''' <summary>
	''' The class ID and interface ID are separate constants with different values, as in the
	''' CBaseLib pair above and the CSFData pair further down. Keep each pair distinct, because
	''' reusing one value for both would give two different entities the same identifier.
	''' </summary>
	Friend Const CGlobalsInterfaceId = "E36399F2-3654-49D0-9CA7-D854E72ECBF2"

' --Interface INSAnalyzeNotify
	Friend Const INSAnalyzeNotifyGUID = "0E40EF66-0767-4C40-B902-5CA5267C1404"

' --Interface INSDisplaySettings
	Friend Const INSDisplaySettingsGUID = "A868F2A7-D297-4F50-9FB5-D6DDD00EC370"

' --Interface INSDP
	Friend Const INSDPGUID = "1CFF04F1-86A1-4BB6-9882-E7A798B40AFC"

' --Interface  INSIndicator
	Friend Const INSIndicatorGUID = "1183411F-E5A5-4189-B4F1-9B83F88604E8"

' --Interface  INSIndictorLib
	Friend Const INSIndicatorLibGUID = "F6AD7857-BD65-4FF2-838E-9C5DC6E1C55D"

	' --Interface  INSLoadSave
	Friend Const INSLoadSaveGUID = "A0CF1489-4F70-4DE0-9C56-6942AC41763D"
	
' --Class CNSMeasure
	Friend Const INSMeasureGUID = "AF96D22A-0DD4-45FE-A3BD-B65006712604"

' --Interface INSMouse
	Friend Const INSMouseGUID = "488145A4-6C65-40A9-98C1-E9D341483678"

' --CommandButtonhelper
	Friend Const INSMouseCBGUID = "A9B58B9B-EA6E-4B93-A65A-2C73B6950D99"

	' --Interface CNSMouseForm
	Friend Const INSMouseFormGUID = "F12B728B-025E-4FEB-8E80-210CE099F159"

	' --Interface NSPlottable
	Friend Const INSPlottableGUID = "FC42B9B3-D4DC-4C88-857F-145E69DB30FE"

	' --Interface NSPlottableSettings
	Friend Const INSPlottableSettingsGUID = "9B401ED2-FF55-4683-937B-AD0856F607D7"

	' --Interface INSStops
	Friend Const INSStopsGUID = "43A13BFB-9AE0-4F5A-8B9D-57D2287AFDBA"

	' --Interface INSStopInfo
	Friend Const INSStopInfoGUID = "79A597B9-064A-4FAD-91FA-36C1007D70C0"

	' --Interface INSStrategyBlock
	Friend Const INSStrategyBlockGUID = "0119A70C-6330-49A7-8BB0-ED41DD533DA7"

	''' <summary>
	''' These constants have no As clause, so each is typed as String from its literal. Being Const,
	''' they can appear in attribute arguments, which accept only constant expressions. A ReadOnly
	''' field holding the same text could not be used there.
	''' </summary>
	Friend Const INSVoteLineGUID = "04FD2E35-33BE-4427-81AB-E65F26CF3C35"

	Friend Const INSVotingSignalsGUID = "72037388-B0F2-42F3-BD8D-CF3E2046370E"

	' --Interface CIOTData
	Friend Const IOTDataNotifyGUID = "52ABD287-1450-4923-894C-0213BFA7DC12"
	''' <summary>
	''' Shares its heading with IOTDataNotifyGUID but has its own value. Two names under one heading
	''' are still two identifiers, so anything keyed on one never matches the other.
	''' </summary>
	Friend Const IOTDataNotifyTicksGUID = "B55394FE-C2AE-48F2-BD45-43515907975E"

	
' --Interface CIOTRTData
	Friend Const IOTRTDataGUID = "88960ACB-3959-4F80-9BC1-2BF443EDEAFB"

	' --Interface CIOTSystem
	Friend Const IOTSystemGUID = "70C34E90-E90E-441E-8C0C-F57A417DDB2D"

' --Interface CIOTTesting
	Friend Const IOTTestingGUID = "88A96E49-A9E8-46A5-982E-7B4CD8237E30"

	' --Interface IOTVBAScriptNotify
	Friend Const IOTVBAScriptNotifyGUID = "D026DA4D-5347-4A18-8A1B-B766AD4E7312"

	' --Interface INSCalculations
	Friend Const INSCalculationsGUID = "9A475D8C-BEEA-4826-A68E-AAE84C9CDD23"

	' --Interface IOTCOTCommodityData
	Friend Const IOTCOTCommodityDataGUID = "43825702-A0A0-492E-B85D-91A23454DA14"

	' --Interface IOTSeasonalityData
	Friend Const IOTSeasonalityDataGUID = "FA06FF01-2C13-4772-A581-EB3C30793ACA"

	' --Interface CIOTDP
	Friend Const IOTDPGUID = "20D4A50A-4A0F-4A4A-9720-701794554815"

	' --Interface INSTradePeriodPC
	Friend Const INSTradePeriodPCGUID = "A641B851-5EBE-437F-8C45-5775D9167FCD"

	' --Interface IOTGraph
	Friend Const IOTGraphGUID = "05866328-2C71-4148-8C3F-417AD59FB666"

	' --Interface IOTGraphManager
	Friend Const IOTGraphManagerGUID = "BEB9A4D8-3681-426F-B4D9-3E99E3D29393"

	' --Interface IOTPicture
	Friend Const IOTPictureGUID = "85C1CC03-F6A6-4BD5-B574-4E21C7716265"

	' --Interface IOTSystemPlot
	Friend Const IOTSystemPlotGUID = "F339CBA5-8C67-4281-9A38-53F2A4E6C8B5"
	''' <summary>
	''' A related name does not mean a related value. This GUID has no arithmetic link to
	''' IOTSystemPlotGUID. A further variant therefore needs a newly generated GUID, for example
	''' from Guid.NewGuid, rather than a hand-edited copy of an existing one, which could collide
	''' with a value already listed.
	''' </summary>
	Friend Const IOTSystemPlotExGUID = "98FEFCA4-D3D3-4011-BFA0-E29B24E65878"

	' --Interface IOTSignals
	Friend Const IOTSignalsGUID = "3B72F6F1-8A59-4C54-B9B5-045B0C6751A6"
	''' <summary>
	''' Like the plot pair above, this Ex value is independent of IOTSignalsGUID. Both follow the
	''' same 36-character layout: 8 + 4 + 4 + 4 + 12 = 32 hex digits, plus 4 hyphens.
	''' </summary>
	Friend Const IOTSignalsExGUID = "378938A7-1488-4DB9-9E1F-D0B512A0192F"

	' --Interface CIOTDPMgr
	Friend Const IOTDPMgrGUID = "6F457F1D-77E9-4618-9872-0CA3907F3E3B"

	' --Interface NSSymbol
	Friend Const INSSymbolGUID = "D83E7C89-2FF5-4D14-972B-29EF5B92C9AC"

	' --Interface CIOTDownload
	Friend Const IOTDownloadGUID = "CE86F618-5A46-438F-80C4-A90BA7289D51"

	' --Interface CIOTProcess
	Friend Const IOTProcessGUID = "DC45DF77-80C9-4728-9E12-4472D53B64BD"

	' --Interface CIOTProcessStatus
	Friend Const IOTProcessStatusGUID = "3904DEAA-1FD9-407B-AF98-376305771E93"

	' --Interface CIOTProcessV2
	Friend Const IOTProcessV2GUID = "316463DA-DCC6-44FD-A05C-D339D5C70AFF"

	' --Interface CIOTRealTimeV2
	Friend Const IOTRealTimeV2GUID = "4E506D7E-FE35-44D2-BA53-57DCBD620C5D"

	' --Interface CIOTRealTimeClient
   	Friend Const IOTRealTimeClientGUID = "025C6FEE-C703-49F4-84A1-B6F6CEC9F6DF"

	' --Interface NSTransform
	Friend Const INSTransformGUID = "B5EFFCBB-9480-4094-9D84-A2DE2F1AAF7A"

	' --Interface INSTimeZoneMgr
	Friend Const INSTimeZoneMgrGUID = "CCA959E0-00CD-43F8-B821-B59E2200F8DB"
	' --Interface INSTimeZone
	Friend Const INSTimeZoneGUID = "8B488F8A-B59A-4B2F-AB41-7A189AE76864"

	' -- Interface INSChart
	Friend Const INSChartGUID = "AE7EC434-A694-4493-8549-D748A321639E"

	''' <summary>
	''' Has no heading of its own and follows the INSChart entry. Headings are only comments, so
	''' which one a constant sits under changes nothing the compiler sees. The name alone identifies
	''' the constant.
	''' </summary>
	Friend Const INSChartMenuEventsGUID = "7E0267A2-7574-4259-B034-11BD6B1C2AC9"

	' -- Enum enuChartRightClick
	Friend Const enuChartRightClickGUID = "06CA62C8-4AD2-4E6F-9807-A235569C90AE"

	''' <summary>
	''' From here the names use a _GUID suffix instead of the bare GUID ending used above. Callers
	''' must use each name as declared. Visual Basic ignores only letter case in identifiers, not
	''' underscores, so IAccountGUID would not resolve to this constant.
	''' </summary>
	Friend Const IAccount_GUID = "7BBE45C5-212A-492D-9C27-CB549403805A"
	Friend Const IAccountCollection_GUID = "A4835FA7-38E8-4D37-87DF-D85052238146"
	Friend Const IAccountEventsNotify_GUID = "A3FB41E3-9173-4A05-B2BC-ACFC805E36D7"
	Friend Const IAlert_GUID = "44DD639C-9953-4DE2-9ED7-180101B9743D"
	Friend Const IAlertManager_GUID = "2455E042-8767-4317-AAB8-D83516B35CFA"
	Friend Const IAlertNotify_GUID = "94505C42-58F5-46D4-B602-C8E69CF9DC7E"
	Friend Const IAnalyze_GUID = "D5085B38-C711-45CE-B4AE-6B0B319A0B48"
	Friend Const IAnalyzeManager_GUID = "8723CE05-C1DF-4C57-9D53-3463FA6A7C06"
	Friend Const IBrokerClient_GUID = "76D74467-74D0-44A2-A54B-C5CE50BBC68C"
	Friend Const IBrokerClientCollection_GUID = "55A72D59-0C55-4B82-A19D-7456CD961874"
	Friend Const IBrokerEventsNotify_GUID = "AC0DCB17-6B0E-43D4-80A4-657BC7BFB446"
	Friend Const IBrokerManager_GUID = "C5E71942-05E4-4988-80E4-425E01FA6CC4"
	Friend Const ICIDE_GUID = "F7FE2CEA-759E-4E2B-9993-67628680F2F8"
	Friend Const ITelvoDexager_GUID = "61EFECB9-2D63-41EC-ACFE-5AF1E018FB65"
	Friend Const IGameControl_GUID = "D5ABA23F-A8E3-40A1-A447-EE54CFD80EA5"
	Friend Const ILabControl_GUID = "F7EE9550-8383-439D-983B-52CB62612D39"
	Friend Const IMoneyZoneModuleBase_GUID = "D3AFABC2-F2CD-4409-BB4A-8533DC812F2E"
	Friend Const INSCollection_GUID = "8503C355-C756-407B-98A3-662B07B8110E"
	Friend Const INSGenericCallback_GUID = "C1A8F54F-442F-4004-985B-0C3EC1A3DD80"
	Friend Const IOrder_GUID = "CF597F4D-1ABD-47AA-B989-BD90A307CBF9"
	Friend Const IMultiLeg_GUID = "A02D7641-3ECA-43C8-9AE7-70A1DD0B33F2"
	Friend Const IOrderSupport_GUID = "412DBF85-033A-43D4-9282-632D64C57DDA"
	Friend Const IOrderCollection_GUID = "A3EAD2D8-85D9-46F5-BEB2-51CD76495672"
	Friend Const IOrderEventsNotify_GUID = "C761675C-11EC-4FE0-AD0A-0AE853AD646E"
	Friend Const IOrderHistoryList_GUID = "0B8B15AE-482F-4E9E-8660-73DB3A2B8CE9"
	Friend Const IOrderNotification_GUID = "CAC57D27-8A84-446A-BC3B-5FAAE985743B"
	Friend Const IOrderNotificationCollection_GUID = "FA13B00A-0828-424E-8679-718E42B04468"
	Friend Const IOrderNotificationEventsNotify_GUID = "FAE0F02D-4D65-4A7B-83EB-7D018C6176AA"
	Friend Const IOTAnalyzeNotify_GUID = "FE1DA913-E480-4084-94DE-4DD9D4798245"
	Friend Const IOTGraphNotify_GUID = "12E8AD56-95E3-496B-BE3F-0A19E594EBE3"
	Friend Const IOTLanbeTro_GUID = "EFFAD860-CA13-4418-8651-81CDB47BD43E"
	Friend Const IOTUIDataServer_GUID = "03770C57-297C-4930-A529-299C63C8EAD4"
	Friend Const IOTUtility_GUID = "0D3BDCC9-855A-43DD-B9AE-B259A913A9C6"
	Friend Const IPosition_GUID = "F2CEC09A-34C1-4BB0-BF35-96AE2F296803"
	Friend Const IPositionCollection_GUID = "2BEB888D-5370-4CE0-89DB-0A920CA88B2F"
	Friend Const IPositionEventsNotify_GUID = "50471624-8AA2-41B4-A866-4A3EDDB9FD47"
	Friend Const IPositionHistoryList_GUID = "EC774F73-F789-4267-8513-BB5F628ECD3F"
	Friend Const IQuoteEventsNotify_GUID = "8193CA19-FEFE-4F42-A146-E41BDD4523D7"
	Friend Const ITradePlanEventsNotify_GUID = "A262A434-D3C7-4B59-B640-9BCEED6932BA"
	Friend Const IQuoteManager_GUID = "FB55D31F-30CB-433F-9D02-025D1E821768"
	Friend Const IRoute_GUID = "E6149E9C-12E0-404D-9DD3-3DBD94C9D339"
	Friend Const IRouteCollection_GUID = "6CE7A7ED-6ADE-47AE-8102-E770D55259F9"
	Friend Const IFulcrum_GUID = "54358B51-1A37-4495-B76D-D79CD8DEDF0A"
	Friend Const IFulcrumManager_GUID = "A166B44E-0296-49BF-8F7D-CA19228CAB62"
	Friend Const IFulcrumNotify_GUID = "055A6FF3-6A64-4856-8552-5734033FE7BB"
	Friend Const IRTManagerEvents_GUID = "C5201E1D-29E1-43C3-9C53-7DDC9301FA55"
	Friend Const ISeasonalityModuleBase_GUID = "27ECF3C2-D787-4762-8EDE-98661E7074C7"
	Friend Const ITradeCondition_GUID = "85E4ED9B-C3BC-4C24-8850-B66BB020A19E"
	Friend Const ITradePlan_GUID = "094A4AE4-4936-4186-B967-1E42F98C2190"
	Friend Const ITradePlanTemplate_GUID = "81CB30CA-1FD1-424E-A87B-18EA63146952"
	Friend Const ITradePlanManager_GUID = "08583177-A651-47BC-B170-7F04EB7968FA"
	Friend Const enuInvestmentMethod_GUID = "EA0F4F4A-9EF7-4311-9532-ED4855B7730D"
	Friend Const ITradePlanOrder_GUID = "70E56C7B-6758-4A2E-907A-973B69A01DC8"
	Friend Const ITradePlanState_GUID = "3B2571DE-EA7D-4307-9B33-DFFDFE66A2BE"
	Friend Const ITradeStep_GUID = "B0AA8621-B64C-4AB2-90E7-CEF48BA5E815"
	Friend Const INSBrokerage_GUID = "E5E47125-819D-4032-9C03-1A40CDC5961F"
	Friend Const IWindowInfo_GUID = "4AE74EFC-4D58-46E7-9CC6-60F75C8EA111"
	Friend Const IProfitData_GUID = "E85AF868-9B8D-4FAB-8964-37740C67B1D4"
	Friend Const ICommandProcessor_GUID = "9180D2A8-F74E-401B-8FF2-87FB3D896A69"
	Friend Const IOTListBoxOwnerDrawn_GUID = "A9103B2F-D884-4F14-94A1-27182D746900"
	''' <summary>
	''' Keeps the older suffix without an underscore even inside this _GUID block, so a reference
	''' written as INSINI_GUID would not compile.
	''' </summary>
	Friend Const INSINIGUID = "183F2428-E5F1-4F0D-9F80-79485BF88A77"
	Friend Const IVTUserInterface_GUID = "3207EB26-9CB9-4AFF-9AE8-B321E2564518"
	Friend Const IWorld_GUID = "07967BD4-42FC-4223-9748-66188A736013"
	Friend Const ILanraFen_GUID = "0B2C0F17-DAD9-41B3-8BE6-B12F8C23A90C"
	Friend Const IDataServer_GUID = "B53FD8B7-4FF1-45CB-8A03-28C1FAE5F691"
	Friend Const IDockable_GUID = "69F1D795-0BA8-4655-8075-987537740376"
	Friend Const IVTMDIMainUI_GUID = "D5A5ECD4-8ED3-46A3-94A1-3A6EA337A470"
	Friend Const IVTMDIMainUIPopup_GUID = "F860D77E-9210-45FF-9DC4-ADFADD4A0464"
	Friend Const IVTMDIMain_GUID = "A8A82164-3F71-474F-9367-938003247BE7"
	Friend Const IVTEXE_GUID = "E0D39D01-8BC3-478D-8EDF-841EF42E4793"
    Friend Const IVTLaunch_GUID = "1FC5F717-C321-4BA5-BC4F-C3396EA4DF2C"
	Friend Const IVTWalkForward_GUID = "DAD76079-9967-4DF1-8071-95AECD50D421"
    Friend Const IOptionContract_GUID = "3BEB1B94-3AA7-4609-9CA6-8BAC139905F5"
    Friend Const IOptionable_GUID = "41A0D3DB-4196-439F-BE44-7A8055F460FD"
	Friend Const IOptionsManager_GUID = "22440BD8-E21C-4A64-BB7B-63A2FC30654C"
	Friend Const IPositionHistCollection_GUID = "2CA7AC8B-E562-4280-A1F8-BEE732F69AF6"
	Friend Const IPositionManager_GUID = "6431B8C7-0A3C-443D-B435-30C501F83517"
	Friend Const IOptionFinderSettings_GUID = "2498684D-47DA-4F6E-94BE-1BD5D005B939"
	Friend Const IOptionSearchSettings_GUID = "8D161DB6-9339-47F3-9A9B-4519906CDE8C"
	Friend Const IOptionSearchEquivalency_GUID = "F91B453B-0516-4064-8F85-E171CAC0389F"
	Friend Const IOptionSearchDistance_GUID = "38F5D07B-330D-446B-9815-50741A8EBF0C"
	Friend Const IOmniDataDownload_GUID = "4760EA0B-317E-407A-9BC4-34E333D50CB1"
	Friend Const IOmniDataBatchDownload_GUID = "DF7ACE9B-DD31-42E2-B162-52CD35975C51"
	Friend Const IEasySetup_GUID = "2310EB41-214F-4D19-B5D8-D83ABC86FBED"
	Friend Const IEasySetupColumn_GUID = "F97F4E3E-640C-4F2A-8E45-7C055DAB7413"
	Friend Const IEasySetupManager_GUID = "946A09A0-8EC1-4AAF-85B1-EEF20489A219"
	Friend Const IPeriod_GUID = "716AC147-DFB4-4137-8775-E8F2609251E5"
	Friend Const ISDKAuthorize_GUID = "DB957BA7-B7F6-4876-87ED-88A535D01E6D"
	Friend Const IITSManager_GUID = "3661B8A4-55B3-4B4C-8E85-6A3DA100FE6F"
	Friend Const IPositionDatabase_GUID = "B95CA7CD-ACB1-491B-A524-375C822B5639"
	''' <summary>
	''' Entries in this block follow no alphabetical order. Search by name rather than by position
	''' when checking that a new name is not already declared, since a duplicate name in the same
	''' module is a compile error.
	''' </summary>
	Friend Const IOrderStrategy_GUID = "3787EBD5-487B-4B9B-A8C3-8A65B2A4F186"

' --Class CSFData
	Friend Const CSFDataClassID = "E1BD7949-00A3-43D4-AD85-8AB6FBBEB7C1"
	''' <summary>
	''' CSFData again pairs a class ID with a separate interface ID. Both names end in ID rather
	''' than GUID, so the suffix alone does not show what kind of constant a name holds.
	''' </summary>
	Friend Const CSFDataInterfaceID = "F0DAFAF4-A296-4268-B5FF-FE11B970F28B"

	' --Enum
	Friend Const enuAccountValues_GUID = "B481247A-48C4-4243-8048-67A9A7C87535"
	''' <summary>
	''' Enum IDs are plain strings just like the interface IDs. Nothing in their type marks which
	''' kind of entity they belong to, so passing the wrong constant compiles without complaint.
	''' </summary>
	Friend Const enuBarPos_GUID = "8A3D8F4D-4BCF-47D0-B6AA-6796946F5578"
	Friend Const enuBrokerService_GUID = "EFF75597-87DD-4569-A7EC-0733616F67F6"
	Friend Const enuBasketType_GUID = "E5718E87-E890-48FB-BAF0-29BF12A3C142"
	Friend Const enuBoxStyle_GUID = "5E79B2C1-682F-4E60-A622-E0892D5FBD3C"
	Friend Const enuCalculationMethod_GUID = "D03FFF7E-C253-4338-B640-301FFC6C9E97"
	Friend Const enuBrokerHistory_GUID = "69880AB3-A5EC-4F2D-A7BD-A7E9A35B530E"
	Friend Const enuCalculationType_GUID = "8C33E096-4A1F-4AC0-943F-C2E8DB6A172F"
	Friend Const enuChartColorScheme_GUID = "4F33B235-0A78-402E-BB93-BA74A9E8959F"
	Friend Const enuChartField_GUID = "17112C8D-D1EE-4F73-A2BC-70227A3D84F0"
	Friend Const enuDataChangedType_GUID = "4CE7AAEA-B90F-4B53-9F7D-2BD253841746"
	Friend Const enuDPCalculationType_GUID = "179CB551-8AE4-4F4F-9AF3-18BB7D7431C3"
	Friend Const enuErrorCode_GUID = "E4700EA6-A2CA-4771-9641-106C09E96A52"
	Friend Const enuFieldType_GUID = "61FF970C-8CAF-43AF-9D67-781AFD402FDD"
	Friend Const enuGraphProp_GUID = "B6CF44B0-741A-4A51-808D-2BC6A919568B"
	Friend Const enuGraphType_GUID = "D6BFED89-2772-443C-8111-D6CFAA76E627"
	Friend Const enuAITrain_GUID = "8AEEA53A-3E5F-46C0-A5C0-1013BE2DF398"
	Friend Const enuChartType_GUID = "87F4B009-700A-4D69-88A4-98C4D31778FB"
	Friend Const enuDirection_GUID = "3A35D0B1-E742-4641-8655-D0D5F4498E4A"
	Friend Const enuDPConfirmation_GUID = "ED0CFC3B-04E4-422D-9D04-621E48B64977"
	Friend Const enuField_GUID = "2D45BE8F-980A-4AAD-B28A-FA223487EA01"
	Friend Const enuFillStyle_GUID = "AC29B1A8-EEA4-4945-B6ED-1E00F87C2661"
	Friend Const enuKeyMasks_GUID = "DCF753D4-97FF-49DD-9585-0DA643B26F8B"
	Friend Const enuLineStyle_GUID = "3E2AAA99-9CDA-4E74-99A0-1A2EF716D79D"
	Friend Const enuIndicatorType_GUID = "262DD476-FB3A-4C2C-9348-C0C2BDCD32B6"
	Friend Const enuLineFlags_GUID = "81F3CAF8-CFFD-4041-8297-3E65348F4007"
    ''' <summary>
    ''' This block mixes the enu and enum prefixes. They form different identifiers, so
    ''' enumAcceptableSignals_GUID and a name built with the other prefix would refer to different
    ''' constants.
    ''' </summary>
    Friend Const enumAcceptableSignals_GUID = "98C1BF14-3369-4187-8CC8-22CA5C424689"
	Friend Const enumCalculationArrayType_GUID = "69371E94-3C9C-4BE5-AB49-6A0C920D4799"
    Friend Const enumNotifyPriority_GUID = "069B23B8-A5D6-422F-8465-63DAC249627E"
    Friend Const enumRunType_GUID = "A4896561-28ED-48B8-AFB5-91B38FBFD7A4"
	Friend Const enuMode_GUID = "8445D0D5-CFCD-4A1B-A260-658545F4CA6F"
	Friend Const enuMouseButtons_GUID = "E8162AE7-46A9-4C99-9A25-03BF1B6DED4F"
	Friend Const enumShutdownMethod_GUID = "996DAB5B-CEAC-4A64-9CDD-1473C4DD7E38"
	Friend Const enuNeuralNetworkPass_GUID = "78729185-4DFB-46E9-9E34-3F7A4C542ADE"
    Friend Const enuAnalyzedStrategies_GUID = "AC447B49-F1C9-4353-89B5-5E1DF3D4F473"
    Friend Const enuOrderModification_GUID = "ADEF736C-AE3A-493F-8666-3A2EE6E346DC"
    Friend Const enuOrderTransactions_GUID = "0E2B2373-0093-4B25-9B30-090B828281EC"
    Friend Const enuMousePointers_GUID = "BB9C9270-6C88-463D-8A44-665D723FB433"
    Friend Const enumVBAScriptType_GUID = "977024BA-F556-4592-918C-CDDDB2EC6053"
	Friend Const enuNSTimeZone_GUID = "4482DA69-E5FD-42C0-8F28-413AE7CBE54D"
	Friend Const enuParamType_GUID = "A49D461F-9B4F-4A59-9444-476DE180788C"
	Friend Const enuPatternPower_GUID = "38D662B0-0C89-421C-B19F-119A19BB2DB0"
	Friend Const enuPCDChartZone_GUID = "4EBBDB90-0585-4EEF-A0A3-73BFAC5DF62A"
	Friend Const enuPeriodicity_GUID = "0E95A5EA-C005-4EE2-B32D-7890EAF71B06"
	Friend Const enuPlotScale_GUID = "4657C46F-2E68-4406-8E03-8F8095F84D60"
	Friend Const enuPriceScalePosition_GUID = "EF3190C8-8EFD-46F1-994D-C9DDB62F2D54"
	Friend Const enuPriority_GUID = "29C6BFD7-E31C-4279-B55F-094CE24D4FF8"
    Friend Const enuReportTypes_GUID = "D96F5E78-F08B-4095-878E-ACCD8534A36D"
    Friend Const enuPlaceOrderResult_GUID = "C02DDF2A-F19B-4381-B57A-5C56E8CE18E4"
    Friend Const enuPCDDrawMode_GUID = "E8DA136C-E2E4-4AB9-B13F-6D251216152D"
	Friend Const enuPlotType_GUID = "BF7701CA-F0B0-47C0-A0C1-EED7F717ABBA"
	Friend Const enuRecalcChart_GUID = "0DC50289-0B7C-4C9E-898B-D6DA6F4BD795"
	Friend Const enuRTStatistic_GUID = "EBB16AB4-450C-468C-905E-871A08CD59A2"
	Friend Const enuService_GUID = "8910E4E4-F4E3-4035-B986-5B3056932366"
	Friend Const enuSignalSign_GUID = "C5669549-32BF-4508-BF3E-0C229DCE3507"
	Friend Const enuSymbolClass_GUID = "96276CDB-62D0-4E58-908E-2F619DB4734C"
	Friend Const enuSystemClass_GUID = "41604ECA-40D7-4C83-AF16-9CE5AEB9F073"
	Friend Const enuTargetMode_GUID = "C7DB0F51-5024-46BA-BA99-86098D9F5E96"
	Friend Const enuTargetMethod_GUID = "6AA6E3B7-AF05-4985-91A4-77C89E918FFB"
	Friend Const enuFLColumnClass_GUID = "9552C651-B844-45D7-8485-CB1FC2290E83"
	Friend Const enuTradingSession_GUID = "C42C5116-868B-48F2-8A2C-00329A02A8A4"
	Friend Const enuTerm_GUID = "2D918A40-1AE4-432F-8841-95AAB83F7282"
	Friend Const enuSystemSignalsMethod_GUID = "5ED955FE-3D6A-486A-A4EC-9F7C601FEF48"
	Friend Const enuTextAlign_GUID = "CD79801F-346A-432F-99DA-513EAEAFA36F"
	Friend Const enuTrackType_GUID = "C8857CCC-8329-4DE3-A8D4-41B85B25DF37"
	Friend Const enuVotingStrategy_GUID = "6CD5B001-A456-49FF-9192-89AC9F080210"
	Friend Const enuZOrder_GUID = "6C109D28-EA9B-4AF1-AF5E-C0D97631E7FA"
	Friend Const enuOrderTimeFrame_GUID = "28CB8F92-752B-4642-A486-61C8F4039724"
	Friend Const enuPatternDirection_GUID = "A1FAB64B-28CE-49D1-B4DC-708FF60BD2C0"
	Friend Const enuPatternType_GUID = "08AE8FC1-2B98-4BA0-AEFB-75628EFD69C2"
    Friend Const enuPCDPalette_GUID = "3F5C4725-B431-49AE-A90F-F8989AFEBCFD"
	Friend Const enuPCDGraphMode_GUID = "9AB09388-6DB0-48B4-9493-BF828EB307D5"
    Friend Const enuPriceUnit_GUID = "1CF4B32E-7216-4FBD-95CD-649BA23AC52E"
    Friend Const enuTradeSizeUnit_GUID = "9E640583-B285-4348-8C60-E1C0C0CBE0F0"
    Friend Const enuMoneyZoneUnit_GUID = "E0F78B5E-30AC-41D2-BC32-8CCAF171F555"
    Friend Const enuMoneyZoneHistorical_GUID = "8677CF3B-840E-498D-8FD8-B052073850DC"
    Friend Const enuRTStartup_GUID = "12AC38B1-1C3B-45F8-A58D-08FDD4206C5C"
    Friend Const enuSignals_GUID = "0D954800-65F2-4CDD-8107-28D12638D0A1"
    Friend Const enuSymbolType_GUID = "FA75842D-3538-4919-B8ED-FE6B8998F96A"
    Friend Const enuSystemPlotType_GUID = "01B661C8-F1D5-4D2A-94CF-BB1630E97248"
    Friend Const enuTextFormat_GUID = "24112016-3E76-491C-AE60-A7E12DF18313"
    Friend Const enuVBACompileProject_GUID = "027E79B6-62A2-4741-846E-E50ABADB2520"
    Friend Const ScrollDirection_GUID = "E9770527-F2BA-4886-8D2E-DD8E0447EB93"
    Friend Const enuRTStatusCode_GUID = "812FBC30-565C-41FD-A5B6-CDB06A9F5AE5"
    Friend Const enuStops_GUID = "3685C3E7-01D4-44D5-A58A-4119741C735D"
	Friend Const enuSystemPalette_GUID = "ACC8B9E8-88A7-496C-B825-0FAB7FEF95F5"
    Friend Const enuTestPeriodType_GUID = "A7F577A1-F0E9-4E51-9D75-5C0EA320196C"
	Friend Const enuUnitType_GUID = "C79506D2-D94C-4EC0-9534-B9F401342C16"
	Friend Const GivenProperty_GUID = "6F7641AC-FD0A-41CD-B547-D9B6896C2565"
	Friend Const enuGlobalCurrencyIndicator_GUID = "D79BD314-A179-4C7B-8629-44EC4C6724E0"
	Friend Const enuSimulationPeriod_GUID = "1ECE6E33-A6BD-4C11-BF98-BD0EF8D78885"
	Friend Const enuTestPeriod_GUID = "F02075C4-A15D-43C2-9884-D2B0980235DF"
    Friend Const enuSymbolSource_GUID = "335AA148-FC5F-4536-BDE3-2779838D370F"
    Friend Const enuAllocationMode_GUID = "01A9F61D-3927-4597-8F19-8801540A84CD"
    Friend Const enuPositionUnit_GUID = "05284B11-C90C-4BEC-A8A9-CAB71CA83114"
	Friend Const enuCommandId_GUID = "7F4B5CCD-BB76-439F-8F74-89A806FF6454"
    Friend Const enuProfileMode_GUID = "E40FA6A9-D390-412F-AFB1-9494CEB6B3A3"
    Friend Const enuProfileType_GUID = "788D25D0-EE71-430D-BC18-738092A45F14"
    Friend Const enuEntryCalcOptions_GUID = "B5074672-4DCD-4C6A-A62A-CCC88F26E51E"
	Friend Const enuOwnerDrawn_GUID = "E16BF958-B274-4190-A0B1-4442AF2BC0A1"
	Friend Const enuDrawCommand_GUID = "FE8AD93C-4785-4EAB-BDCB-DA3B5C750DB6"
	Friend Const enuScanList_GUID = "F3DBD5DF-CB6F-42CF-8B69-ECB9E6C9B14B"
	Friend Const enuSymbolCommand_GUID = "4CCED98F-2407-4F03-BDC5-4F2D8042082B"
	Friend Const enuSymbolTestPriority_GUID = "133104F1-6449-428A-AD1B-F00E4EA3E45E"
	Friend Const enuProcessRequire_GUID = "C7285AF2-6A88-449C-A8C4-E12823153360"
	Friend Const enuOptionTargetType_GUID = "0B29E7EE-0CA0-42B5-A640-88F38B7A69F0"
    Friend Const enuOptionFinderDirection_GUID = "8C3680A0-AE08-4ED8-91F0-B69C7DED52EB"
	Friend Const enuOptionLabelJustify_GUID = "94E6468F-07E7-4F37-9E53-1000835EBFE4"
	Friend Const enuOptionSearchObjective_GUID = "54C4D1CA-1E12-4BF6-8F4E-7FB6DC5D2199"
    Friend Const enuLegOperator_GUID = "5E69C99B-48A8-4504-9003-633A4CFB3BD4"
    Friend Const enuOptimizationGoal_GUID = "FEC0810C-1866-4FF5-9190-9DA9ECA69FE7"
    Friend Const enuReleaseType_GUID = "D0E61594-6D2B-4A2A-8040-118FB3DBDCE2"
    Friend Const enuLockType_GUID = "AD8E8093-D2D0-45B8-8C73-C08A236382E0"
    Friend Const enuPortSimCompareField_GUID = "53B25388-6515-4FD0-9233-B2C8119639FB"
    ''' <summary>
    ''' Differs from enuPortSimCompareField_GUID on the line above only in prefix and value. Visual
    ''' Basic identifiers ignore case, so also declaring TypePortSimCompareField_GUID in this module
    ''' would clash with this name.
    ''' </summary>
    Friend Const typePortSimCompareField_GUID = "1EA20B03-4EED-4FC8-9CE8-BCC3EC7B2691"

	''' <summary>
	''' A second run of enum IDs with no heading of its own. Grouping is by comment and blank line
	''' only, so these share the module's single scope with the block above, and none of their names
	''' may repeat one already declared.
	''' </summary>
	Friend Const enuAccountType_GUID = "0A738EB5-B97C-4B57-9899-CFF75D2D2CC1"
	Friend Const enuAlertStatus_GUID = "9B12D0F8-EFAC-47FD-9811-74FC7B96C642"
	Friend Const enuAlertType_GUID = "FA807E00-0DF5-46B7-AF7D-41AC9C7B4A4A"
	Friend Const enuAnalysisChangedType_GUID = "322C00C5-F51D-4A3C-9BDF-60995FD9E73E"
	Friend Const enuCheckState_GUID = "EB027A3A-AEF0-4E72-B917-8C2EF561E87B"
	Friend Const enuCommissionReference_GUID = "0F4E19E2-6184-4146-9BB6-800A5626B76E"
    Friend Const enuBadTicksFilter_GUID = "3069CACA-A43C-49E3-BDB1-DDF5512C6008"
	Friend Const enuTemplateTarget_GUID = "39921260-7B00-4322-984A-379B075EFA60"
	Friend Const enuOptionsClass_GUID = "6A8A50FB-72E5-4F62-96DE-A237D3F86BE7"
	Friend Const enuConditionType_GUID = "FD42138B-7DB7-49B3-938B-0C2A00DFB1C6"
	Friend Const enuEntryType_GUID = "02A60C93-DFF4-4EBE-985F-ACCF180159A1"
	Friend Const enuMarketSide_GUID = "C202CA41-9FD3-4C66-8412-B4A4A162433E"
	Friend Const enuFulcrumArmedRule_GUID = "C3C5ECC5-88F7-4230-AEE0-89CC299E7CDF"
	Friend Const enuFulcrumTradeRule_GUID = "C265C1A7-5571-44AE-B303-38A8063A7D47"
	Friend Const enuFulcrumTradeCondition_GUID = "789F891E-2C11-416F-AB6A-CBE460AB5174"
	Friend Const enuFulcrumState_GUID = "6FB3B20E-74F3-4775-9694-AF18FA25E643"
	Friend Const enuPositionType_GUID = "04B38F56-95B6-4520-8FE6-7E554CEDD50A"
	Friend Const enuOrderClass_GUID = "8D5C2DCB-978C-4B3B-B3FC-8FF7056A90D0"
	Friend Const enuOrderAction_GUID = "BF354329-C30D-42AC-928E-1EBC1B43605B"
	Friend Const enuOrderEvent_GUID = "9450AA27-138F-4109-9B1C-4377A222AE5F"
	Friend Const enuOrderType_GUID = "201B59B8-87C6-406D-AAFA-2FC5B13EE6A3"
	Friend Const enuOffsetDirection_GUID = "6CAA669A-A256-4320-864F-FCC1566B7C1A"
	Friend Const enuOffsetUnit_GUID = "B5E16B18-425D-4E81-BFA4-D90BF6490BDD"
	Friend Const enuTradeType_GUID = "94A1B350-4D8B-4324-90B5-9474E381CD76"
	Friend Const enuSDKCollectionType_GUID = "AE420A74-9F5E-4242-B971-05FB52A798FC"
	Friend Const enuTaxType_GUID = "85C1105F-A65B-41E6-A7B5-4D32B104116B"
	Friend Const enuTimeInForce_GUID = "211D46BE-C1D6-4D60-807A-A2AB54CA75CE"
	Friend Const enuTransactionType_GUID = "4CB581E6-DC65-4381-9334-60A820219E60"
	Friend Const enuTSType_GUID = "C3CC51B9-4466-4C07-B76F-AB19D594499D"
	Friend Const enuValidationError_GUID = "42A42D9F-5B66-46F3-95A3-199CD2DEA1C3"
	Friend Const enuVirtualType_GUID = "F2531356-F98F-4DAB-B4E0-31F14586C5FB"
	Friend Const enuVolumeType_GUID = "80449247-630E-4501-A77E-EE81B98B4389"

	' --Type
	Friend Const TypeAccountTransaction_GUID = "9A9A81F2-862D-444E-B681-A054DBFD8D43"
	Friend Const TypeAccountCommission_GUID = "CE363183-90FC-4304-8C99-593504F39EBD"

	Friend Const TypeLevel2Quote_GUID = "1B4BFAAF-107E-44BC-A965-98A28A381C01"
	Friend Const TypeOrderDetails_GUID = "A0B83224-8707-4DDA-A0CE-15B163D599C1"
	Friend Const TypePositionTransaction_GUID = "505B86BE-652C-47A8-B471-3A0EE76BC221"
	Friend Const TypeQuote_GUID = "EF9F4284-AE6A-4156-BB83-093D8CCCA0AD"
	Friend Const TypeTradePlanState_GUID = "B9A21603-1644-4A74-A787-EB5EFCB866FC"
	Friend Const TypeStopInfo_GUID = "C4357FA4-E99C-4B47-8F0B-8EBD530B2FEF"
	Friend Const TypeTSQuote_GUID = "41791B53-5185-410F-812E-0C9FE13C5738"
	Friend Const TSTATS_GUID = "25C7AA96-1E35-498A-AA1D-C8955B106873"
	Friend Const tTrendLine_GUID = "108F3A9E-591C-4F05-BEAC-4B935AB2A738"
    Friend Const TypeOrderRec_GUID = "0D3D9CF6-F2AD-4FA1-B6AD-A4579FAD294F"
    Friend Const TypePatternData_GUID = "0B8093AA-3B9F-4F38-ACBC-4F1603661771"
    Friend Const TypePlotTemplate_GUID = "B3D894C8-0B9C-4705-8656-1EAD39354FF2"
    Friend Const TypeSymbolInfo_GUID = "0C71BD0E-9EF1-4DD4-A3A8-60B7E01D1359"
    Friend Const TypeResult_GUID = "F48CD763-2891-4542-A9E3-F93EC9839EF3"
    Friend Const TypePatternResult_GUID = "A0CD20B6-FFD1-4771-ACDF-7D99118688B2"
    Friend Const TypeAnalyzeSettings_GUID = "B150E00D-4F85-4691-A353-253F1073774E"
    Friend Const tSymbol_GUID = "F8221293-ED2A-427B-A77C-0BE76DB7F2CE"
    Friend Const TypeSysStats_GUID = "05EA1E4A-3454-486A-93C9-4524B3F50EF4"
    Friend Const TypeTradeCommissions_GUID = "2C214FCC-5EEB-4EA3-9769-3BD73C90061B"
    Friend Const TypeProfitBaseFields_GUID = "015A357F-4955-4042-82A7-5F0690CF6057"
    Friend Const TypePlaceOrderDetails_GUID = "CFCD8308-7FAB-4E0A-B6E0-5A689C6FD41C"
	Friend Const TypeExitInfo_GUID = "8789AA18-3DB3-4FD3-9483-B3A2C4A52278"
    Friend Const TypePositionInfo_GUID = "632A9080-E435-4F92-9B04-ABA774A638BF"
	Friend Const TypeThrottleTrade_GUID = "A53FDEC6-DE79-4D53-85F0-395FE308E086"
	Friend Const TypeSimulationParams_GUID = "3D9AE6B0-827F-497C-A055-39528DA86982"
    Friend Const TypeStrategyFinderSettings_GUID = "8097FB77-F902-428C-94BA-678CFA1E9E13"
    Friend Const TypeStrategyRecord_GUID = "D5CD7FD7-C66B-44D8-9C85-3B30C3F8EE2D"
    Friend Const tScale_GUID = "749AA100-D062-46F2-A70C-DE39CD48919F"
    Friend Const TypeUserScale_GUID = "A8A97E9C-F173-4F00-A5BD-2B2031115F98"
    ''' <summary>
    ''' An enum ID listed under the Type heading. Several others follow, along with names using the
    ''' t, T and t_ prefixes. The heading groups entries loosely, and the name is the better guide
    ''' to what each value identifies.
    ''' </summary>
    Friend Const enuGroupVotingMethod_GUID = "A3A6FB6F-E8FE-4F7D-B2A8-73459EE37412"
    Friend Const TypeGroupTraderSettings_GUID = "4B28360C-BACC-4C32-BE93-BB2D6F00AE32"
    Friend Const enuTrendlineLineProp_GUID = "0E85DA0F-1B5C-45CA-93A6-29517053C856"
    Friend Const enuTrendlineProp_GUID = "9D808F7A-9193-4ED3-8A6C-E1B6B0BD151C"
    Friend Const enuFulcrumProp_GUID = "2F15482E-A4CF-4106-B5EA-4C1C62C2C147"
    Friend Const TypePoint_GUID = "D798E206-BFCA-4116-A910-7126C28CD04D"
    Friend Const t_RTFieldChange_GUID = "5CAF442D-C22A-4D0C-BD5C-9C9D28A51E18"
    Friend Const TypeBarInfo_GUID = "FD8B71B5-C1F2-46CA-8C62-5775966F9611"
    Friend Const TypeQuoteInfo_GUID = "54393189-B2E2-4815-87A1-D05781CDCDDC"
	Friend Const enuChartSpeed_GUID = "5A70863B-4C1D-4E47-BEDF-C0E4D05030CD"
	Friend Const enuTradeTypes_GUID = "F8D51A2B-CFC7-4E48-B3C1-28306FED04AC"
	Friend Const enuListRunOptions_GUID = "ABD2E2A4-4C74-4E05-86C7-832DC58786C0"
    Friend Const enuStrategyExitType_GUID = "B16A63D1-C03B-47A7-89C2-4A2ABF432803"
    Friend Const enuStrategyOptimizationType_GUID = "3C72BFA9-A9F5-4239-B56F-DAFAE3DA62C7"
    Friend Const TypeHotStrategyFinderSettings_GUID = "BE682B2B-BD36-41E2-9D8F-F46C09F30960"
    Friend Const TypeHotStrategyFinderStats_GUID = "905ACD67-B71C-4FD9-87BB-585F18D2DCC1"
    Friend Const TypeHotStrategyFinderResults_GUID = "BEDE8775-571B-42FC-9203-C7B2C1AE08AF"
    Friend Const TypeHotStrategyFinderBin_GUID = "A35DB963-BA81-4C19-934C-54EAC141AB40"
    Friend Const TypeHotStrategyFinderRunResults_GUID = "3C214477-F0AA-4429-80EB-CBD4E14FD1FD"
    Friend Const enuPivotPointType_GUID = "C3212F64-8868-4589-A67B-AC9431B1F06F"
    Friend Const TypeSortRecord_GUID = "69CDD487-7A43-42CA-8F8F-020D4FFC2C69"
    Friend Const enuSortType_GUID = "E6FEE784-F7B2-4873-9212-F3DCD9A22B87"
    ''' <summary>
    ''' Class IDs with a C prefix also sit in this Type list. Since every value is a plain string,
    ''' the prefix is the only hint of the kind of entity each constant names.
    ''' </summary>
    Friend Const COrderStrategy_GUID = "BB0D5232-9C75-4046-B894-8AF78892BDFB"
    Friend Const COrderTradePlan_GUID = "C43952E8-13E0-4967-8E1C-4B24D36A2E5C"
    Friend Const CEquityParameters_GUID = "64612401-ADC1-4B4E-9E26-DE1E90981506"
    Friend Const CEquityOrder_GUID = "81BE0DDB-B4B6-45F2-8C53-5554B3A4E9EF"
    Friend Const CEquityStatistics_GUID = "91CEC838-892B-4C6F-98EF-493F7D9FE549"
    Friend Const CEquityRunDetails_GUID = "A74DC04B-5C21-4B2B-847D-5246B743FDA9"
    Friend Const enuPrice_GUID = "95298EE5-4006-4070-A133-8F61BD8BAC43"
    Friend Const enuFLGrid_GUID = "D8742608-C875-4C59-AB80-6551069D3915"
    Friend Const enuDeleteData_GUID = "40E383F3-5868-4B11-A01A-9897CA3EC9E9"
    Friend Const TypeCCSymbol_GUID = "E1120D81-D01D-45D3-A6C5-5373F213F3DA"
    Friend Const enuSignalAlertDirection_GUID = "5E3F2301-2FCF-4C27-86E4-ED975339D342"
    Friend Const TypePatterinfo_GUID = "31CD4D9A-B1A0-4872-A689-1932577522AF"
	Friend Const enuImportType_GUID = "BC9B144B-81C8-47C3-BB62-7D58E7CB8DC1"
    Friend Const enuPitchforkProp_GUID = "AFD475B3-498F-43D2-BCD2-B995DB7AD520"
    Friend Const enuOutRangeProp_GUID = "2CC62D4D-28E6-43EA-95CE-B24EB4282DB2"
	''' <summary>
	''' Ends in _Guid, not _GUID. The compiler treats both spellings as the same identifier, so code
	''' may write either. Adding a TypeOptionCurvesInfo_GUID beside it would be a duplicate
	''' declaration.
	''' </summary>
	Friend Const TypeOptionCurvesInfo_Guid = "0C4AB5A9-063F-4DB5-9F44-8A5C8004F8D3"
    Friend Const TypeTradePlanStateOrder_GUID = "DA4C2531-2073-427D-BA55-0A1E2F46A7DD"
    Friend Const TypeTradePlanStateVirtual_GUID = "1F08ACD8-9877-46BA-BD29-7857D709E428"
    Friend Const TypeTradePlanStateFulcrum_GUID = "A0B38BD7-6654-4AE3-A4D7-18C0B42D1772"
    Friend Const enuHigherTimeframesMethod_GUID = "2E2E0090-AF97-4C48-BC70-38EF3B95AF99"
    ''' <summary>
    ''' References must use this name exactly as spelled, including its leading letters. Only letter
    ''' case may differ.
    ''' </summary>
    Friend Const eenuPasteSymbolsAction_GUID = "1426F71A-2EC1-4666-B2C5-0109F54962E2"
    Friend Const enuOptionType_GUID = "9BC1B2D3-686D-4433-81FD-3C75433AB994"
    Friend Const enuModelingDataUpdate_GUID = "4870BCBF-D446-4D85-87BE-2EDEABB87227"
    Friend Const enuNTBCalcPrice_GUID = "0DC8B724-EE66-4405-8E71-5FBFFDF54958"
    Friend Const enuEventPriority_GUID = "7DA8C018-6954-4923-986A-57F6B7D5195B"
    Friend Const enuSectorPlacement_GUID = "EAB13365-5277-4339-8F6D-42F27436B8DD"
    Friend Const enuTimeframeMethod_GUID = "16DB995D-69D4-4403-B0A1-A404BA85E47D"
    Friend Const enuTimeframe_GUID = "6F8824B0-12AB-46D0-A58F-AE24BEE27976"
    Friend Const enuCysaTroField_GUID = "F483EFD1-13DB-42C7-B629-4B09009937B9"
    Friend Const enuSeasonalityPeriodicity_GUID = "A71881BD-FB8E-4DB0-9D23-FC450CAD564D"
    Friend Const enuSeasonalityFloatingPeriod_GUID = "F1D543DE-AAD7-4881-9E8F-B8047B231ECF"
    Friend Const enuFundamentalHistoricalField_GUID = "9188831F-C5E5-4BF6-B805-6AD3EE885162"
    Friend Const enuOptionsSimData_GUID = "FAC5BB79-31C1-4869-AA88-0E0F014927ED"
    Friend Const enuLeverageMode_GUID = "A3E4FCD9-1B94-4898-B163-7746A3A95D1B"
    ''' <summary>
    ''' A new type ID appended here only has to keep its name unique within the module. The compiler
    ''' checks names for duplicates but never checks whether two constants hold the same value.
    ''' </summary>
    Friend Const TypeCysaTroSymbol_GUID = "7F1B78EA-DDDB-4CFF-AB6C-644648B8201A"


    ' --Controls
    Friend Const ctlBase_GUID = "A44519E7-BE2D-4D1B-B61D-1FF6D1EB685A"
    ''' <summary>
    ''' Guid.Parse and New Guid(String) accept this string as it stands. Guid.ToString returns
    ''' lowercase hex, so comparing such output with these uppercase constants needs a
    ''' case-insensitive comparison, for example String.Equals(a, b,
    ''' StringComparison.OrdinalIgnoreCase).
    ''' </summary>
    Friend Const ctlNSListViewExtended_GUID = "EF4B150C-BB69-455C-8ABF-C37E4E3B85A6"
    Friend Const ctlVB6UserControlBase_GUID = "932A03EE-31DB-4208-96D3-760DDAE35008"


    ' --Classes
	Friend Const CEntryDetails_GUID = "7B3EC891-582A-4C85-8CA8-E5EBCA28B214"
    Friend Const CChromosome_GUID = "A68BD5ED-3CF7-4306-998F-8308647A91C8"
    Friend Const CPNFBox_GUID = "D5A9EC03-9252-47FC-9213-9FCB4C34FBD1"
    Friend Const CPNFColumn_GUID = "33B9BF20-50DB-4310-BFCD-A93C4486A138"

    ' --Forms
    Friend Const frmBaseClassID = "307D128F-2ECD-4997-8D16-1F47A702DD29"
    ''' <summary>
    ''' frmBase has three distinct values, for class, interface and events. These line up, in that
    ''' order, with the three string arguments that ComClassAttribute takes.
    ''' </summary>
    Friend Const frmBaseInterfaceID = "DC969E38-3F2D-4404-9AC8-A68965903300"
    Friend Const frmBaseEventID = "B92D13A2-2CA0-4807-9A5F-43C39ABC8DC5"


    'The following GUIDs were moved to this assembly from other VTApp assemblies so all VTApp assemblies don't have to be GUIDed with the same value as DataObjectsVB6 (= IOptionable_GUID)
    Friend Const IWorldManager_GUID = "6E29E556-FD00-4B5B-A1EF-7A1CD5171784"
    ''' <summary>
    ''' Its value differs from the other module-base IDs listed, IMoneyZoneModuleBase_GUID and
    ''' ISeasonalityModuleBase_GUID. A shared value would make two entries indistinguishable
    ''' wherever they are looked up by GUID.
    ''' </summary>
    Friend Const IPairTraderModuleBase_GUID = "7F288C76-BFCC-4BB4-AC16-82C0BD06971A"
    ''' <summary>
    ''' This list interface is separate from ILanraFen_GUID and has its own value.
    ''' </summary>
    Friend Const ILanraFenList_GUID = "6F2647A5-4252-49D8-A8F3-3041BE1F221F"
    Friend Const enuOmniScanListType_GUID = "1564BF7A-1CF4-4B1B-8038-565662F86420"
    Friend Const IStrategyRunnerManager_GUID = "A79DCDE3-4F25-4CC2-9BCC-6A25F043EA63"
    Friend Const IStrategyRunnerSubscriber_GUID = "729F4B87-4649-48DD-86F4-81689B7A7B3D"
    Friend Const IVotingEngineLib_GUID = "461577DA-EF8E-43D6-B827-8F414AA587F1"

    ''' <summary>
    ''' Follows the same class, interface and event triple as frmBase, with three values of its own.
    ''' Copying the frmBase set here would give both forms identical identifiers.
    ''' </summary>
    Friend Const frmMsgBoxClassID = "D98DE030-DA23-4EA0-8379-DAA10678570D"
    Friend Const frmMsgBoxInterfaceID = "225AAE49-1EAD-4DD4-9C39-474AC64358CF"
    Friend Const frmMsgBoxEventID = "B3CD92C1-4B24-4566-9615-C8672C944CD8"

    ' --Class TypePatternSystemInfo
    Friend Const TypePatternSystemInfo_GUID = "0B3C0BE2-C6BF-4AB1-AB33-A1397E31474C"

End Module
