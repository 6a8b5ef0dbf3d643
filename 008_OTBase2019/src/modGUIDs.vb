Option Strict Off
Option Explicit On

''' <summary>
''' This module holds fixed COM identity strings, as Const so that attribute arguments can use them.
''' Attribute arguments must be compile-time constants, so these cannot become ReadOnly fields. Once
''' a component has been registered or compiled against a value, that value must never change. COM
''' matches on the GUID alone, so an edited value makes every existing client stop finding the type.
''' </summary>
Module modGUIDs
	
	''' <summary>
	''' This is the assembly-level ID, kept separate from every type ID below. Two entries in this
	''' module must never share a value, or two registrations would collide under one key.
	''' </summary>
	Friend Const ASSEMBLY_GUID As String = "AB7AB966-C5C9-4118-A5A4-CE1785BEB83B"
	
	''' <summary>
	''' A ClassId and InterfaceId pair for one class. The class and its interface need two different
	''' GUIDs because COM registers them under separate keys.
	''' </summary>
	Friend Const CBaseLibClassId As String = "897DD8B0-C2CB-4BCA-8FC2-97F9CD4D179B" 'ClassId (not generated in VB6)
	Friend Const CBaseLibInterfaceId As String = "812FDA02-7722-4B14-B816-98F407244442" 'InterfaceId (not generated in VB6)
	''' <summary>
	''' Each interface below has its own GUID. Any new interface needs a freshly generated value,
	''' never one copied from a neighbouring line.
	''' </summary>
	Friend Const INSVotingSignalsGUID As String = "E6B0D6C9-C4B1-4A12-AA4B-BE2FA1C2A0A1" 'InterfaceId (not generated in VB6)
	Friend Const INSVoteLineGUID As String = "DF390604-D957-4849-9D03-35FA06AAD056" 'InterfaceId (not generated in VB6)
	Friend Const INSIndicatorGUID As String = "79E42A98-E0F2-4C21-A8C5-BEFE5559436A" 'InterfaceId (not generated in VB6)
	Friend Const INSStopInfoGUID As String = "5C54F88A-09AE-4101-B607-1F5C4329FD58" 'InterfaceId (not generated in VB6)
	Friend Const INSStrategyBlockGUID As String = "AB81415F-D590-4F78-ACF8-31068F842338" 'InterfaceId (not generated in VB6)
	Friend Const INSMeasureGUID As String = "B7A9F0F0-FA5B-4C0F-BF46-B170C90C6ACB" 'InterfaceId (not generated in VB6)
	Friend Const IOTSystemGUID As String = "9574242B-376A-4971-ADE0-56554310E7A4" 'InterfaceId (not generated in VB6)
	Friend Const INSStopsGUID As String = "17A9184F-5D6B-452F-88AF-B498577F7C4D" 'InterfaceId (not generated in VB6)
	Friend Const INSSDKTestingGUID As String = "B14D3840-6E2E-4FFA-8A18-C6535D156011" 'InterfaceId (not generated in VB6)
	Friend Const INSAnalyzeNotifyGUID As String = "275AF47D-7792-4D4B-9259-F7A7699348C9" 'InterfaceId (not generated in VB6)
	Friend Const INSDataNotifyGUID As String = "475DA112-A68F-4F4A-845E-E4B926B9C2A0" 'InterfaceId (not generated in VB6)
	Friend Const INSCalculationsGUID As String = "47F4052B-FE06-476B-96C0-4C2B7B133388" 'InterfaceId (not generated in VB6)
	Friend Const INSMouseGUID As String = "780128DC-DFEB-45E5-AE8F-931AE8D5E1F6" 'InterfaceId (not generated in VB6)
	Friend Const INSMouseCBGUID As String = "C52FBC5D-12DA-4DE4-8F01-5F92D5556DBD" 'InterfaceId (not generated in VB6)
	Friend Const INSMouseFormGUID As String = "E4185CAD-3713-41D7-BEAC-A67C5AA5AD1C" 'InterfaceId (not generated in VB6)
	''' <summary>
	''' The value stays in the 8-4-4-4-12 hex form with no braces, which is the form the
	''' GuidAttribute string argument takes.
	''' </summary>
	Friend Const INSLoadSaveGUID As String = "E88F7C74-C065-4696-8BB2-3922872DBAB9" 'interfaceID of the interface INSLoadSave
	Friend Const IOTTestingGUID As String = "F2753F0B-3286-4E6B-9E3F-8D8EB84614F2" 'InterfaceId (not generated in VB6)
	''' <summary>
	''' There is no trailing note here, but the rule is the same: this is a fixed identity that
	''' other components depend on.
	''' </summary>
	Friend Const IOTVBAScriptNotifyGUID As String = "66A7E956-D914-4BD4-8267-485C97394275"
	Friend Const IOTWalkForwardGUID As String = "2483655F-F31A-4AC1-BF23-25DD924397F7" 'InterfaceId (not generated in VB6)
	Friend Const INSBrokerCommGUID As String = "D30E55E7-FCCA-456C-879D-0D5499CB3992" 'InterfaceId (not generated in VB6)
	Friend Const IOTDPMgrGUID As String = "C8D9A3E3-17E6-42A0-9488-4160471F0055" 'InterfaceId (not generated in VB6)
	Friend Const INSSymbolGUID As String = "5F365CB8-B854-4AB2-B236-40FE92B03A67" 'InterfaceId (not generated in VB6)
	''' <summary>
	''' IOTCot and IOTCOTCommodityData differ only in letter case in their names. Their GUIDs are
	''' distinct values, and those values, not the names, keep the types apart.
	''' </summary>
	Friend Const IOTCotGUID As String = "98AF3FD4-9527-4833-9B8C-E79612CC39D4"
	Friend Const IOTCOTCommodityDataGUID As String = "C7E18D13-F42F-4F9C-A158-6390BCD97D1E"
    Friend Const IOTSeasonalityDataGUID As String = "62A4033E-98EA-4DF3-8ED0-D07748FE5896"
    Friend Const INSDPGUID As String = "8F7CA461-4987-4F9E-AC61-CB04C9D98E35" 'InterfaceId (not generated in VB6)
	Friend Const INSDisplaySettingsGUID As String = "E5D86ED3-9EF7-4C0C-A935-8FCA4727C930" 'InterfaceId (not generated in VB6)
	Friend Const INSPlottableGUID As String = "C61E2D2B-1DA5-442D-B899-D052817F187F" 'InterfaceId (not generated in VB6)
	Friend Const INSPlottableSettingsGUID As String = "8F19C88C-65EB-404C-94FA-A79CBAD604F3" 'InterfaceId (not generated in VB6)
	Friend Const INSINIGUID As String = "E718A554-DB1E-4B74-BD19-8124FFDA8780" 'interfaceID of the interface INSINI
	Friend Const INSIndicatorLibGUID As String = "7DC359D5-603D-4A04-96BC-D09EFC3A0527" 'InterfaceId (not generated in VB6)
	Friend Const IOTRTDataGUID As String = "1B5D3935-E170-426C-9DF7-9FB5D6716343" 'interfaceID of the interface IOTRTData
	Friend Const IOTDataNotifyGUID As String = "C22BA8CA-1A1B-46C3-BAC2-1A6C82E172BC" 'interfaceID of the interface IOTDataNotify
	Friend Const IOTDataNotifyTicksGUID As String = "C930E65E-8095-4298-9EEA-14F20D916CF2" 'interfaceID of the interface IOTDataNotifyTicks
	Friend Const IOTDPGUID As String = "74F7B74A-D2E3-4EE6-A640-AA3C55477486" 'interfaceID of the interface IOTDP
	Friend Const INSTradePeriodPCGUID As String = "DF202382-50C4-46BF-BBE6-B145DC42EC07" 'interfaceID of the interface INSTradePeriodPC
	Friend Const IOTGraphGUID As String = "93684AAA-DB75-48F7-A4D8-8FE3D1DFF8ED" 'interfaceID of the interface IOTGraph
    Friend Const IOTGraphManagerGUID As String = "56111D62-67CA-42BC-8EE5-270DD103603D" 'interfaceID of the interface IOTGraphManager
    Friend Const IOTCollectionGUID As String = "31BF9E1C-E77A-4938-A425-C2539ABAF4B0" 'interfaceID of the interface IOTCollection
	Friend Const IOTPictureGUID As String = "F1F37B48-D218-4701-8D30-336F7E7DF9C1" 'interfaceID of the interface IOTPicture
	Friend Const IOTSystemPlotGUID As String = "A5CBAF89-9B0F-468E-BB67-3970A75C697A" 'interfaceID of the interface IOTSystemPlot
    Friend Const IOTSystemPlotExGUID As String = "1EDC0569-9BFB-4DB6-ACBA-0F571C097ACB" 'interfaceID of the interface IOTSystemPlotEx
    Friend Const IOTSignalsGUID As String = "17B215D1-8F54-4315-9C61-A2FFD531E496" 'interfaceID of the interface IOTSignals
    Friend Const IOTSignalsExGUID As String = "E6999FCC-B7C7-4498-B2A7-BEAFA002E0DB" 'interfaceID of the interface IOTSignalsEx
    ''' <summary>
    ''' IOTDownload and IOTDownloadV2 keep separate GUIDs. A changed interface gets a new ID, so
    ''' clients built against the first one can still bind to it.
    ''' </summary>
    Friend Const IOTDownloadGUID As String = "22B48D5C-3CED-4B3E-AD65-A1A2F18F49BF"
    Friend Const IOTDownloadV2GUID As String = "7EBBDFF0-3673-4198-8D0E-054EFA35B127" 'interfaceID of IOTDownloadV2
    ''' <summary>
    ''' IOTProcess, IOTProcessStatus and IOTProcessV2 are three separate identities. Merging any two
    ''' of them would make COM treat different interfaces as one.
    ''' </summary>
    Friend Const IOTProcessGUID As String = "339D61E5-84A5-4CF0-8DE9-C760E26E4137" 'interfaceID of the interface IOTProcess
    Friend Const IOTProcessStatusGUID As String = "4333DBB7-6384-43F7-A298-2AE2BEA5B844"
    'NOTA: used to be called IDownloadData
    Friend Const IOTProcessV2GUID As String = "821F122B-5B27-4420-81FE-5FA8A30553A0" 'interfaceID of IOTProcessV2
	''' <summary>
	''' Like the other V2 entries, this has its own GUID, separate from any earlier real-time
	''' interface.
	''' </summary>
	Friend Const IOTRealTimeV2GUID As String = "5A638106-A85B-43E4-84E5-ADBEE7CDD17E" 'interfaceID of IOTRealTimeV2
	Friend Const IOTRealTimeClientGUID As String = "71C667F1-5C65-4526-828B-38046AD08239" 'interfaceID of the interface IOTRealTimeClient
    Friend Const INSTimeZoneMgrGUID As String = "2B6DDDE4-B431-4C7E-A453-89DE3F389AA5" 'interfaceID of the interface INSTimeZoneMgr
	Friend Const INSTimeZoneGUID As String = "D5EF94AE-F59E-4300-86E6-C9CD0B03CD49" 'interfaceID of the interface INSTimeZone
	Friend Const INSChartGUID As String = "C975A3C5-A64E-47F6-B510-91E8B6ECCE4B" 'interfaceID of the interface INSChart
	Friend Const INSChartMenuEventsGUID As String = "65C73D32-351C-47D8-9F7D-339A3BDA6355" 'interfaceID of the interface INSChartMenuEvents
	''' <summary>
	''' Enumerations carry GUIDs too. They share one ID space with the interfaces, so an enum ID
	''' must not repeat any interface or class ID.
	''' </summary>
	Friend Const enuChartRightClickGUID As String = "9F4D1651-E2A7-4A43-AD6A-854552EB429F"
	
	''' <summary>
	''' From here on, names use a _GUID suffix instead of a GUID ending. Only the constant name
	''' differs; the identity rules are unchanged.
	''' </summary>
	Friend Const IAccount_GUID As String = "22AA64DE-8E0D-4ED1-BCA8-7884468157C2" 'interfaceID of the interface IAccount
	Friend Const IAccountCollection_GUID As String = "306D7622-CFFE-4FF1-B5C9-320FC4201539" 'interfaceID of the interface IAccountCollection
	Friend Const IAccountEventsNotify_GUID As String = "B6753353-A617-4333-B9F6-6CE537D2C835" 'interfaceID of the interface IAccountEventsNotify
	Friend Const IAlert_GUID As String = "95F41036-6D17-498F-8E2D-6309E29A1A8C" 'interfaceID of the interface IAlert
    Friend Const IAlertManager_GUID As String = "3F3ACEBD-A541-4AFE-8A24-CFB70462F6C1" 'interfaceID of the interface IAlertManager
	Friend Const IAlertNotify_GUID As String = "9BC856E9-5505-40C8-8035-D76563B048C3" 'interfaceID of the interface IAlertNotify
    Friend Const IFulcrumNotify_GUID As String = "D153361B-0797-432C-9D7B-B4D72D7F3CB2" 'interfaceID of the interface IFulcrumNotify
    Friend Const IAnalyze_GUID As String = "5DBA546F-B28F-4BE9-A352-7B2721324AD2" 'interfaceID of the interface IAnalyze
    Friend Const IAnalyzeManager_GUID As String = "6EF22251-BA24-40D9-8A9A-CE839A9902AE" 'interfaceID of the interface IAnalyzeManager
	Friend Const IBrokerClient_GUID As String = "522D43EE-7B98-417A-B5E1-FC12FEF7E6B4" 'interfaceID of the interface IBrokerClient
	Friend Const IBrokerClientCollection_GUID As String = "8865FA04-903E-463F-B0FE-2F70D3B5DEC8" 'interfaceID of the interface IBrokerClientCollection
	Friend Const IBrokerEventsNotify_GUID As String = "F8F20755-E208-4E39-820F-ABAA2421F9A6" 'interfaceID of the interface IBrokerEventsNotify
    Friend Const IBrokerManager_GUID As String = "B1A97CB9-97BC-4DCF-BFEA-F73318010FF8" 'interfaceID of the interface IBrokerManager
    Friend Const ICIDE_GUID As String = "8828D7EC-E157-4115-B648-0DDAE9DAE170" 'interfaceID of the interface ICIDE
    Friend Const ITelvoDexager_GUID As String = "7828253C-4073-40D8-B2E3-D50820B991CA" 'interfaceID of the interface ITelvoDexager
    Friend Const IGameControl_GUID As String = "F159A2DA-B053-480A-A4E0-79CB774828BF" 'interfaceID of the interface IGameControl
	Friend Const ILabControl_GUID As String = "FCC6B31A-97BF-45B8-BC94-05A1D8666E44" 'interfaceID of the interface ILabControl
	Friend Const INSBrokerage_GUID As String = "DC123099-FEC6-44F9-BC86-8E364600635D" 'interfaceID of the interface INSBrokerage
	Friend Const INSCollection_GUID As String = "10E13685-A998-4869-B94A-28407A83084F" 'interfaceID of the interface INSCollection
	Friend Const INSGenericCallback_GUID As String = "DC075729-9E8B-4A82-8B72-F6E2C373D00C" 'interfaceID of the interface INSGenericCallback
	Friend Const IOrder_GUID As String = "6C0DECD9-4EC6-4146-91DA-376609C48231" 'interfaceID of the interface IOrder
	Friend Const IOrderNotification_GUID As String = "8235C434-BC16-4172-B186-DC8C519E0E36" 'interfaceID of the interface IOrderNotification
	Friend Const IOrderNotificationCollection_GUID As String = "020A4F23-5336-417E-862A-6A16D33BB36C" 'interfaceID of the interface IOrderNotificationCollection
	Friend Const IOrderSupport_GUID As String = "F58CE4CE-7AFD-4F94-B4C4-0137F72259AF" 'interfaceID of the interface IOrderSupport
	Friend Const IOrderCollection_GUID As String = "C441129C-E90A-4D52-9184-01856F04B6F1" 'interfaceID of the interface IOrderCollection
	Friend Const IOrderEventsNotify_GUID As String = "A7EF8566-7FD9-4D2A-8D0D-C9926107E2BB" 'interfaceID of the interface IOrderEventsNotify
	Friend Const IOrderHistoryList_GUID As String = "A567620E-AF55-4178-BD87-303798A967F1" 'interfaceID of the interface IOrderHistoryList
	Friend Const IOTAnalyzeNotify_GUID As String = "C56E412F-86C7-4FE9-8E01-9195B78C28F3" 'interfaceID of the interface IOTAnalyzeNotify
	Friend Const IOTGraphNotify_GUID As String = "E5306096-4ABB-4F1F-85FE-567052FADB9C" 'interfaceID of the interface IOTGraphNotify
	Friend Const IOTLanbeTro_GUID As String = "DDC10337-368A-4712-972F-D34533953A91" 'interfaceID of the interface IOTLanbeTro
	Friend Const IOTUIDataServer_GUID As String = "92F01922-28BE-41BA-8F37-DF07B076E009" 'interfaceID of the interface IOTUIDataServer
	Friend Const IOTUtility_GUID As String = "FBFEFBC8-D8BA-42FA-86D1-8E8A28438B4F" 'interfaceID of the interface IOTUtility
	Friend Const IOrderNotificationEventsNotify_GUID As String = "8C98B26F-14EA-4F13-B079-40FF879B43DB" 'interfaceID of the interface IOrderNotificationEventsNotify
    Friend Const IPosition_GUID As String = "75999BC1-B7C1-412D-A8B4-18E20DDF5A4D" 'interfaceID of the interface IPosition
    Friend Const IPositionManager_GUID As String = "79B6FA43-C3B5-4A7A-A247-E836741B582F" 'interfaceID of the interface IPositionManager
	Friend Const IPositionCollection_GUID As String = "3FA5578D-7D24-401A-A6FD-788EEEB0D907" 'interfaceID of the interface IPositionCollection
	Friend Const IPositionHistCollection_GUID As String = "9F462AD4-4FC5-46CA-A61B-9F3A2A45B977" 'interfaceID of the interface IPositionHistCollection
	Friend Const IPositionEventsNotify_GUID As String = "5AB6AEDE-0FB5-4504-952D-1F4F98C43DDC" 'interfaceID of the interface IPositionEventsNotify
	Friend Const IQuoteEventsNotify_GUID As String = "BED8475C-2D13-4C32-8AF3-839644A222B1" 'interfaceID of the interface IQuoteEventsNotify
    Friend Const IQuoteManager_GUID As String = "740B1EAC-EFCD-4F0B-8958-A50BBC80BF59" 'interfaceID of the interface IQuoteManager
    Friend Const IRoute_GUID As String = "81D01CB7-88F5-497B-AFF5-34CB5039351B" 'interfaceID of the interface IRoute
	Friend Const IRouteCollection_GUID As String = "BCD887AF-E57B-41AB-ADEC-04CC80B9965B" 'interfaceID of the interface IRouteCollection
	Friend Const IRTManagerEvents_GUID As String = "7458BFE1-29CD-4746-9389-7CA5650B2FAC" 'interfaceID of the interface IRTManagerEvents
    ''' <summary>
    ''' IFulcrum, IFulcrumManager and IFulcrumNotify each keep their own ID, even though they sit in
    ''' different parts of this list.
    ''' </summary>
    Friend Const IFulcrum_GUID As String = "D5491F9E-7921-4D4C-8B6A-D32C55736882" 'interfaceID of the interface IFulcrum
    Friend Const IFulcrumManager_GUID As String = "BCB618EB-5064-4C50-B14E-AF034416BE51" 'interfaceID of the interface IFulcrumManager
    Friend Const IMoneyZoneModuleBase_GUID As String = "EE6CEC5B-3D8F-49DF-8768-C0E4D7F17059" 'interfaceID of the interface IMoneyZoneModuleBase
    Friend Const ISeasonalityModuleBase_GUID As String = "40B01397-2C33-45DA-BBC5-D63224F3FFC9" 'interfaceID of the interface ISeasonalityModuleBase
    Friend Const ITradeCondition_GUID As String = "941F9E5B-053D-455D-BB26-AB8D1B6F218B" 'interfaceID of the interface ITradeCondition
    Friend Const ITradePlan_GUID As String = "1603D404-2A4F-4F4D-B6E4-D5F60135EAED" 'interfaceID of the interface ITradePlan
    Friend Const ITradePlanTemplate_GUID As String = "B87C0810-34A1-4C16-A405-DB7615580815" 'interfaceID of the interface ITradePlanTemplate
    Friend Const ITradePlanManager_GUID As String = "1600C867-2177-4E6E-9794-018782FCDE92" 'interfaceID of the interface ITradePlanManager
    ''' <summary>
    ''' This enum ID sits among the trade-plan interface IDs. Where it appears in the list does not
    ''' matter; only its uniqueness does.
    ''' </summary>
    Friend Const enuInvestmentMethod_GUID As String = "7E2FCAAC-4CB2-4443-BFFF-2C27C09DD0A6"
    Friend Const ITradePlanOrder_GUID As String = "2AE9EF4B-B78D-411E-ADBD-DDBB500BF96E" 'interfaceID of the interface ITradePlanOrder
    Friend Const ITradePlanState_GUID As String = "544D9278-099C-4C5C-9C76-3AF3026AD23D" 'interfaceID of the interface ITradePlanState
    Friend Const ITradeStep_GUID As String = "CBAC0F2E-C527-4A7A-AD6F-F2B0912677C3" 'interfaceID of the interface ITradeStep
    Friend Const IMultiLeg_GUID As String = "CA6D40DD-0071-4F6C-89C9-F1188BEDB2C3" 'interfaceID of the interface IMultiLeg
    Friend Const ITradePlanEventsNotify_GUID As String = "27F8C05C-D496-4912-B39D-1A70C6411B78" 'interfaceID of the interface ITradePlanEventsNotify
    Friend Const IWindowInfo_GUID As String = "98438D14-3B43-4CA6-98DF-234E2FF63083" 'interfaceID of the interface IWindowInfo
    Friend Const IDataStoreResult_GUID As String = "2B6C6F2D-2747-43FE-AB01-826FEA50EB13" 'interfaceID of the interface IDataStoreResult
    ''' <summary>
    ''' There is no trailing note, but this is still a fixed identity. Editing the value has the
    ''' same effect as for any commented entry.
    ''' </summary>
    Friend Const IProfitData_GUID As String = "132A4636-64B3-43D9-931D-4FF5035D660E"
    Friend Const ICommandProcessor_GUID As String = "F95AF1A4-1554-49CC-9C41-505D68B8D016" 'interfaceID of the interface ICommandProcessor
    Friend Const IOTListBoxOwnerDrawn_GUID As String = "0E117847-6F22-474B-983B-03B6E3B02626" 'interfaceID of the interface IOTListBoxOwnerDrawn
    Friend Const IWorld_GUID As String = "A3418789-3C07-46C6-930F-20B776F3BFF4" 'interfaceID of the interface IWorld
    Friend Const ILanraFen_GUID As String = "9ECA11A9-ECF5-4100-8D86-1B2EAF08A6CC"
    Friend Const ILanraFenList_GUID As String = "58563E83-AD6D-4A05-9195-D879319D3C29"
    Friend Const IDataServer_GUID As String = "0E9D071C-B5C3-498E-B1D4-08F5471A431D" 'interfaceID of the interface IDataServer
    Friend Const IEasySetupManager_GUID As String = "3BD3388C-CD3F-4BBA-BED9-E1559EF3A859"
    Friend Const IEasySetup_GUID As String = "86286E02-34FC-4926-9DC3-73CE6FC9ECB9"
    Friend Const IEasySetupColumn_GUID As String = "D1E2E3DD-55DB-4036-977B-A0E8F08C0216"
    Friend Const IDynamicTrendManager_GUID As String = "32676E49-C5C8-40DF-91F0-55A57D935F34" 'interfaceID of the interface IDynamicTrendManager
    Friend Const IDynamicTrend_GUID As String = "6ACFC18F-E5C6-4C28-B75D-C5F5D5D343B1" 'interfaceID of the interface IDynamicTrend
    Friend Const IOptionContract_GUID As String = "29CD3D05-A924-4504-9C7F-19F29A4F5336" 'interfaceID of the interface IOptionContract
    Friend Const IOptionable_GUID As String = "9F090C69-0DF8-4DCA-ABE0-38055477C6E7" 'interfaceID of the interface IOptionable
    Friend Const IOptionsManager_GUID As String = "2CF0335A-867B-4B2B-A61D-0FB4D3C47B0A" 'interfaceID of the interface IOptionsManager
    Friend Const IOptionFinderSettings_GUID As String = "909BB5A0-7EA9-4516-B171-CDB0A04C2E07"
    Friend Const IOptionSearchSettings_GUID As String = "4E2FDD14-4399-41CA-B5AF-880832DECFC0"
    Friend Const IOptionSearchEquivalency_GUID As String = "9DB51513-05CC-4DCC-BF78-868A67D1C893"
    Friend Const IOptionSearchDistance_GUID As String = "7603F445-973D-41E7-82A6-D882C80D5B39"
    Friend Const IOmniDataDownload_GUID As String = "A9BEDDE6-1571-42E5-8E3E-23B820D35994" 'interfaceID of the interface IOmniDataDownload
    Friend Const IOmniDataBatchDownload_GUID As String = "D3878040-8C95-46F2-A14C-E86FB28CD371" 'interfaceID of the interface IOmniDataBatchDownload
    Friend Const IPairTraderModuleBase_GUID As String = "FAEA8062-B13C-4E5C-ADA0-C59E815121DF" 'interfaceID of the interface IPairTraderModuleBase
    Friend Const IPeriod_GUID As String = "E8A49E2F-178F-4E36-9C5E-238B78EEBC43" 'interfaceID of the interface IPeriod
    Friend Const IDSSManager_GUID As String = "584BB1C7-EB37-45AF-B737-C668B8DD2B39" 'interfaceID of the interface IDSSManager
    Friend Const IStrategyRunnerManager_GUID As String = "E0E6E59C-2181-4388-A3E9-889B100E5620" 'interfaceID of IStrategyRunnerManager
    Friend Const IStrategyRunnerSubscriber_GUID As String = "7633C247-449E-4DBD-B3E1-5D10051268F5" 'interfaceID of the interface IStrategyRunnerSubscriber
    Friend Const ISDKAuthorize_GUID As String = "04750C33-683D-426D-98BE-BBA42C87AB0C" 'interfaceID of the interface ISDKAuthorize
    Friend Const IVotingEngineLib_GUID As String = "1199892B-B5AF-467B-86B1-142B3F0F124E"
    Friend Const IITSManager_GUID As String = "84B4C576-236C-4673-8A2E-D85A9D259683" 'interfaceID of the interface IITSManager
    Friend Const IPositionDatabase_GUID As String = "A6EAF30E-F7B9-4754-92D0-30E8B9D20DEA"
    Friend Const IAnalyzeServer_GUID As String = "26FA7A27-A971-4F43-8EE2-8E5AE1D5C1BA"
    Friend Const IOrderStrategy_GUID As String = "A9F76FED-76A8-4739-A826-E1CA8A71330B" 'interfaceID of the interface IOrderStrategy
    ''' <summary>
    ''' A second ClassId and InterfaceId pair, for CSFData. The two strings must stay different from
    ''' each other and from the CBaseLib pair.
    ''' </summary>
    Friend Const CSFDataClassID As String = "FB399B4D-0944-4D2A-A469-C8F2A633766C" 'ClassId (not generated in VB6)
    Friend Const CSFDataInterfaceID As String = "C82D1B4D-5F52-4C9B-8EB2-864CD6FD824A" 'InterfaceId (not generated in VB6)
    ''' <summary>
    ''' Enumeration IDs start here. Adding a member to an existing enum does not need a new GUID,
    ''' but a new enum type does.
    ''' </summary>
    Friend Const enuAccountValues_GUID As String = "8097FCDA-5888-422B-BC3A-A4AC1EC869BA"
	Friend Const enuBarPos_GUID As String = "0AADD303-7CEB-4CAC-8B6C-8DCE7F6466D1"
	Friend Const enuBrokerService_GUID As String = "50D105BF-2DC9-47E8-AF58-4A407D18F617"
	Friend Const enuBasketType_GUID As String = "3E873B02-5B43-4726-BBEC-DEE840A7E22C"
	Friend Const enuBoxStyle_GUID As String = "AB0E4886-8E6E-4885-B1E1-7D2943352161"
	Friend Const enuCalculationMethod_GUID As String = "1BFAC3A1-4707-4E1A-83D8-922DD17451E1"
	Friend Const enuBrokerHistory_GUID As String = "CB614E31-44A1-4D3F-B164-921AF104ECC4"
	Friend Const enuCalculationType_GUID As String = "80F5B018-092F-4298-839C-0C5D0149B55E"
	Friend Const enuChartColorScheme_GUID As String = "9B024D06-E329-4B01-8434-2CCD947C3799"
	Friend Const enuChartField_GUID As String = "118B0237-1375-43A3-A9CD-C73551F3C39A"
	Friend Const enuDataChangedType_GUID As String = "D7DA46D9-E09B-449A-9229-588440F38DBF"
	Friend Const enuDPCalculationType_GUID As String = "D7AA19DE-F3DD-40B7-9DC2-41700E98DA74"
	Friend Const enuErrorCode_GUID As String = "B9BBACFC-8237-42BA-AFC9-6E702BB86F51"
	Friend Const enuFieldType_GUID As String = "80FE611A-958F-433A-BEB8-F4F6B26D5702"
	Friend Const enuGraphProp_GUID As String = "44EB51E1-19CC-4D67-A623-7DBF141DA090"
	Friend Const enuGraphType_GUID As String = "2FB38CE5-9B54-4DFA-9008-9FF6F7A9ACD5"
	
	''' <summary>
	''' Another block of enumeration IDs. The blank line above separates groups only and has no
	''' effect on the values.
	''' </summary>
	Friend Const enuAITrain_GUID As String = "ECF17BE1-5604-439F-B70A-28ADEA435AA8"
	Friend Const enuChartType_GUID As String = "BE167A94-86F3-4B97-801F-CB08F6958CD5"
	Friend Const enuTargetMethod_GUID As String = "08825A2E-EB6A-431C-9F1B-0B5EE122E595"
	Friend Const enuTargetMode_GUID As String = "E8400824-D2E8-4F5F-9E3F-E595A3CC1ECA"
	Friend Const enuDirection_GUID As String = "0D3D3E67-AA1F-4947-B7A7-A70D3F716638"
	Friend Const enuDPConfirmation_GUID As String = "CE62E9A3-7CD5-4A01-81FB-050AB1093701"
	Friend Const enuField_GUID As String = "1CA0530D-CFC1-4F17-9F7B-AC1E205A197A"
	Friend Const enuFillStyle_GUID As String = "B92A02F7-2BD7-4272-B024-F451C3E99673"
	Friend Const enuKeyMasks_GUID As String = "0FF8CFA0-95EE-4FE2-AD59-8D07A1CBA9CD"
	Friend Const enuLineStyle_GUID As String = "83A12807-2085-4EB1-9EFC-732A10327A04"
	Friend Const enuLockType_GUID As String = "B05433F4-4C38-4D7E-9856-5FF4F55A9F0B"
	Friend Const enuIndicatorType_GUID As String = "51B36E0A-CD1F-4A18-9152-9A3B29766187"
	Friend Const enuLineFlags_GUID As String = "E297E7BA-9F49-4785-8FBB-8BAD51960822"
	Friend Const enumAcceptableSignals_GUID As String = "8C35B561-10F0-4540-A1F2-3A3D5010D038"
	Friend Const enumCalculationArrayType_GUID As String = "42F99CC2-3FB9-46AF-B8BC-ADFA68551CE6"
	Friend Const enumNotifyPriority_GUID As String = "4F855C3E-1534-4CDE-8FA5-A030B9AB5463"
	Friend Const enuMode_GUID As String = "66436F19-6CE3-4C52-AA9B-74A6EFAA0F86"
	Friend Const enuMouseButtons_GUID As String = "3623BA34-4F98-422D-B1F2-348A95BFED38"
	Friend Const enumShutdownMethod_GUID As String = "3BDDD1B3-3332-4DC5-8210-9AB0FF700FE8"
	Friend Const enuNeuralNetworkPass_GUID As String = "5280E059-942C-404B-9892-97C9F6F4172C"
	Friend Const enuAnalyzedStrategies_GUID As String = "CD187FCE-2690-45DD-82E2-015D6580C86A"
	Friend Const enuOrderModification_GUID As String = "3423A091-FBF5-461A-AE7A-DBDDFCAB2B38"
	Friend Const enuOrderTransactions_GUID As String = "54F3F8EE-830E-4D79-B0C4-C495E9BE0338"
	Friend Const enuMousePointers_GUID As String = "343E37B3-D0E2-41A8-B84F-8683B1110F20"
	Friend Const enumVBAScriptType_GUID As String = "25FD986D-BEA0-48B4-AF6D-D4EC19FC6709"
	Friend Const enuNSTimeZone_GUID As String = "95A532D8-B23C-4D4C-A7DD-8A95E0E55ED7"
	Friend Const enuParamType_GUID As String = "1EBCF844-367A-4AA0-A418-479B93393284"
	Friend Const enuPatternPower_GUID As String = "C9BE50B3-D501-4CEF-BA6A-9089C536233E"
	Friend Const enuPCDChartZone_GUID As String = "AFA2FFBC-BC34-464E-B476-9C62A7D013F0"
	Friend Const enuPCDGraphMode_GUID As String = "1F01B614-6D47-4404-BEC7-FEA2756D4763"
	Friend Const enuPeriodicity_GUID As String = "83AC774E-36FA-4D6D-9FE1-AB3D486EC17D"
	Friend Const enuPlotScale_GUID As String = "1A77F14E-441B-46E4-BD7C-8C1BF1D1FC44"
	Friend Const enuPriceScalePosition_GUID As String = "91965D9A-8863-4B41-9334-41A9970325F6"
	Friend Const enuPriority_GUID As String = "95F214DF-C7E2-4F51-903B-FF086C829272"
	Friend Const enuReportTypes_GUID As String = "E300C0E3-014C-48E4-BF8C-ABD9401C4FBE"
	Friend Const enuPlaceOrderResult_GUID As String = "D6352605-EF65-432C-B102-79038D71B17B"
	Friend Const enuPCDDrawMode_GUID As String = "8239E1D2-2897-448E-BD86-B13ED82AFA10"
	Friend Const enuPlotType_GUID As String = "2523CE70-CC05-4848-B2C9-F3E755F379E8"
	Friend Const enuRecalcChart_GUID As String = "711CEF60-C6C8-4DC6-B856-554F36744063"
	Friend Const enuRTStatistic_GUID As String = "5E7B7713-CF03-42A4-BC61-CB045E86C8F5"
	Friend Const enuService_GUID As String = "18A7ADEE-BB2F-4F43-A846-A92757B28027"
	Friend Const enuSignalSign_GUID As String = "2E32C602-7779-4561-ACCA-9091A30FB689"
	Friend Const enuSymbolClass_GUID As String = "30091837-0A43-4075-B704-3E7FCA21084D"
	Friend Const enuSystemClass_GUID As String = "FC518381-EB41-4ECD-BCF4-C6C42C8BACAC"
	Friend Const enuTerm_GUID As String = "D7536D8F-0F4A-4538-8F48-6F8B51E0C107"
	Friend Const enuSystemSignalsMethod_GUID As String = "91F2B9AD-ADF7-485B-9C79-D76A4F770A7E"
	Friend Const enuTextAlign_GUID As String = "671F5A58-A581-4B46-B3D6-33C7E150733A"
	Friend Const enuTrackType_GUID As String = "71081CC0-7071-4C73-B181-1FB55AC79BD5"
	Friend Const enuVotingStrategy_GUID As String = "A95FF7C0-0E4F-42FE-BE13-158AFC5FEA7D"
	Friend Const enuZOrder_GUID As String = "4DBE96CD-3E05-4CE4-8FA8-9F8420BD7889"
	Friend Const enuOrderTimeFrame_GUID As String = "8BD4587B-9F3C-4A5B-BA18-1F8CD29D92DF"
	Friend Const enuPatternDirection_GUID As String = "A6FCD69B-BD60-4622-8699-DF9A34731E84"
	Friend Const enuPatternType_GUID As String = "152CE81F-05A3-4968-A249-7BA4F02BDE0B"
	Friend Const enuPCDPalette_GUID As String = "5DCFBA14-5097-4DE0-8E8C-933FF9490A5C"
	Friend Const enuPriceUnit_GUID As String = "4D23A504-ABB0-407C-9173-080A84713214"
    Friend Const enuMoneyZoneUnit_GUID As String = "A16939D0-963B-4686-82E6-CFD924829B5C"
    Friend Const enuMoneyZoneHistorical_GUID As String = "C6B685BA-71D8-4F37-856D-D1490DCC8C1E"
	Friend Const enuRTStartup_GUID As String = "441C133A-D76A-45ED-BFAE-653E02E040B2"
	Friend Const enuSignals_GUID As String = "479FF5CF-D7B7-4756-9A6F-6F4B186998B0"
	Friend Const enuSymbolType_GUID As String = "8B89FA13-761A-423B-B67F-6DE660D8394A"
	Friend Const enuSystemPlotType_GUID As String = "F81E902B-1D40-482A-B420-65782C19B43C"
	Friend Const enuTextFormat_GUID As String = "2CAB9CED-3524-4128-8696-D26D373E0DDB"
	Friend Const enuVBACompileProject_GUID As String = "1E3CA952-8993-4E3A-8074-D1F7FC4D4225"
	''' <summary>
	''' ScrollDirection_GUID has no enu prefix, unlike its neighbours. The name is kept as it stands
	''' because code elsewhere may refer to it by this name.
	''' </summary>
	Friend Const ScrollDirection_GUID As String = "2A393BA4-125E-42C8-B1E4-2EDE7EFD7352"
	Friend Const enuRTStatusCode_GUID As String = "3E39DBCE-E914-4390-B260-9CE69065C67F"
	Friend Const enuStops_GUID As String = "19A20931-66DC-4739-8677-6F1989AF9FA1"
	Friend Const enuSystemPalette_GUID As String = "DE85CB47-253F-4C6C-9A76-BF25188C60C4"
	Friend Const enuTestPeriodType_GUID As String = "02F948E5-C918-44C7-B8BE-65AA3FBCEB90"
	Friend Const enuUnitType_GUID As String = "E10F2992-3C66-4060-A2F8-0D3048C3AC15"
	''' <summary>
	''' GivenProperty_GUID is another entry without the usual prefix. It follows the same uniqueness
	''' and no-change rules.
	''' </summary>
	Friend Const GivenProperty_GUID As String = "CDBBC35D-5F0F-4CB2-B3FB-867577A01A77"
	Friend Const enuGlobalCurrencyIndicator_GUID As String = "673FDBF8-DE39-4904-9A0A-BEA2ED4E3F59"
	
	''' <summary>
	''' More enumeration IDs follow. Before adding an entry, check that the new value appears
	''' nowhere else in this module.
	''' </summary>
	Friend Const enuAccountType_GUID As String = "5BA59D81-7035-42E8-90D7-5DC5D6FB6F2B"
	Friend Const enuAlertStatus_GUID As String = "E0FA9560-9B47-4CDF-8A7A-412F21B3AC4F"
	Friend Const enuAlertType_GUID As String = "135FF084-4F5D-4735-BB8E-D60167DA401C"
	Friend Const enuAnalysisChangedType_GUID As String = "6C63BDE0-B93F-426E-82ED-5538107102F2"
	Friend Const enuCheckState_GUID As String = "A2831383-85BB-432C-BEB7-7E757A641122"
	Friend Const enuCommissionReference_GUID As String = "86AEF43A-92FF-4683-9788-53AF930BC022"
	Friend Const enuBadTicksFilter_GUID As String = "7A76A862-88B2-4FA6-8893-F54C285EE8C8"
	Friend Const enuOptionsSimData_GUID As String = "ECC3120E-17A8-47AE-89EB-18AF6CFCE1DA"
	Friend Const enuTemplateTarget_GUID As String = "9F91C3DE-376A-4AC0-9B0A-F70EFD63E2B0"
	Friend Const enuOptionsClass_GUID As String = "2E4F1772-C2E2-4C23-98DD-E79934390889"
	Friend Const enuConditionType_GUID As String = "B43168CB-085E-42F0-B759-D58DE3D26B17"
	Friend Const enuEntryType_GUID As String = "0DEFF494-EE58-47B9-880A-0C55E864F1BA"
	Friend Const enuMarketSide_GUID As String = "9A77EEB1-6A8D-488B-95CA-7D44B22B243C"
	Friend Const enuFulcrumTradeRule_GUID As String = "D8C81998-760B-46C3-90C7-C193A06E59AB"
	Friend Const enuFulcrumArmedRule_GUID As String = "1EACEC78-8F63-44FB-923E-05F99F7BF004"
	Friend Const enuFulcrumTradeCondition_GUID As String = "A60161D2-D3F9-4107-BC79-366B48EF6779"
	Friend Const enuFulcrumState_GUID As String = "D2EA3530-CA12-41A3-B13A-51A06441305E"
	Friend Const enuOrderAction_GUID As String = "7D1CB090-6830-4BBE-89D3-F987205B87A2"
	Friend Const enuOrderEvent_GUID As String = "B09B0BA5-AB76-4743-9EC1-6E5A66E23520"
	Friend Const enuOrderType_GUID As String = "67E472F8-0C2C-489D-8727-6ECC6B48CD6D"
	Friend Const enuOrderClass_GUID As String = "D044E20D-FCDD-4CDC-A33D-40C4C30C1116"
	Friend Const enuOffsetDirection_GUID As String = "61E4B802-CFF0-413D-8AA6-C7B1AFEBD618"
	Friend Const enuOffsetUnit_GUID As String = "1ACCA586-258C-4517-8226-F582A83D6278"
	Friend Const enuSDKCollectionType_GUID As String = "7C057E7B-3F26-49A5-94E4-C4E1C2F9BC30"
	Friend Const enuTaxType_GUID As String = "A7ABEBE0-4039-4BB3-B085-CC638D72A539"
	Friend Const enuTimeInForce_GUID As String = "607C4FA9-C34E-46FB-88C8-D3F75010BAE0"
	Friend Const enuTransactionType_GUID As String = "A79565EC-94F5-4B9D-A651-5B10B7905F5B"
	Friend Const enuTSType_GUID As String = "1B2E307E-9057-4965-BA73-D0F6B48949DA"
	Friend Const enuValidationError_GUID As String = "91FCE2BC-7DD1-46EA-8CAD-6D4A2A483419"
	Friend Const enuVirtualType_GUID As String = "238BEBB8-6AE5-45D9-9D27-47536EAA3BBA"
	Friend Const enuSimulationPeriod_GUID As String = "F7C2A00C-92E6-4F17-8531-12F5932B5388"
	Friend Const enuSymbolSource_GUID As String = "D845F2DF-0256-4107-9B0D-BB8D2ADD720B"
    Friend Const enuAllocationMode_GUID As String = "CC852FE5-C9A6-41A4-B582-411F605832D2"
    Friend Const enuOptimizationGoal_GUID As String = "80BC391F-CAD7-4ACB-9E72-7E3EFC803496"
    Friend Const enuPositionUnit_GUID As String = "1A9A8C86-9AD2-469A-84DD-7B5858AFEFA9"
    Friend Const enuCommandId_GUID As String = "CCB11E79-8C45-4B68-89C5-2F2B3EC9E9C4"
    Friend Const enuDrawCommand_GUID As String = "ED2D6C6D-872A-488F-ABB7-8C09B59F3260"
    Friend Const enuProfileMode_GUID As String = "BA6F4273-5330-4C90-A6F4-A6B69698E366"
    Friend Const enuProfileType_GUID As String = "30E43A6F-5388-4DA9-A890-3C62069984A8"
    Friend Const enuEntryCalcOptions_GUID As String = "74C37EFB-2F95-4697-9416-353D375CFEAD"
    Friend Const enuOwnerDrawn_GUID As String = "8BE7B876-ABC1-43E6-95B2-4A6E893F6E4D"
    Friend Const enuScanList_GUID As String = "A48B366C-05A9-4072-A245-F0D6666B12F7"
    Friend Const enuSymbolCommand_GUID As String = "FB60E096-66E8-475A-9CC9-BA9BAF4126D7"
    Friend Const enuSymbolTestPriority_GUID As String = "D92F073F-8B4C-48AB-B42C-FD8A7F1DDBE1"
    Friend Const enuProcessRequire_GUID As String = "971422CC-6752-449D-9AE1-CB02FDE1E28F"
    Friend Const enuOptionTargetType_GUID As String = "FE115151-AE77-40A9-9AD0-3518EC57AFFB"
    Friend Const enuOptionFinderDirection_GUID As String = "DA0AFCE3-5BED-4E8D-A012-3B7D968EAC8D"
    Friend Const enuOptionLabelJustify_GUID As String = "C3BD601D-3C2A-4C4B-8222-8C4B8EA2BDFA"
    Friend Const enuOptionSearchObjective_GUID As String = "E60DD42C-ACE7-4336-9ED8-8CCC94E45FC5"
    Friend Const enuLegOperator_GUID As String = "36313082-393A-4284-AE5C-04EB3431D95A"
    Friend Const enuReleaseType_GUID As String = "505AA450-C5FA-4AB6-84E6-2CEEC9FD1A8D"
    ''' <summary>
    ''' Entries added later in the list get no different treatment. Position in the module does not
    ''' affect the ID.
    ''' </summary>
    Friend Const enuLeverageMode_GUID As String = "46204579-C75D-4CB6-959E-E08D098143F0" 'Batch D changes
    ''' <summary>
    ''' The trailing notes on this block call each entry an interface ID. The same fixed, unique
    ''' rule applies whatever kind of type each entry tags.
    ''' </summary>
    Friend Const TSTATS_GUID As String = "3A5A2A3E-7753-48EA-B294-54A28EB0357D" 'interfaceID of the interface TSTATS
    Friend Const tTrendLine_GUID As String = "36D86168-25B7-40A0-9734-B44E50C6AB79" 'interfaceID of the interface tTrendLine
    Friend Const TypeOrderRec_GUID As String = "6C404733-205F-4E88-B219-80AF3D1E29F0" 'interfaceID of the interface TypeOrderRec
    Friend Const TypePatternData_GUID As String = "FAF00A15-AD9D-4174-A02D-EF7339F41AFE" 'interfaceID of the interface TypePatternData
    Friend Const TypePlotTemplate_GUID As String = "6305179F-C452-4099-83CA-5B921F7C9643" 'interfaceID of the interface TypePlotTemplate
    Friend Const TypeSymbolInfo_GUID As String = "DEFAF218-E972-44FE-A3DF-D0EC7C9B4F32" 'interfaceID of the interface TypeSymbolInfo
    Friend Const TypeResult_GUID As String = "16B3DBF0-4244-4481-AC2C-CDE4738C467A" 'interfaceID of the interface TypeResult
    Friend Const TypePatternResult_GUID As String = "1D104CD9-BDE0-499E-8FA9-FFC51DF011BB" 'interfaceID of the interface TypePatternResult
    Friend Const TypeAnalyzeSettings_GUID As String = "655263FB-1CC4-4B51-83BF-6C04897731C2" 'interfaceID of the interface TypeAnalyzeSettings
    Friend Const tSymbol_GUID As String = "D9A2BAFA-A630-4731-BEF8-FE678037540A" 'interfaceID of the interface tSymbol
    Friend Const TypeSysStats_GUID As String = "30F7E76C-392B-49B0-9A36-D6BCAAC2DBF5" 'interfaceID of the interface TypeSysStats
    Friend Const TypeTradeCommissions_GUID As String = "9A284F81-C676-458B-88DA-A3F2E88D1833" 'interfaceID of the interface TypeTradeCommissions
    Friend Const TypeAccountTransaction_GUID As String = "ECE012C8-94C2-4348-BE71-9C945D17C227" 'interfaceID of the interface TypeAccountTransaction
    Friend Const TypeAccountCommission_GUID As String = "549FA5AD-D73F-4932-A38D-5D48463C1EBF" 'interfaceID of the interface TypeAccountCommission
    Friend Const TypeLevel2Quote_GUID As String = "1AC9C60D-1243-439D-A05F-93D20B3F58A6" 'interfaceID of the interface TypeLevel2Quote
    Friend Const TypePositionTransaction_GUID As String = "82BE3F75-7993-4299-800E-56A4FE3215A6" 'interfaceID of the interface TypePositionTransaction
    Friend Const TypeQuote_GUID As String = "23ECD84D-6BB6-44C3-9921-E8C6A5FC8F06" 'interfaceID of the interface TypeQuote
    Friend Const TypeTradePlanState_GUID As String = "1E57F515-6ECA-475B-838F-0F6D3EC1882C" 'interfaceID of the interface TypeTradePlanState
    Friend Const TypeTradePlanStateVirtual_GUID As String = "E6685525-4EEB-4876-95D9-F8716015DDD7" 'interfaceID of the interface TypeTradePlanStateVirtual
    Friend Const TypeTradePlanStateFulcrum_GUID As String = "41CB3E22-D7D3-4C83-B862-BF69760F2B1C" 'interfaceID of the interface TypeTradePlanStateFulcrum
    Friend Const TypeTradePlanStateOrder_GUID As String = "D9059BA9-F8DF-4B5D-998F-D3CDE39D4F12" 'interfaceID of the interface TypeTradePlanStateOrder
    Friend Const TypeTSQuote_GUID As String = "0D036875-8E68-415A-9F10-DBEE455314AE" 'interfaceID of the interface TypeTSQuote
    Friend Const TypePlaceOrderDetails_GUID As String = "FCC67236-E866-4700-B227-362E77806763" 'interfaceID of the interface TypePlaceOrderDetails
    Friend Const TypeExitInfo_GUID As String = "CEFBBC78-8942-49A2-AC72-4130BEA5A604" 'interfaceID of the interface TypeExitInfo
    Friend Const TypeStopInfo_GUID As String = "627968CF-87A2-4F91-8B38-9B1E2CFCC57D" 'interfaceID of the interface TypeStopInfo
    Friend Const TypeSimulationParams_GUID As String = "B1BA55A8-A006-4EE9-91CB-D19391DAEDFA" 'interfaceID of the interface TypeSimulationParams
    Friend Const TypeHotStrategyFinderSettings_GUID As String = "2F261CE1-028C-4127-9B2A-22A0A0CD96D3" 'interfaceID of the interface TypeHotStrategyFinderSettings
    Friend Const TypeStrategyRecord_GUID As String = "46B6D43A-165D-48B6-A4C4-7D4E23888BF3" 'interfaceID of the interface TypeStrategyRecord
    Friend Const TypeHotStrategyFinderStats_GUID As String = "8F0BDB0E-A05D-402C-BD63-6DAF933C4D0A" 'interfaceID of the interface TypeHotStrategyFinderStats
    Friend Const TypeHotStrategyFinderResults_GUID As String = "7D6DE1D7-658A-477A-BB24-236E75C7CCE1" 'interfaceID of the interface TypeHotStrategyFinderResults
    Friend Const TypeHotStrategyFinderBin_GUID As String = "AB62BC2F-21C1-4671-AA7C-CEFCDC0C3DF1" 'interfaceID of the interface TypeHotStrategyFinderBin
    Friend Const TypeHotStrategyFinderRunResults_GUID As String = "EAE546FB-4F74-4336-9770-05F5BF93DBBD" 'interfaceID of the interface TypeHotStrategyFinderRunResults
    ''' <summary>
    ''' tScale and TypeUserScale have no trailing note. They are still distinct, fixed identities.
    ''' </summary>
    Friend Const tScale_GUID As String = "94ADB006-B953-4CBB-8B68-6E4826492732"
    Friend Const TypeUserScale_GUID As String = "4411576B-C8AE-4D2C-9225-CCFE3D833EDD"
    ''' <summary>
    ''' These C-prefixed entries carry interface notes too. Each one keeps its own value, separate
    ''' from the ClassId constants.
    ''' </summary>
    Friend Const COrderStrategy_GUID As String = "C7095D0F-F97B-4EBE-93A6-61AE9E3AE534" 'interfaceID of the interface COrderStrategy
    Friend Const COrderTradePlan_GUID As String = "ECF7A12E-E1CC-4B10-A08B-9CF32ED011DE" 'interfaceID of the interface COrderTradePlan
    Friend Const CEquityParameters_GUID As String = "A569FFBA-F5CD-4403-B67F-DE96A5E488F3" 'interfaceID of the interface CEquityParameters
    Friend Const CEquityOrder_GUID As String = "E6288CA9-9777-42DE-B697-31808EB5AE05" 'interfaceID of the interface CEquityOrder
    Friend Const CEquityStatistics_GUID As String = "F9B80320-500A-4DEA-9AD7-F727070585E9" 'interfaceID of the interface CEquityStatistics
    Friend Const CEquityRunDetails_GUID As String = "A3761ED1-C872-4D81-8F3F-A8581C4EA201" 'interfaceID of the interface CEquityRunDetails
    Friend Const CEntryDetails_GUID As String = "9890F97D-6F11-4B24-9BA2-40C067281D60" 'interfaceID of the interface CEntryDetails
    Friend Const CPNFBox_GUID As String = "B46ECFBB-BDCB-442E-9EEB-369F66FC002F" 'interfaceID of the interface CPNFBox
    Friend Const CPNFColumn_GUID As String = "84AD45E1-A5A4-4B8F-ACB0-F2B24513D9E9" 'interfaceID of the interface CPNFColumn
    ''' <summary>
    ''' An enum name with an interface note. The note does not change how the ID is matched, and the
    ''' value stays unique.
    ''' </summary>
    Friend Const enuGroupVotingMethod_GUID As String = "234CBE94-7E87-46B7-99A1-D81271CEA46F" 'interfaceID of the interface enuGroupVotingMethod
    Friend Const TypeGroupTraderSettings_GUID As String = "72A41DBA-8B3E-47D7-897A-A25EA8D44716" 'interfaceID of the interface TypeGroupTraderSettings
	
	''' <summary>
	''' The enuTrendlineProp and enuFulcrumProp IDs must stay apart from the tTrendLine ID and the
	''' IFulcrum IDs above, even though the names are related.
	''' </summary>
	Friend Const enuTrendlineProp_GUID As String = "4503D673-0069-4045-A42B-BE7BF932F4A7" 'interfaceID of the interface enuTrendlineProp
	Friend Const enuFulcrumProp_GUID As String = "71544D50-9319-4593-86D5-CAA877DF0C46" 'interfaceID of the interface enuFulcrumProp
	Friend Const TypePoint_GUID As String = "1CEE1D3E-B71F-4C13-A789-9192229BC57C" 'interfaceID of the interface TypePoint
	''' <summary>
	''' The underscore inside t_RTFieldChange is part of the constant name. Keep it as it is when
	''' referring to this entry.
	''' </summary>
	Friend Const t_RTFieldChange_GUID As String = "6D78940F-294B-4752-80F7-A12E9CE4C614" 'interfaceID of the interface t_RTFieldChange
	Friend Const TypeBarInfo_GUID As String = "E062CD56-64DD-4223-BD88-AB28C7FAFB87" 'interfaceID of the interface TypeBarInfo
    Friend Const TypeQuoteInfo_GUID As String = "767F5D78-F184-479C-90E0-0F0A58EA77D4" 'interfaceID of the interface TypeQuoteInfo
 
	''' <summary>
	''' A single ID set apart by blank lines. The spacing has no meaning for the value.
	''' </summary>
	Friend Const enuChartSpeed_GUID As String = "AB2200E7-CFD0-4F78-A2C0-7998BC3F1B96" 'interfaceID of the interface enuChartSpeed
	
	''' <summary>
	''' enumRunType uses an enum prefix, while most entries around it use enu. Use each name exactly
	''' as written when referring to it.
	''' </summary>
	Friend Const enumRunType_GUID As String = "D43919BF-4B47-4256-B5C6-73A9CBD8A545"
	Friend Const enuTradeTypes_GUID As String = "7ECDADCF-6773-4FC6-A63F-83E635EA82B7"
	Friend Const enuListRunOptions_GUID As String = "2FD347D3-B79D-478D-98DD-E5B31B6F3E79"
	Friend Const enuStrategyExitType_GUID As String = "C07BE596-7349-4CA9-91D6-D11951FBD7F0"
	Friend Const enuStrategyOptimizationType_GUID As String = "49DBD1AB-E13E-4A92-B28A-F48D445A497C"
	Friend Const enuPortSimCompareField_GUID As String = "284A751C-7C14-4738-B844-D69BE2BB5DCE"
	''' <summary>
	''' typePortSimCompareField and enuPortSimCompareField share a base name but are separate types.
	''' They must keep different GUIDs.
	''' </summary>
	Friend Const typePortSimCompareField_GUID As String = "1060B898-FD2D-46FC-B4D1-6D496D384600"
	Friend Const enuPivotPointType_GUID As String = "490B2C3B-753C-4C22-B05C-044FC716EA7C"
	Friend Const TypeSortRecord_GUID As String = "C4B08104-0D47-445A-98AA-FCD14FA02D2C"
    Friend Const enuSortType_GUID As String = "01E7E1B2-3823-4B55-B89F-79AB5BA13B06"
    Friend Const enuPrice_GUID As String = "0753EDCF-B1A2-4CAD-9DCA-D6F029B16A9B"
    Friend Const enuFLGrid_GUID As String = "8AE64407-76C0-405F-AFE5-4D8B1B85D818"
    Friend Const enuDeleteData_GUID As String = "AC1819EA-8CA8-483D-8B87-0257194E0DF5"
    Friend Const enuImportType_GUID As String = "E4464D7C-AFD9-49FE-9177-60EB2E8CA3F2"
    Friend Const enuSignalAlertDirection_GUID As String = "376A53C1-8828-41D3-A895-8CB67A2AC257"
    ''' <summary>
    ''' TypePatterinfo_GUID is spelled this way here. Refer to it by this exact name.
    ''' </summary>
    Friend Const TypePatterinfo_GUID As String = "B24B4F44-95B5-44FB-8894-5F55D05D5B9E"
    Friend Const TypeCCSymbol_GUID As String = "5062A3CA-FD5C-4375-9229-443D0DA59F01"
    Friend Const enuPitchforkProp_GUID As String = "17D91A83-905E-49FD-8EBE-E3B09D0E8A71"
    Friend Const enuOutRangeProp_GUID As String = "243AD098-DD29-455C-9E42-BDB44326205C"
    Friend Const TypeOptionCurvesInfo_GUID As String = "8E9B87F0-DCC8-4130-83BD-EBC479C0E249"
    Friend Const TypeThrottleTrade_GUID As String = "ED0A276D-67E8-4AF8-8805-977D94271BDF"
    Friend Const enuFLColumnClass_GUID As String = "83F98D3F-8D37-4751-A536-89281850307E"
    Friend Const enuHigherTimeframesMethod_GUID As String = "91A32AF8-B80C-4346-97D8-BE6EF470CD19"
    Friend Const enuTradingSession_GUID As String = "218EF168-4BAE-4F80-A147-03C92B7670B3"
    Friend Const enuOptionType_GUID As String = "A00BD62B-73DC-4742-819E-8B797BB18DD1"
    Friend Const enuModelingDataUpdate_GUID As String = "97D22722-E674-4DBF-A087-4A08BADF26F3"
    Friend Const enuNTBCalcPrice_GUID As String = "9A957C75-AB77-4559-B1F8-D3C9FAE33944"
    Friend Const enuSeasonalityPeriodicity_GUID As String = "52FACF9C-8E3D-42A8-B764-169709B85D9B"
    Friend Const enuSeasonalityFloatingPeriod_GUID As String = "FF0A6F9E-E412-4993-A85B-5299EF6621BA"
    Friend Const enuEventPriority_GUID As String = "0843757E-9C8E-44FD-9A43-4B80A87A86B0" 'interfaceID of the interface enuEventPriority
    Friend Const enuSectorPlacement_GUID As String = "6FCA8A0A-A43E-4FD4-948A-4D1A70E3148F"
    Friend Const enuFundamentalHistoricalField_GUID As String = "E0831EE4-85F3-4413-B721-2927EF2E7CBE"
    Friend Const enuOmniScanListType_GUID As String = "1D810511-900F-451A-9760-93959C7B5720"
    Friend Const enuTestPeriod_GUID As String = "E85D915C-CBB0-4DDF-BAD5-F33212CC939B" 'interfaceID of the interface enuTestPeriod
	''' <summary>
	''' These are IDs for the ctl-prefixed controls. They share the same ID space as every
	''' interface, enum and class ID above.
	''' </summary>
	Friend Const ctlBase_GUID As String = "ADCB1247-CF4E-4BDC-95AB-DFA9134A5751" 'interfaceID of the interface ctlBase
	Friend Const ctlNSListViewExtended_GUID As String = "61348B7F-38F2-41AE-A2A3-83F887E91AD6" 'interfaceID of the interface ctlNSListViewExtended
	Friend Const ctlVB6UserControlBase_GUID As String = "719B63C6-65A8-4725-9EC9-A009C75FF2A6" 'interfaceID of the interface ctlVB6UserControlBase
	
	''' <summary>
	''' frmMsgBox has a class, interface and events triple. ComClassAttribute takes class, interface
	''' and event IDs in that order, and all three must differ.
	''' </summary>
	Friend Const frmMsgBoxClassID As String = "A6CC3183-9668-4A28-8B23-A8BE80C89474" 'ClassId (not generated in VB6)
	Friend Const frmMsgBoxInterfaceID As String = "7D0C2E1A-80F5-4FE8-91E4-96ABA61E7DD8" 'InterfaceId (not generated in VB6)
	''' <summary>
	''' The events ID names the outgoing event interface. If it changed, clients that sink events
	''' from this class would no longer connect to it.
	''' </summary>
	Friend Const frmMsgBoxEventID As String = "3A09647E-80EB-4FC8-AB9D-44C6FD280DB2" 'EventsId (not generated in VB6)
	
End Module
