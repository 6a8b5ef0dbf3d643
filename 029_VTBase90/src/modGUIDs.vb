' Holds fixed identifiers as string constants in GUID text form, one per name, grouped under begin
' and end comment markers. Nothing here runs or computes. Each value is a literal and no constant
' is built from another, so reordering the lines changes no value. Code in the same assembly
' reaches a value by its name alone, since members of a Module need no qualifier. A value turns
' into a System.Guid only where calling code parses it. Until then it is plain text, and case,
' braces and exact spelling all matter to string comparisons.
Option Explicit On

'all globals are kept in a standard module for VB 6.
Friend Module modGUIDs

    ''' <summary>
    ''' Every constant in this module is a Friend Const. Each use inside this assembly gets the
    ''' value copied in at compile time, and other assemblies cannot see these names. The values are
    ''' permanent identifiers, so changing one leaves anything built against the old text referring
    ''' to an identity that no longer matches. Values use the 36-character form: 32 hex digits in
    ''' 8-4-4-4-12 groups, with no braces. New Guid(String) and Guid.Parse accept this form. This
    ''' first constant holds the same text as the enclosing Namespace declaration. A Const does not
    ''' follow a rename of the namespace, so renaming one leaves the other stale.
    ''' </summary>
    Friend Const BASE_NAMESPACE As String = "VTBase90"

    ''' <summary>
    ''' This identifies the assembly as a whole and stays apart from every type identifier below.
    ''' Reusing it for a type, or a type's value for it, would give two things one identity.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "2D1CF07E-8686-46FE-9503-AD61C39D880E"

    ''' <summary>
    ''' Each class here has its own class ID and interface ID, and the two values in a pair must
    ''' differ. The CGlobals pair below follows the same rule.
    ''' </summary>
    Friend Const CBaseLibClassId As String = "A067808E-F3A2-46C3-BF71-D02B42C0DA3A"
    ''' <summary>
    ''' Both halves of a pair are plain String, so passing CBaseLibClassId where CBaseLibInterfaceId
    ''' is expected still compiles. The swap shows up only at run time, as an identity that does not
    ''' match.
    ''' </summary>
    Friend Const CBaseLibInterfaceId As String = "CAA840C0-6590-4E02-8E5F-BD8A880D385C"
    ''' <summary>
    ''' New Guid(CGlobalsClassId).ToString() returns the same digits with lowercase letters, so
    ''' 912DCA5B comes back as 912dca5b. A round trip through System.Guid therefore does not give
    ''' back this exact text, and an ordinal string match between the two fails.
    ''' </summary>
    Friend Const CGlobalsClassId As String = "912DCA5B-E2F2-4313-A83B-576FB0D4AD93"
    ''' <summary>
    ''' Being Const, this text can also appear where VB demands a constant expression, such as an
    ''' attribute argument. Each such use gets the same literal as every other reference.
    ''' </summary>
    Friend Const CGlobalsInterfaceId As String = "5D1B9190-6FE9-4107-B0C7-09B343CA5CF0"

    ''' <summary>
    ''' Names in this block end in GUID with no underscore, while the later sections mostly use
    ''' _GUID. Callers must use the exact spelling shown. Near-identical names across the blocks
    ''' hold unrelated values.
    ''' </summary>
    Friend Const INSAnalyzeNotifyGUID As String = "D441CCA5-EF18-47F8-B908-389FDB1259BA"
    ''' <summary>
    ''' The names in this block are in no alphabetical order, so search by exact name before adding
    ''' one. VB rejects a second declaration of an existing name but accepts a second name that
    ''' holds an existing value.
    ''' </summary>
    Friend Const INSDisplaySettingsGUID As String = "5A1A00BA-B622-4F5A-981D-B7045BBF8FD6"
    ''' <summary>
    ''' INSDPGUID, IOTDPGUID and IOTDPMgrGUID are three distinct values despite their similar names.
    ''' Pick by exact name, not by resemblance.
    ''' </summary>
    Friend Const INSDPGUID As String = "23B07CA2-63CB-4308-A98A-40D1E706CE8C"
    ''' <summary>
    ''' INSIndicatorGUID and INSIndicatorLibGUID on the next line hold separate values, and only the
    ''' Lib suffix tells the names apart.
    ''' </summary>
    Friend Const INSIndicatorGUID As String = "B3E28706-9D78-4949-A588-843B88345872"
    Friend Const INSIndicatorLibGUID As String = "1DEFB0D0-0443-4E3E-A780-068C6E62876A"
    Friend Const INSLoadSaveGUID As String = "FA720AE5-3936-4EB1-B9E9-F7EBCAC086A3"
    Friend Const INSMeasureGUID As String = "F184A807-E13A-492D-8B51-D9A2AB48AA2B"
    ''' <summary>
    ''' INSMouseGUID, INSMouseCBGUID and INSMouseFormGUID share a stem but hold three unrelated
    ''' values. Taking one for another compiles, because every constant here is a String.
    ''' </summary>
    Friend Const INSMouseGUID As String = "BBC7FAB4-BE5D-4024-8BA9-8ADA9E8E6418"
    Friend Const INSMouseCBGUID As String = "4DCACA7A-246F-47E4-97A1-E98526F945F0"
    Friend Const INSMouseFormGUID As String = "532D6048-A450-4FC2-A7A1-F015FF82BA7B"
    ''' <summary>
    ''' INSPlottableGUID and INSPlottableSettingsGUID on the next line are separate values. The
    ''' shorter name is not a prefix alias for the longer one.
    ''' </summary>
    Friend Const INSPlottableGUID As String = "BBD60EF4-DF99-41A3-8330-0D5924049BCD"
    Friend Const INSPlottableSettingsGUID As String = "E8967819-75BF-47FF-BC24-FF4643D93916"
    Friend Const INSStopsGUID As String = "ADB2548D-3F9A-46A0-85AF-334F7EBC202C"
    ''' <summary>
    ''' INSStopInfoGUID and TypeStopInfo_GUID further down carry different values. The similar names
    ''' do not make them one identity.
    ''' </summary>
    Friend Const INSStopInfoGUID As String = "B6772A1C-605F-4B79-9A96-526431FFE108"
    Friend Const INSStrategyBlockGUID As String = "DFD38AC8-E94B-421A-832F-F94274F7812F"
    Friend Const INSVoteLineGUID As String = "7EEC8F29-F6F6-486A-AA9C-ADDB7C767BA1"
    Friend Const INSVotingSignalsGUID As String = "D4D15C8E-E6D8-40F0-9A25-DE6B638DE916"

    ''' <summary>
    ''' The IOT names in this group carry the same GUID suffix with no underscore as the INS block
    ''' above. IOTDataNotifyGUID and IOTDataNotifyTicksGUID on the next line hold different values.
    ''' </summary>
    Friend Const IOTDataNotifyGUID As String = "D5C08F76-CC3F-46FC-A4E6-2507EBBC7DF0"
    Friend Const IOTDataNotifyTicksGUID As String = "3CA71B03-D695-4E07-8691-3112E0410A1E"
    Friend Const IOTRTDataGUID As String = "521BC6E1-5856-4D21-AC99-1B4B23398B55"
    Friend Const IOTSystemGUID As String = "C4B07E8D-16A1-4166-AF20-811C89392226"
    Friend Const IOTTestingGUID As String = "434EDA28-6081-4A97-962F-5BDFC6751603"
    ''' <summary>
    ''' IOTVBAScriptNotifyGUID and enumVBAScriptType_GUID in the enums section share the VBAScript
    ''' stem but hold unrelated values in different suffix styles.
    ''' </summary>
    Friend Const IOTVBAScriptNotifyGUID As String = "5134A839-C260-4F42-9A7C-737182B56C01"

    ''' <summary>
    ''' An INS name sits among IOT names here. Blank lines group constants only for reading and have
    ''' no effect on any value or on how a name is found.
    ''' </summary>
    Friend Const INSCalculationsGUID As String = "FDED1B76-E70A-4138-B373-820892FD48F1"
    Friend Const IOTCOTCommodityDataGUID As String = "81C2593F-F526-4E65-AA8F-D77B8EE20B28"
    Friend Const IOTSeasonalityDataGUID As String = "40634344-638E-46F9-8AC7-3A88CA1EA4E9"

    Friend Const IOTDPGUID As String = "8BF2DCDA-3240-4C7C-84DF-AD2A62565BBF"
    Friend Const INSTradePeriodPCGUID As String = "25E99DFE-DE3D-43BA-A36E-1656255B8FCD"
    ''' <summary>
    ''' IOTGraphGUID, IOTGraphManagerGUID and IOTGraphNotify_GUID further down are three values
    ''' written in two suffix styles. A search for IOTGraph followed by an underscore finds only the
    ''' last one.
    ''' </summary>
    Friend Const IOTGraphGUID As String = "15B28AB8-6110-4CD8-B729-F3BDAC3B4093"
    Friend Const IOTGraphManagerGUID As String = "2B60C6BD-D322-4DB4-824F-98815EBDE581"
    Friend Const IOTPictureGUID As String = "D80B4A85-44A9-4948-89E0-A85E26C4D8B7"
    Friend Const IOTSystemPlotGUID As String = "896A5780-6A57-419E-9981-B6F85DA1ADC7"
    ''' <summary>
    ''' The Ex constant has a value of its own, apart from IOTSystemPlotGUID, and IOTSignalsExGUID
    ''' likewise differs from IOTSignalsGUID. Copying a base value into its Ex counterpart would
    ''' make the two indistinguishable.
    ''' </summary>
    Friend Const IOTSystemPlotExGUID As String = "E0CF9069-AC78-406A-9718-BD7037D7DDB7"
    Friend Const IOTSignalsGUID As String = "DD1F16A7-B3DA-44FB-96D4-BF31085C6375"
    ''' <summary>
    ''' Whether a VB = comparison between two spellings of a value ignores case depends on the
    ''' Option Compare setting of the file doing the comparison. The setting of this file has no
    ''' bearing on it.
    ''' </summary>
    Friend Const IOTSignalsExGUID As String = "48C1C760-3018-4A8D-9E98-9895257CC193"

    Friend Const IOTDPMgrGUID As String = "00BF0B5C-7236-4DBC-AB5B-045DBA809BCA"
    Friend Const INSSymbolGUID As String = "280DB355-127F-47EA-9E0F-EE083B00971A"

    ''' <summary>
    ''' IOTDownloadGUID and IOmniDataDownload_GUID further down both end in Download but hold
    ''' unrelated values.
    ''' </summary>
    Friend Const IOTDownloadGUID As String = "D8297D24-8F7D-4409-824B-99307546CB99"
    Friend Const IOTProcessGUID As String = "FCB91FEC-4A55-4699-A590-5540F35A9200"
    Friend Const IOTProcessStatusGUID As String = "EB2A2441-870F-424E-843F-C57C845ED8B0"
    ''' <summary>
    ''' IOTProcessV2GUID has a value of its own, apart from IOTProcessGUID, and IOTRealTimeV2GUID
    ''' has one too. Each version is therefore told apart by its identifier.
    ''' </summary>
    Friend Const IOTProcessV2GUID As String = "DDCD1B2B-F951-492E-8F8C-6E9B4CF59C19"
    Friend Const IOTRealTimeV2GUID As String = "7AE56921-97B2-4861-807A-9D31350397D2"
    ''' <summary>
    ''' IOTRealTimeClientGUID is separate from IOTRealTimeV2GUID just above, so the Client name is
    ''' not a third spelling of the same identity.
    ''' </summary>
    Friend Const IOTRealTimeClientGUID As String = "C5E86A08-569E-4C61-8E6A-2EAE47EB2E23"

    Friend Const INSTransformGUID As String = "258BFA68-4B7B-4724-B96E-E8D21513CB0E"

    ''' <summary>
    ''' INSTimeZoneMgrGUID, INSTimeZoneGUID and enuNSTimeZone_GUID in the enums section hold three
    ''' unrelated values despite the shared TimeZone stem.
    ''' </summary>
    Friend Const INSTimeZoneMgrGUID As String = "6552C22C-88A0-4D30-A23F-0C2B01E367B6"
    Friend Const INSTimeZoneGUID As String = "504ADB83-48CE-4F44-8FB7-994ACDCDF9FB"
    Friend Const INSChartGUID As String = "2706577E-4599-490B-84DC-A5605B33B5B0"
    Friend Const INSChartMenuEventsGUID As String = "5E3C8389-9DAD-459B-8C83-3B0C1575E958"
    ''' <summary>
    ''' This enu name ends in GUID with no underscore and sits outside the enums section. A search
    ''' for enu names ending in _GUID therefore misses it.
    ''' </summary>
    Friend Const enuChartRightClickGUID As String = "B016C8EF-07F2-4E03-97DD-685D2C3A565D"

    'begin collections/classes
    Friend Const IAccount_GUID As String = "C5B05F14-A43F-4953-8BF3-7427EB95D656"
    ''' <summary>
    ''' A Dictionary or HashSet keyed by these strings with the default comparer is case-sensitive.
    ''' It would treat this uppercase text and a lowercase Guid.ToString() of the same value as two
    ''' keys, while keying by the parsed Guid gives one key for both.
    ''' </summary>
    Friend Const IAccountCollection_GUID As String = "90B46A13-720C-4F93-BD42-563B03CAA75B"
    Friend Const IAccountEventsNotify_GUID As String = "B66648E1-8ACD-4351-8319-6BD26953674D"
    Friend Const IAlert_GUID As String = "D7BD7C2A-2D46-440E-9D0E-4DA56769B8C4"
    Friend Const IAlertManager_GUID As String = "70D70F40-BBB4-4BBB-A055-AF4A07F2B511"
    Friend Const IAlertNotify_GUID As String = "8CF7B667-90E3-4CDA-8372-E41AC01B528D"
    Friend Const IAnalyze_GUID As String = "2149B5A3-3ED6-4B49-B709-A17E04D0FDC6"
    Friend Const IAnalyzeManager_GUID As String = "054D7B75-8C55-4CC1-B910-053D8D17B454"
    Friend Const IBrokerClient_GUID As String = "9BF4E46D-1E89-4D96-A67E-D4FB31E8867A"
    Friend Const IBrokerClientCollection_GUID As String = "B1159D3C-EC5A-4521-9DFC-D100018CD3F3"
    Friend Const IBrokerEventsNotify_GUID As String = "38C38EC3-0C92-467D-88D1-1EC981AAF05B"
    Friend Const IBrokerManager_GUID As String = "349D7565-1FB1-4295-822F-C27B8B109546"
    Friend Const ITelvoDexager_GUID As String = "620F93A8-B83F-4DF3-AAB9-9A573E8A7F86"
    Friend Const IGameControl_GUID As String = "270F2F44-56AF-45A9-AB7A-75A8EE843A8A"
    Friend Const ILabControl_GUID As String = "CEEAEAF6-F4CB-4D4F-AB65-D60F1A7529CF"
    Friend Const IMoneyZoneModuleBase_GUID As String = "0F1947A1-0395-46DA-B5DC-0475FB6631AF"
    Friend Const INSCollection_GUID As String = "BAA2C7C9-AA4C-4C31-9E2C-2F7EA9C14971"
    Friend Const INSGenericCallback_GUID As String = "B60A4762-6A7F-4636-B48F-8BF7E27698C8"
    ''' <summary>
    ''' IOrder_GUID and the IOrder names after it are each a separate value. A new IOrder entry
    ''' needs a fresh value, not one shifted from a neighbour.
    ''' </summary>
    Friend Const IOrder_GUID As String = "0B2537E5-D30B-43A5-9D96-6176A6282760"
    Friend Const IOrderSupport_GUID As String = "94DB877F-2390-4F5B-891D-994E98C01142"
    ''' <summary>
    ''' A member of a Module is found only after names declared in nearer scopes. A class in this
    ''' assembly that declares its own IOrderCollection_GUID would hide this constant inside that
    ''' class without any warning from the compiler.
    ''' </summary>
    Friend Const IOrderCollection_GUID As String = "EF7E1EA1-CBC8-4CDF-A4C9-CFF9B302C523"
    Friend Const IOrderEventsNotify_GUID As String = "9995FC05-38D7-45FB-A939-329B651B1815"
    Friend Const IOrderHistoryList_GUID As String = "418B45BB-D3F3-4BEE-B984-84FD10184255"
    Friend Const IOrderNotification_GUID As String = "928B4D33-93C9-4FD5-A01A-0760DA99252A"
    Friend Const IOrderNotificationCollection_GUID As String = "33523192-BC32-4D60-BEFD-23507079B594"
    Friend Const IOrderNotificationEventsNotify_GUID As String = "646CBF7B-6B89-48E0-A24E-ACEC5D3F1CAA"
    ''' <summary>
    ''' IOTAnalyzeNotify_GUID and INSAnalyzeNotifyGUID in the first block differ in prefix, in
    ''' suffix style and in value.
    ''' </summary>
    Friend Const IOTAnalyzeNotify_GUID As String = "F3A29D46-851C-449E-8B2C-C62851E724EF"
    Friend Const IOTGraphNotify_GUID As String = "0DEC6D6C-F8E6-421A-9A4D-17837E5982EA"
    Friend Const IOTLanbeTro_GUID As String = "919E333B-97CF-4591-89A2-69C14285D3F1"
    Friend Const IOTUIDataServer_GUID As String = "BDF2CC2E-9A36-4325-8591-00BD99846486"
    Friend Const IOTUtility_GUID As String = "D6499F39-B88C-4793-B2BF-3D305DC710E4"
    ''' <summary>
    ''' IPosition_GUID begins a family of names. IPositionHistoryList_GUID here and
    ''' IPositionHistCollection_GUID further down are distinct values despite their similar meaning
    ''' in name.
    ''' </summary>
    Friend Const IPosition_GUID As String = "721DE764-7415-4CF3-AEC7-AF0122294A97"
    Friend Const IPositionCollection_GUID As String = "586BE767-1E93-4A52-8A6D-B352842C7EC6"
    Friend Const IPositionEventsNotify_GUID As String = "D30720DD-A519-4304-8B69-D839A2B0AD34"
    Friend Const IPositionHistoryList_GUID As String = "C74A2674-7FDD-4B48-9B1D-A271EDECFC37"
    ''' <summary>
    ''' IQuoteEventsNotify_GUID, IQuoteManager_GUID and the TypeQuote names in the types section
    ''' each carry their own value.
    ''' </summary>
    Friend Const IQuoteEventsNotify_GUID As String = "137A45FC-9AE9-4D30-BFF8-3A1A622C8762"
    Friend Const ITradePlanEventsNotify_GUID As String = "A43D9C4A-884E-4F2E-B6B8-B8D72FF243F7"
    Friend Const IQuoteManager_GUID As String = "0DBCFA49-1019-4316-A3F3-530075A0E3A3"
    Friend Const IRoute_GUID As String = "81F9205E-38B8-433A-AEDC-C98569B23BD8"
    Friend Const IRouteCollection_GUID As String = "E58CDE19-E271-4A1C-8AD8-ED429BF93DC3"
    ''' <summary>
    ''' The IFulcrum interface names here and the enuFulcrum names in the classes/UDTs section form
    ''' separate sets of values.
    ''' </summary>
    Friend Const IFulcrum_GUID As String = "A5447687-B889-4AB5-9D3C-FC965BBA2FE6"
    Friend Const IFulcrumManager_GUID As String = "AFF09D59-E547-4BF7-AFC7-AB69620D2128"
    Friend Const IFulcrumNotify_GUID As String = "05412F85-BBEC-419A-BFD9-F4FDFAB1C99F"
    Friend Const IRTManagerEvents_GUID As String = "0187AE0A-E8CF-4310-AB54-095A7C570811"
    Friend Const ISeasonalityModuleBase_GUID As String = "29AD82F0-8721-4E3C-8C7D-50C35E0F4709"
    Friend Const ITradeCondition_GUID As String = "71369735-46D9-42CA-BAA0-C3FF51742772"
    Friend Const ITradePlan_GUID As String = "5A4C8A50-A4FB-40FA-B51F-56DEA8EFE1B0"
    Friend Const ITradePlanTemplate_GUID As String = "475071BB-2818-4DCB-A594-8CF393F8A477"
    Friend Const ITradePlanManager_GUID As String = "D1C156F8-ECC6-4CEA-88DF-E2ABFC7938FC"
    ''' <summary>
    ''' This enu name sits among interface names. A search confined to the enums section will not
    ''' find it.
    ''' </summary>
    Friend Const enuInvestmentMethod_GUID As String = "6FA9EEBA-7E42-4275-B87F-D3C4293DE8D0"
    Friend Const ITradePlanOrder_GUID As String = "613D945B-7DE3-4057-BDE7-5C77BD587434"
    ''' <summary>
    ''' ITradePlanState_GUID and TypeTradePlanState_GUID further down hold different values.
    ''' </summary>
    Friend Const ITradePlanState_GUID As String = "7FA26921-4444-42BF-9731-9F2D2AB706F6"
    Friend Const ITradeStep_GUID As String = "30D8C2FA-D536-498B-940B-D991556F79A8"
    Friend Const INSBrokerage_GUID As String = "5A6B5D99-61F5-4903-9062-D0E3147C2A6F"
    Friend Const IWindowInfo_GUID As String = "DFE217BE-38B6-45AA-AF9C-44675040C682"
    Friend Const IProfitData_GUID As String = "C07CC6EF-634A-49C7-A6F0-664106B62FDD"
    Friend Const ICommandProcessor_GUID As String = "20475C1C-94D2-4442-868D-AEC59C0BEA73"
    Friend Const IOTListBoxOwnerDrawn_GUID As String = "24762398-30F2-49A3-BF3F-20D06B752505"
    ''' <summary>
    ''' INSINIGUID uses the GUID suffix with no underscore, although the names around it use _GUID.
    ''' Only the exact spelling binds.
    ''' </summary>
    Friend Const INSINIGUID As String = "5FB99F3D-DEE9-47C5-8A1B-29C150C75B34"
    Friend Const IVTUserInterface_GUID As String = "DB15965C-E288-4346-85EE-8F08248908A7"
    ''' <summary>
    ''' IWorld_GUID and IWorldManager_GUID, near the end of the module, are separate values set far
    ''' apart in the list.
    ''' </summary>
    Friend Const IWorld_GUID As String = "A0A00E46-9020-4D50-ADE1-10B1AD985045"
    Friend Const ILanraFen_GUID As String = "42F71552-C05C-44E0-854D-27106976595D"
    ''' <summary>
    ''' IDataServer_GUID and IOTUIDataServer_GUID above hold unrelated values.
    ''' </summary>
    Friend Const IDataServer_GUID As String = "20EB8528-3920-4D1C-8C60-3147D6B16B75"
    ''' <summary>
    ''' IVTMDIMainUI_GUID, IVTMDIMainUIPopup_GUID and IVTMDIMain_GUID share a prefix but have three
    ''' unrelated values.
    ''' </summary>
    Friend Const IVTMDIMainUI_GUID As String = "3478CFEC-5ABE-4627-956A-082B4E4E0EAD"
    ''' <summary>
    ''' Guid.Parse also accepts a braced form such as {…}, but the constants here carry no braces. A
    ''' string comparison against braced text fails even when the parsed values are equal.
    ''' </summary>
    Friend Const IVTMDIMainUIPopup_GUID As String = "0E47A5D4-C615-4EA0-B969-A3A2481A13C3"
    Friend Const IVTMDIMain_GUID As String = "928AD42B-979B-49E5-8719-EDF770EFFA4F"
    Friend Const IVTEXE_GUID As String = "36274030-140C-4015-8A8B-41679BDFE267"
    Friend Const IVTLaunch_GUID As String = "C1D438EB-FD50-442C-B7A5-D24C3D996EFB"
    Friend Const IVTWalkForward_GUID As String = "C2748F08-D4EA-47C4-8E1A-FDBCE192F0D1"
    ''' <summary>
    ''' IOptionContract_GUID, IOptionable_GUID and IOptionsManager_GUID differ by a letter or two in
    ''' name, yet each holds its own value.
    ''' </summary>
    Friend Const IOptionContract_GUID As String = "901FF11D-A5D3-4917-9132-C2BAEC9C2FFE"
    Friend Const IOptionable_GUID As String = "6E026723-B70D-4F61-8686-D56181D9591C"
    Friend Const IOptionsManager_GUID As String = "A5A2C279-7738-4A3B-A4E8-BD5F578D44F4"
    Friend Const IPositionHistCollection_GUID As String = "71DFE5EC-8ECC-4229-8E63-0C48B398B300"
    Friend Const IPositionManager_GUID As String = "5678214A-C5AC-4641-86A2-9A5D2EF20AE2"
    Friend Const IOptionFinderSettings_GUID As String = "E50C24B2-4E2B-47DD-B3CE-60AB51242D99"
    Friend Const IOptionSearchSettings_GUID As String = "A179291A-F02D-4FBC-A69E-176DBD042437"
    Friend Const IOptionSearchEquivalency_GUID As String = "162E52A8-E0D3-475D-A6CF-195321C3D1AC"
    Friend Const IOptionSearchDistance_GUID As String = "920C54AE-93D4-4E39-86A5-3566CA69101A"
    ''' <summary>
    ''' IOmniDataDownload_GUID and IOmniDataBatchDownload_GUID on the next line hold separate
    ''' values.
    ''' </summary>
    Friend Const IOmniDataDownload_GUID As String = "5AC1EA80-8D22-40AB-A916-1FD8BC9E9A9D"
    Friend Const IOmniDataBatchDownload_GUID As String = "0655D37A-D070-4435-B0B6-9EC4667815CE"
    ''' <summary>
    ''' IEasySetup_GUID, IEasySetupColumn_GUID and IEasySetupManager_GUID are three distinct values.
    ''' </summary>
    Friend Const IEasySetup_GUID As String = "7CB73EE5-C0D2-407E-9BB9-AB1EB37BCC4B"
    Friend Const IEasySetupColumn_GUID As String = "15C07879-AE64-44C1-BB24-0E8F8C07F087"
    Friend Const IEasySetupManager_GUID As String = "9779A71A-5814-460F-B188-B67E8068E445"
    Friend Const IPeriod_GUID As String = "D54EF169-2A60-4A76-831F-95B50A41B47D"

    ''' <summary>
    ''' This is the class ID and interface ID pair for CSFData. As with the pairs at the top, the
    ''' two values must differ.
    ''' </summary>
    Friend Const CSFDataClassID As String = "3CB8B982-37ED-4AB7-BCDB-39DCE1F9355D"
    ''' <summary>
    ''' If a digit were dropped from a value such as this one, leaving 35 characters, nothing would
    ''' fail at compile time. New Guid or Guid.Parse would throw FormatException on the first parse
    ''' at run time.
    ''' </summary>
    Friend Const CSFDataInterfaceID As String = "7661EB1B-4370-4FE7-B885-C1AC2579D353"
    'end collections/classes

    'begin enums
    Friend Const enuAccountValues_GUID As String = "BAE0973F-F820-4C3D-9CD1-4F6AD12FC12B"
    ''' <summary>
    ''' enuAccountValues_GUID here and enuAccountType_GUID in the classes/UDTs section hold
    ''' unrelated values.
    ''' </summary>
    Friend Const enuBarPos_GUID As String = "65D8740B-0F3C-4725-8D59-02D94975C9E1"
    Friend Const enuBrokerService_GUID As String = "865B6678-7ACD-4CA2-8CBA-5E836896A164"
    Friend Const enuBasketType_GUID As String = "E1F26EEB-8FA3-4E2F-8320-EDAB339369D8"
    Friend Const enuBoxStyle_GUID As String = "70F9F649-FEA7-4E82-A9AD-C09FB8D31F87"
    ''' <summary>
    ''' enuCalculationMethod_GUID, enuCalculationType_GUID, enuDPCalculationType_GUID and
    ''' enumCalculationArrayType_GUID are four separate values that share the Calculation stem.
    ''' </summary>
    Friend Const enuCalculationMethod_GUID As String = "5E770F3A-BC20-4534-BAF3-6F7F36B06929"
    Friend Const enuBrokerHistory_GUID As String = "9B5BA9E8-5D07-47E0-BFA7-A4D6A4018C68"
    Friend Const enuCalculationType_GUID As String = "B0D1CF66-4275-446C-A6F2-30ED0F70A7F3"
    Friend Const enuChartColorScheme_GUID As String = "E9517405-3B7C-442D-8E0D-5E3D4B711EB8"
    Friend Const enuChartField_GUID As String = "D1C64980-3F1B-4774-8B46-01B4ABCBCE70"
    Friend Const enuDataChangedType_GUID As String = "E83E4DC4-2E11-4055-BE83-1387D6EC77F9"
    Friend Const enuDPCalculationType_GUID As String = "FB204637-A408-420E-9346-4D57EB2D88C0"
    Friend Const enuErrorCode_GUID As String = "467022A8-CCAF-4C9D-92A8-8C9973298A92"
    ''' <summary>
    ''' enuFieldType_GUID, enuField_GUID and enuChartField_GUID are three distinct values. Dropping
    ''' the Type suffix from a name selects a different identity.
    ''' </summary>
    Friend Const enuFieldType_GUID As String = "57459B24-7BA8-4C26-9DA2-40AE59CC2514"
    Friend Const enuGraphProp_GUID As String = "E535FECF-8982-4B6A-AF97-B9ED42F1FD9F"
    Friend Const enuGraphType_GUID As String = "DDE04964-3859-49CD-A543-C1B6F378EC65"
    Friend Const enuAITrain_GUID As String = "E527FD89-1828-4782-9889-26078FFC903E"
    Friend Const enuChartType_GUID As String = "4C58D07C-0A4D-4517-909A-11FE4C43A1B6"
    Friend Const enuDirection_GUID As String = "F31E7600-5F71-400B-9B06-E033E9A42A0E"
    Friend Const enuDPConfirmation_GUID As String = "3EFDEDED-F141-4B4E-B645-17EA421E4D52"
    Friend Const enuField_GUID As String = "74E92C17-5607-4224-BB79-59EB84D31631"
    Friend Const enuFillStyle_GUID As String = "D5E00810-BC2E-497E-94C8-C41FE9039D4B"
    Friend Const enuKeyMasks_GUID As String = "E97048A2-823A-48DD-B4A7-E720EC984F08"
    Friend Const enuLineStyle_GUID As String = "DAE77408-1830-4096-B9FF-B54D7814CA8F"
    Friend Const enuIndicatorType_GUID As String = "FD26F195-BBA0-4F04-BA3A-F71BB5BA4ED9"
    Friend Const enuLineFlags_GUID As String = "12043061-87BB-4EB9-B42F-8C0AC2BA031A"
    ''' <summary>
    ''' enumAcceptableSignals_GUID, enuSignals_GUID and enuSignalSign_GUID are separate values.
    ''' </summary>
    Friend Const enumAcceptableSignals_GUID As String = "9E0A1D1C-D4B7-460D-A749-8F58E71BF4B2"
    Friend Const enumCalculationArrayType_GUID As String = "56463777-2EDD-4DD6-BF60-4BE095428CD7"
    ''' <summary>
    ''' enumNotifyPriority_GUID, enuPriority_GUID and enuEventPriority_GUID are three separate
    ''' values. The enum and enu prefixes vary across this section, and each name is kept exactly as
    ''' spelled.
    ''' </summary>
    Friend Const enumNotifyPriority_GUID As String = "367912E8-C562-4603-921E-AF8387C6F229"
    Friend Const enumRunType_GUID As String = "A064447C-4169-4784-A2E1-B5D797A14842"
    Friend Const enuMode_GUID As String = "FF42ACF4-91BB-4033-A825-8131DBDE60B3"
    Friend Const enuMouseButtons_GUID As String = "B927071B-CBA9-44A8-88F4-CB1EEB2B535B"
    Friend Const enumShutdownMethod_GUID As String = "F035AD3B-CB9B-410F-9530-5C8FD53BE79C"
    Friend Const enuNeuralNetworkPass_GUID As String = "5BB092EB-537F-4C47-8413-CD796AC10243"
    Friend Const enuAnalyzedStrategies_GUID As String = "8FF6EC28-113E-49AA-B820-380FA1EF998D"
    Friend Const enuOrderModification_GUID As String = "3AFFCA1C-9F7E-4983-90C6-D5B68151EBFD"
    Friend Const enuOrderTransactions_GUID As String = "BB85E058-A29B-47D9-9594-9D93EF055AF6"
    Friend Const enuMousePointers_GUID As String = "467C18B8-BF14-44A5-99D7-C57C8C37D9D9"
    Friend Const enumVBAScriptType_GUID As String = "E73CC374-A652-4C3F-9D17-AE6AB8F55B52"
    Friend Const enuNSTimeZone_GUID As String = "22ADEF94-FE5D-450C-A73D-607BF058FAF8"
    Friend Const enuParamType_GUID As String = "66ECEAB6-1806-4553-8432-FCBEEAE57E8B"
    Friend Const enuPatternPower_GUID As String = "7FA597F4-BA09-4A76-9EDD-CD081D9F86E0"
    Friend Const enuPCDChartZone_GUID As String = "B993D3F9-8CB7-4F1F-BA96-5FB82A8D3DB2"
    ''' <summary>
    ''' enuPeriodicity_GUID and enuSeasonalityPeriodicity_GUID hold different values. The second of
    ''' them also contains lowercase hex digits.
    ''' </summary>
    Friend Const enuPeriodicity_GUID As String = "CCD0D800-1DA0-4DE5-944B-0486BB14D0BB"
    Friend Const enuPlotScale_GUID As String = "72EE7FBD-148E-4073-A1F7-55D19669A4E6"
    Friend Const enuPriceScalePosition_GUID As String = "558B329B-A2C8-459A-BF92-A293AD371C3C"
    Friend Const enuPriority_GUID As String = "285B127A-1175-464E-97E4-997788B36230"
    Friend Const enuReportTypes_GUID As String = "DC488D37-6AE8-47C0-BF59-C1275D7B29C6"
    Friend Const enuPlaceOrderResult_GUID As String = "84909701-481B-4512-95D0-43F2177F2EAB"
    Friend Const enuPCDDrawMode_GUID As String = "A983923B-9DC2-4E1A-99EE-AF319A84D824"
    Friend Const enuPlotType_GUID As String = "D08F8E98-32E2-46B6-AE9C-1F1A4035AD71"
    Friend Const enuRecalcChart_GUID As String = "71B908E6-E460-4827-839E-AC1DD4D9C158"
    Friend Const enuRTStatistic_GUID As String = "74FB28EC-F783-4B0F-B7C6-3436D7A9CEE8"
    ''' <summary>
    ''' enuService_GUID and enuBrokerService_GUID above hold unrelated values.
    ''' </summary>
    Friend Const enuService_GUID As String = "0974EB91-2271-4714-9CA9-5668EDB34820"
    Friend Const enuSignalSign_GUID As String = "E0E8C901-A98B-4FE4-9236-D0FBDA41924A"
    Friend Const enuSymbolClass_GUID As String = "66273D3D-B999-4A6D-8B68-B2895AC1087B"
    Friend Const enuSystemClass_GUID As String = "C2FA1E2E-6091-43BB-BC1A-345B80D7B867"
    ''' <summary>
    ''' enuTargetMode_GUID and enuTargetMethod_GUID on the next line differ only in their last word
    ''' and hold different values.
    ''' </summary>
    Friend Const enuTargetMode_GUID As String = "9ED91DC1-5B76-407F-87D3-B0B27783BDFC"
    Friend Const enuTargetMethod_GUID As String = "9BDC8099-9ADA-44DF-914B-36CC08747D63"
    Friend Const enuFLColumnClass_GUID As String = "9DA5758A-3148-4D99-A35C-59292B503940"
    Friend Const enuTradingSession_GUID As String = "46068241-0771-48E7-BF7B-60AAB8294E3B"
    Friend Const enuTerm_GUID As String = "748B3CA7-47A9-4970-81A0-8CC82224FE80"
    Friend Const enuSystemSignalsMethod_GUID As String = "FF57E13F-8918-4221-A44E-11A9E94E2AE6"
    Friend Const enuTextAlign_GUID As String = "D48B118A-9329-43D8-A2D9-11DA54C0BBAF"
    Friend Const enuTrackType_GUID As String = "B69C0A39-E305-4176-A81E-77C455700898"
    Friend Const enuVotingStrategy_GUID As String = "2C9102FF-888C-43BA-9743-1A8082832265"
    Friend Const enuZOrder_GUID As String = "8F28B7B9-A12E-453B-BBB4-7355CBFFA9F4"
    Friend Const enuOrderTimeFrame_GUID As String = "F8E7BED8-0F0D-4096-B9BE-616E3C8AF077"
    Friend Const enuPatternDirection_GUID As String = "C9DFFA52-7B0C-4AD6-AC04-5329FB8FB512"
    ''' <summary>
    ''' enuPatternType_GUID, enuPatternDirection_GUID and enuPatternPower_GUID each have their own
    ''' value.
    ''' </summary>
    Friend Const enuPatternType_GUID As String = "6E1E6BDB-DAFC-4BF1-8A08-FE5E61FCCD53"
    Friend Const enuPCDPalette_GUID As String = "4C755847-64FE-41AF-90D8-5C394F25E210"
    Friend Const enuPCDGraphMode_GUID As String = "41EB575B-13F9-475D-B37F-0A8AF7DC5595"
    ''' <summary>
    ''' enuPriceUnit_GUID, enuPrice_GUID and enuPositionUnit_GUID are three distinct values.
    ''' </summary>
    Friend Const enuPriceUnit_GUID As String = "7488DA78-7C94-4D58-9A98-B4AE4E79593F"
    Friend Const enuMoneyZoneUnit_GUID As String = "BA1897D6-0D52-4598-95B5-57EF6E295070"
    Friend Const enuMoneyZoneHistorical_GUID As String = "D8338D2B-324B-47CE-84DD-840BE97BF8A4"
    Friend Const enuRTStartup_GUID As String = "649322AF-8083-4302-993D-44E64E439154"
    Friend Const enuSignals_GUID As String = "CB15B95E-EE73-4C64-B578-CCA4F75AE13C"
    Friend Const enuSymbolType_GUID As String = "11B47074-446F-470B-BDC6-A50748B686BC"
    Friend Const enuSystemPlotType_GUID As String = "0720D7C6-6695-4FA8-B2A8-7E5D4CD5EB0B"
    Friend Const enuTextFormat_GUID As String = "74F49247-F710-4774-BFE5-8BEAFAF51FC9"
    Friend Const enuVBACompileProject_GUID As String = "77CB1988-0118-41B5-83F4-9804B8D625C1"
    ''' <summary>
    ''' ScrollDirection_GUID carries no enu or enum prefix although it sits in the enums section, so
    ''' a search by prefix misses it.
    ''' </summary>
    Friend Const ScrollDirection_GUID As String = "C261F9B5-3EAE-481A-B860-8CBE28A159EC"
    Friend Const enuRTStatusCode_GUID As String = "546AB063-59A1-4FCF-B2F8-A71FC355702C"
    Friend Const enuStops_GUID As String = "9141D99E-0E96-4605-B59E-2A6BF5C88600"
    Friend Const enuSystemPalette_GUID As String = "BF52F3F2-83C6-42AD-A0A5-0CCD893E6A48"
    Friend Const enuTestPeriodType_GUID As String = "A8412E4F-3B66-410A-B326-FB8A1DD8C547"
    Friend Const enuUnitType_GUID As String = "D70FD3F7-6714-42BF-929A-CB603731BBA1"
    ''' <summary>
    ''' GivenProperty_GUID has no prefix either and must be referenced by this exact name, case
    ''' aside.
    ''' </summary>
    Friend Const GivenProperty_GUID As String = "0950B85F-0D56-4CBB-8EBD-6B0F3A11EE43"
    Friend Const enuGlobalCurrencyIndicator_GUID As String = "8A9DA323-AD46-4595-89F1-7A7C7D51C854"
    Friend Const enuSimulationPeriod_GUID As String = "1390F904-5D6A-41E2-A7A6-713B597BE9BC"
    Friend Const enuSymbolSource_GUID As String = "6CE3EF6A-D013-40B9-96DD-6F2F1D553FAA"
    Friend Const enuAllocationMode_GUID As String = "1B6873E7-D0A3-4A35-87F4-514490CF5A61"
    Friend Const enuPositionUnit_GUID As String = "A2F6DEAD-9055-4E91-AECC-C20F3F3E0759"
    Friend Const enuCommandId_GUID As String = "DED1A74B-C49E-4003-B77A-646A9D6751C7"
    ''' <summary>
    ''' enuProfileMode_GUID and enuProfileType_GUID on the next line hold separate values.
    ''' </summary>
    Friend Const enuProfileMode_GUID As String = "964429C0-15C3-41A0-862B-90C896FFF39C"
    Friend Const enuProfileType_GUID As String = "2903BABB-AF22-41C7-8B9D-F97B6FE89A73"
    Friend Const enuEntryCalcOptions_GUID As String = "62B3FE6F-5FBB-4260-BD5C-47933EBF903A"
    Friend Const enuOwnerDrawn_GUID As String = "A5BF55A4-69EF-4530-968F-70AFF0846C87"
    Friend Const enuDrawCommand_GUID As String = "1641F520-1E73-49B7-8CC3-A06F176B9233"
    Friend Const enuScanList_GUID As String = "CA8AC946-C015-4EDB-9004-CBF42A66054F"
    Friend Const enuSymbolCommand_GUID As String = "EFB5AA7C-F0E4-4A3D-B0A0-D07EBB6AAFA9"
    Friend Const enuSymbolTestPriority_GUID As String = "96DD2ED7-9E0A-4A07-A21D-FF0D32C02405"
    Friend Const enuProcessRequire_GUID As String = "F6672886-5D91-4C66-B7F0-26D369F94FF4"
    Friend Const enuOptionTargetType_GUID As String = "21C59EEC-4D6B-4F7C-9EC8-FB039DDD1494"
    Friend Const enuOptionFinderDirection_GUID As String = "0B22EB72-06F7-49BE-BA3F-68247B6ED742"
    Friend Const enuOptionSearchObjective_GUID As String = "C9F69DC3-4405-47AE-B872-0E0C1994C486"
    Friend Const enuLegOperator_GUID As String = "3FC66756-EE36-4020-9C22-2C3D3EB06691"
    Friend Const enuReleaseType_GUID As String = "DA1D0C53-1B6D-468A-9E81-EB392807B992"
    Friend Const enuLockType_GUID As String = "638E185E-337E-4CAE-911D-F2AA34AF9A2A"
    Friend Const enuPortSimCompareField_GUID As String = "B64C6BE8-51F8-44D7-97B2-271F7AFB1B42"
    ''' <summary>
    ''' typePortSimCompareField_GUID sits among the enums, next to enuPortSimCompareField_GUID, and
    ''' has its own value. The two names differ only in prefix.
    ''' </summary>
    Friend Const typePortSimCompareField_GUID As String = "D84B32C8-E65F-444C-A5EA-C88FE67CBB0E"
    'end enums

    'begin classes/UDTs
    Friend Const enuAccountType_GUID As String = "C5CF4F97-0F88-4FA3-AB5E-50A6861BC0E5"
    ''' <summary>
    ''' This section is marked classes/UDTs but opens with enu names, and the enums section above
    ''' also holds a type name. The begin and end markers are only for reading. Moving a constant
    ''' between sections changes nothing, because only its name and value count.
    ''' </summary>
    Friend Const enuAlertStatus_GUID As String = "8DB8AF6C-BF28-4506-A1A4-AFD25F315F8D"
    Friend Const enuAlertType_GUID As String = "2CE2241F-5F1E-47A2-BC46-EE60FFD6582B"
    ''' <summary>
    ''' enuAnalysisChangedType_GUID and enuDataChangedType_GUID in the enums section hold separate
    ''' values.
    ''' </summary>
    Friend Const enuAnalysisChangedType_GUID As String = "947787B5-8977-4735-B26D-5880F39E436F"
    Friend Const enuCheckState_GUID As String = "63162BD8-C812-436E-84CB-792EC317EA6C"
    Friend Const enuCommissionReference_GUID As String = "B22574C0-9A53-48ED-8F56-936FBFB0C9B6"
    Friend Const enuBadTicksFilter_GUID As String = "0D5F6AA0-F4A7-4E9C-B40B-A843C290B12F"
    Friend Const enuTemplateTarget_GUID As String = "AA57CAA1-EE73-4120-B99B-E2EF1EF868EC"
    Friend Const enuOptionsClass_GUID As String = "654AEF7C-73DF-469E-B95D-2FE02DC42472"
    Friend Const enuConditionType_GUID As String = "1E69F0C0-6111-466C-A39C-198041D2876C"
    Friend Const enuEntryType_GUID As String = "0F3C5BF6-7583-4719-B13A-2409DCE41749"
    Friend Const enuMarketSide_GUID As String = "D846ECE8-6521-4B6E-925D-1C2C4A67215F"
    ''' <summary>
    ''' The three enuFulcrum rule and condition names here are separate from enuConditionType_GUID
    ''' and ITradeCondition_GUID.
    ''' </summary>
    Friend Const enuFulcrumArmedRule_GUID As String = "7E757DCC-1D8A-4719-B50D-F133AFF90FF8"
    Friend Const enuFulcrumTradeRule_GUID As String = "E75982DA-901A-4A2B-A1F5-20A9BF86610E"
    Friend Const enuFulcrumTradeCondition_GUID As String = "2E2618F4-8025-4558-A7D6-F789AD856ADC"
    Friend Const enuFulcrumState_GUID As String = "AD62F47C-ABD6-4CCE-B7FA-634C8A7867CF"
    Friend Const enuPositionType_GUID As String = "D86CF5C4-9488-4663-BF07-1360A9E7290B"
    ''' <summary>
    ''' enuOrderClass_GUID, enuOrderAction_GUID, enuOrderEvent_GUID and enuOrderType_GUID are four
    ''' distinct values. enuOrderEvent_GUID is also separate from IOrderEventsNotify_GUID.
    ''' </summary>
    Friend Const enuOrderClass_GUID As String = "4D8487C5-F4D1-421C-90F6-AA900F1FB890"
    Friend Const enuOrderAction_GUID As String = "E6F15C9A-17BF-444D-941D-171BB06A0F31"
    Friend Const enuOrderEvent_GUID As String = "7EAA77BD-D8FB-4803-8189-1B5C1116D083"
    Friend Const enuOrderType_GUID As String = "AFEC4D9A-3918-4791-A841-C36E9F2541B3"
    Friend Const enuOffsetDirection_GUID As String = "E50A256F-09C9-47C9-A133-F3882D15CA62"
    Friend Const enuOffsetUnit_GUID As String = "DB849AD2-DF8E-42DB-9775-559746D009DD"
    ''' <summary>
    ''' enuTradeType_GUID here and enuTradeTypes_GUID further down differ by one letter and hold
    ''' different values.
    ''' </summary>
    Friend Const enuTradeType_GUID As String = "5D0E9B78-B783-4516-AFBC-5792D097DB8F"
    Friend Const enuSDKCollectionType_GUID As String = "93DBF25E-14E6-4617-845C-32B7362BD20E"
    Friend Const enuTaxType_GUID As String = "4AD6BBB8-C736-45E3-9CE2-1D2252582E7F"
    Friend Const enuTimeInForce_GUID As String = "E442FB12-2021-4E5C-8176-ECD84BAD58CA"
    ''' <summary>
    ''' enuTransactionType_GUID, enuOrderTransactions_GUID and the Transaction type names below each
    ''' hold their own value.
    ''' </summary>
    Friend Const enuTransactionType_GUID As String = "440D4DEE-11A0-4CAD-B3C2-1715D2428BDB"
    Friend Const enuTSType_GUID As String = "B1DCCB20-831D-46BC-A8C8-8F812F8F8EB6"
    Friend Const enuValidationError_GUID As String = "08485149-1618-4E13-AFB8-99018913501D"
    Friend Const enuVirtualType_GUID As String = "0DE59ED7-9908-40ED-9D47-00CF7390492C"
    Friend Const enuVolumeType_GUID As String = "656DC3F4-94DF-4BA1-BDDC-AB04D95FFAFC"

    ''' <summary>
    ''' The Type names from here on share one prefix, yet each holds an unrelated value.
    ''' TypeAccountTransaction_GUID and TypePositionTransaction_GUID are two examples.
    ''' </summary>
    Friend Const TypeAccountTransaction_GUID As String = "3CFFFA66-9C51-4FE7-8428-EF8B65FAE4FD"
    Friend Const TypeAccountCommission_GUID As String = "4EB3169D-B275-4CC5-A118-4E0AB8C0F079"
    Friend Const TypeLevel2Quote_GUID As String = "05E18885-B7F2-4F93-A0A3-E905618AFB98"
    Friend Const TypeOrderDetails_GUID As String = "A472E284-1F4A-4D48-B21D-0B7327225B1A"
    Friend Const TypePositionTransaction_GUID As String = "4C3ED978-3064-46CC-940A-7FC7F2BF56C0"
    Friend Const TypeQuote_GUID As String = "BC52CA2F-62AC-48BD-A67D-127000A143CD"
    ''' <summary>
    ''' TypeTradePlanState_GUID, TypeTradePlanStateOrder_GUID, TypeTradePlanStateVirtual_GUID and
    ''' TypeTradePlanStateFulcrum_GUID further down are four distinct values.
    ''' </summary>
    Friend Const TypeTradePlanState_GUID As String = "BCB40893-0E17-41DF-B68F-155D8DC913CB"
    Friend Const TypeStopInfo_GUID As String = "DAF63EC9-508F-4D57-B1FD-778C5F06C9AA"
    Friend Const TypeTSQuote_GUID As String = "4B633E53-57F6-4AED-9673-BE4C970459A4"
    ''' <summary>
    ''' TSTATS_GUID is written all in capitals, but VB names ignore case. TypeSysStats_GUID below
    ''' holds a different value.
    ''' </summary>
    Friend Const TSTATS_GUID As String = "68D0FC29-2384-4058-8934-3DBD5972AFBB"
    ''' <summary>
    ''' tTrendLine_GUID, enuTrendlineProp_GUID and enuTrendlineLineProp_GUID are three separate
    ''' values despite the shared stem.
    ''' </summary>
    Friend Const tTrendLine_GUID As String = "8360A922-2669-4903-9F47-639B323F1281"
    Friend Const TypeOrderRec_GUID As String = "7968AEC8-49E2-4B8C-961D-10C74206CF88"
    Friend Const TypePatternData_GUID As String = "DB77A458-BD24-4ADD-BC08-1740CCD941CC"
    Friend Const TypePlotTemplate_GUID As String = "27B58684-F92E-4908-9FAF-DD03570EF6CC"
    Friend Const TypeSymbolInfo_GUID As String = "E7D92CB2-4799-45F0-B447-052BFE8FF3DE"
    Friend Const TypeResult_GUID As String = "52EA14CD-AD6D-4529-BF43-FA43EBF7E7A2"
    Friend Const TypePatternResult_GUID As String = "7E2A3691-4918-46ED-AA0A-57D37B383BAE"
    Friend Const TypeAnalyzeSettings_GUID As String = "5F10185C-43E2-44D7-BEBA-ECBC9C5F81B2"
    ''' <summary>
    ''' tSymbol_GUID, TypeSymbolInfo_GUID and TypeCCSymbol_GUID are three different values. The t
    ''' and Type prefixes do not mark the same identity.
    ''' </summary>
    Friend Const tSymbol_GUID As String = "82337EA6-AF59-47B9-B9C6-9D8FC9D32D1E"
    Friend Const TypeSysStats_GUID As String = "E9B08E6A-4EAA-4E06-BC36-BE4462BA6177"
    ''' <summary>
    ''' TypeTradeCommissions_GUID, TypeAccountCommission_GUID and enuCommissionReference_GUID are
    ''' distinct values.
    ''' </summary>
    Friend Const TypeTradeCommissions_GUID As String = "39E61F25-B648-4460-B711-C1FEFFEBBFFB"
    Friend Const TypeProfitBaseFields_GUID As String = "880319F5-3E40-4116-B2B6-56F8892B8837"
    Friend Const TypePlaceOrderDetails_GUID As String = "761582DC-380D-48CE-9AC1-137E1DBF49E2"
    Friend Const TypeExitInfo_GUID As String = "3635671A-BEDE-4058-95A8-6E3EDBDBDB0B"
    Friend Const TypePositionInfo_GUID As String = "6B1A16D1-9BE6-47B9-9C8B-BA83C2808850"
    ''' <summary>
    ''' This value has lowercase hex digits in its fourth group. Parsed as a System.Guid it equals
    ''' the all-uppercase spelling. A plain String comparison with the uppercase spelling returns
    ''' False, though, so compare it as a Guid, not as text.
    ''' </summary>
    Friend Const TypeThrottleTrade_GUID As String = "49BB262E-069C-4c38-B3AD-85FE2B215261"
    Friend Const TypeSimulationParams_GUID As String = "DD323836-E8E7-4182-A31D-45CE24DDF2C3"
    Friend Const TypeStrategyFinderSettings_GUID As String = "3EAF0DAE-CAB9-41C4-80B3-37FF98E35E15"
    Friend Const TypeStrategyRecord_GUID As String = "37BC8573-DEC1-4963-80E0-687EE19A815C"
    ''' <summary>
    ''' tScale_GUID, TypeUserScale_GUID on the next line and enuPlotScale_GUID each hold their own
    ''' value.
    ''' </summary>
    Friend Const tScale_GUID As String = "238CD9E2-F678-4B36-AAB3-6C7D84F2CAF3"
    Friend Const TypeUserScale_GUID As String = "DAD9A310-5BBE-4BBE-BBCE-4921943286CE"
    Friend Const enuGroupVotingMethod_GUID As String = "B4CFC315-4BDF-4152-BADD-2C678A787D5A"
    Friend Const TypeGroupTraderSettings_GUID As String = "478D1935-1889-4987-BC2F-E10F5D1150F3"
    Friend Const enuTrendlineLineProp_GUID As String = "AF33D802-E3B0-4D84-9CD2-4D984B5E8FDE"
    Friend Const enuTrendlineProp_GUID As String = "A18584E4-483C-4B86-98D3-3BE303814591"
    Friend Const enuFulcrumProp_GUID As String = "80B49D5B-9730-4DD8-BC34-63ADDD18EDBF"
    Friend Const TypePoint_GUID As String = "06D32654-CC9F-4F8F-A58B-895D6DCC99AD"
    ''' <summary>
    ''' t_RTFieldChange_GUID has an underscore after its t prefix, unlike tScale_GUID and
    ''' tSymbol_GUID. Only this exact spelling binds, case aside.
    ''' </summary>
    Friend Const t_RTFieldChange_GUID As String = "138F184F-9DF7-4AC5-85E4-C324BB4D0547"
    Friend Const TypeBarInfo_GUID As String = "F09C3067-DE76-47F3-BDE2-3599DF0DAA51"
    Friend Const TypeQuoteInfo_GUID As String = "FB694D64-C6BF-45D3-BB5B-E2A1F008BEA5"
    Friend Const enuChartSpeed_GUID As String = "742CC5E9-AF8D-4857-B25F-B2A0485C97D4"
    ''' <summary>
    ''' This is the plural name. The singular enuTradeType_GUID has a separate value.
    ''' </summary>
    Friend Const enuTradeTypes_GUID As String = "D7AD526B-B0EE-431F-8B41-C551EF35B203"
    Friend Const enuListRunOptions_GUID As String = "A4D0EC70-548B-4531-B2B6-B9D335151C92"
    Friend Const enuStrategyExitType_GUID As String = "CFFAB309-3CA4-4AE0-ACDE-E6C38754B167"
    Friend Const enuStrategyOptimizationType_GUID As String = "9B21048B-9B7C-45B0-A4AA-1FA71AB44B99"
    ''' <summary>
    ''' The five TypeHotStrategyFinder names that start here hold values separate from
    ''' TypeStrategyFinderSettings_GUID above.
    ''' </summary>
    Friend Const TypeHotStrategyFinderSettings_GUID As String = "E5E974AD-2B90-4F16-B40E-15B4C6303CBB"
    Friend Const TypeHotStrategyFinderStats_GUID As String = "3129180C-93EB-47CE-AEDD-CF11E9A5EC2E"
    Friend Const TypeHotStrategyFinderResults_GUID As String = "3AB98CE9-5DB6-4726-969E-F9CCC47A6CD5"
    Friend Const TypeHotStrategyFinderBin_GUID As String = "4E3A1A59-1E03-4376-86E0-F3C3115F86A4"
    Friend Const TypeHotStrategyFinderRunResults_GUID As String = "FC31D51E-2A35-4A95-9F2B-2152BC2B14BA"
    Friend Const enuPivotPointType_GUID As String = "3A2AA077-45C6-49F6-AEDC-B46156773D2F"
    Friend Const TypeSortRecord_GUID As String = "F7F9B7C8-688F-41A3-A269-B2F55CDDDB3A"
    Friend Const enuSortType_GUID As String = "20980A71-CC69-4AD5-919B-2FFF91329C86"
    ''' <summary>
    ''' The C names here each carry a single _GUID value, unlike CBaseLib, CGlobals and CSFData,
    ''' which each carry a class ID and interface ID pair.
    ''' </summary>
    Friend Const COrderStrategy_GUID As String = "BE541B1C-BFF1-4C35-9F08-4C166B30A265"
    Friend Const COrderTradePlan_GUID As String = "6A8B7AEA-AE17-4C11-B549-7AEDBD407C77"
    ''' <summary>
    ''' CEquityParameters_GUID and the three CEquity names after it hold four distinct values.
    ''' </summary>
    Friend Const CEquityParameters_GUID As String = "E253C095-27DA-4210-B4D2-E16CA308DE34"
    Friend Const CEquityOrder_GUID As String = "8534E19F-80FE-4728-B482-440284E21853"
    Friend Const CEquityStatistics_GUID As String = "131447DF-CF7D-4B69-9238-43925E40C130"
    Friend Const CEquityRunDetails_GUID As String = "D8398E2A-A2C7-4711-BDCA-6EF00D919350"
    Friend Const enuPrice_GUID As String = "3DCD2A26-DD08-40EB-B7AA-BEB7EF57B1EB"
    Friend Const enuFLGrid_GUID As String = "114BA9E8-A510-47B3-99BD-F5ED374867D0"
    Friend Const enuDeleteData_GUID As String = "88B79DC9-A7DD-411D-804D-2713D35030B9"
    Friend Const TypeCCSymbol_GUID As String = "AD0852B1-5243-4626-8FA1-DFAAE6D804A5"
    Friend Const enuSignalAlertDirection_GUID As String = "6D92376A-32D4-4754-B165-4593031C6202"
    ''' <summary>
    ''' The name is spelled TypePatterinfo_GUID, and no TypePatternInfo_GUID is declared in this
    ''' module. It is also separate from TypePatternData_GUID and TypePatternResult_GUID.
    ''' </summary>
    Friend Const TypePatterinfo_GUID As String = "E9127DAB-7C33-464F-A9B4-ACBECEE40123"
    Friend Const enuImportType_GUID As String = "5014CEFD-456B-4651-A000-04FC5A2D9EE9"
    Friend Const enuPitchforkProp_GUID As String = "82D28DD0-417F-49E9-87C6-A1738A2300C7"
    Friend Const enuOutRangeProp_GUID As String = "12939A1E-528F-41ED-891B-1A044B0F9A38"
    ''' <summary>
    ''' The suffix is spelled _Guid, not _GUID. VB names ignore case, so callers may write either. A
    ''' new constant named TypeOptionCurvesInfo_GUID would clash with this one instead of being a
    ''' separate name.
    ''' </summary>
    Friend Const TypeOptionCurvesInfo_Guid As String = "BA6E6312-7964-4B96-A1F1-8CE5758ABFB3"
    Friend Const TypeTradePlanStateOrder_GUID As String = "B972AA5E-1963-4AE3-A740-20023FB74F17"
    Friend Const TypeTradePlanStateVirtual_GUID As String = "725158C3-8A25-46DC-9D7B-9A34E627B17F"
    Friend Const TypeTradePlanStateFulcrum_GUID As String = "E043B872-BA73-4514-A198-ED48805AD224"
    Friend Const enuHigherTimeframesMethod_GUID As String = "6BD760F1-BDF2-42D2-8B2F-AA7AD15971A3"
    ''' <summary>
    ''' This name begins with eenu, unlike the enu names around it. A reference written with enu
    ''' alone finds no declaration here.
    ''' </summary>
    Friend Const eenuPasteSymbolsAction_GUID As String = "D57DE9E7-2F22-4FB8-ADFE-8A9B36CA87E7"
    ''' <summary>
    ''' enuOptionType_GUID, enuOptionsClass_GUID and enuOptionTargetType_GUID are separate values.
    ''' </summary>
    Friend Const enuOptionType_GUID As String = "2F874079-F98C-4D49-92F9-3C0FAD485E21"
    Friend Const enuModelingDataUpdate_GUID As String = "BD7E29B0-4481-4512-AA9A-909105FBC51C"
    Friend Const enuNTBCalcPrice_GUID As String = "3EC711D1-CB03-4433-A8E6-9C94D0D5A39C"
    ''' <summary>
    ''' This value and the next two also contain lowercase hex digits. As above, they match their
    ''' uppercase spellings only when compared as Guid values.
    ''' </summary>
    Friend Const enuEventPriority_GUID As String = "0F2C08A6-AB0D-43b5-8276-7509D6B45394"
    Friend Const enuSeasonalityPeriodicity_GUID As String = "1BF54E63-5350-4b0c-9B9E-08E71C08A32B"
    Friend Const enuSeasonalityFloatingPeriod_GUID As String = "8E4B832D-51AB-4a82-AB63-0C04B6816AF3"

    ''' <summary>
    ''' ctlBase_GUID and ctlVB6UserControlBase_GUID further down hold unrelated values, though both
    ''' names end in Base.
    ''' </summary>
    Friend Const ctlBase_GUID As String = "C1C9FD8D-DBE5-411C-A434-AEC3429092A9"
    Friend Const ctlNSListViewExtended_GUID As String = "B95EC88B-497C-49AD-A0DD-5317266BFD26"

    Friend Const ctlVB6UserControlBase_GUID As String = "F3F06A4D-46A0-48D9-81CE-E27ACBB14801"

    ''' <summary>
    ''' CEntryDetails_GUID is separate from enuEntryType_GUID and enuEntryCalcOptions_GUID.
    ''' </summary>
    Friend Const CEntryDetails_GUID As String = "C768D593-B217-4EF2-91F1-DF6C2F1D065C"
    Friend Const CChromosome_GUID As String = "DD9FC7BD-0CDD-4991-8A17-4E15B84239FE"
    ''' <summary>
    ''' CPNFBox_GUID and CPNFColumn_GUID on the next line hold separate values. CPNFBox_GUID is also
    ''' unrelated to enuBoxStyle_GUID.
    ''' </summary>
    Friend Const CPNFBox_GUID As String = "12D45902-26F6-421C-B973-70DB238B129E"
    Friend Const CPNFColumn_GUID As String = "754F42EF-0084-41D0-9C43-AC2AAF12C900"

    ''' <summary>
    ''' frmBase carries three identifiers: class, interface and event. All three must stay distinct
    ''' from each other and from every other value in this module.
    ''' </summary>
    Friend Const frmBaseClassID As String = "F3996F40-0568-4D86-BD3A-E10BDBDB779A"
    ''' <summary>
    ''' frmBaseInterfaceID ends in ID, as CSFDataInterfaceID does, while the CBaseLib and CGlobals
    ''' pairs end in Id. Case in a VB name makes no difference.
    ''' </summary>
    Friend Const frmBaseInterfaceID As String = "E8BA81E0-010E-4DF1-8AD5-8D95F90AB38F"
    ''' <summary>
    ''' The event identifier is the third value for frmBase, so it cannot be derived from the class
    ''' or interface value beside it.
    ''' </summary>
    Friend Const frmBaseEventID As String = "78AB44F3-0D4B-428F-88EB-115B6FB47052"

    ''' <summary>
    ''' IWorldManager_GUID sits at the end of the module, apart from IWorld_GUID among the interface
    ''' names. The two hold different values.
    ''' </summary>
    Friend Const IWorldManager_GUID As String = "8C065247-ECE1-44D8-BD3A-F5C524FDADCD"

    ''' <summary>
    ''' A new constant needs a freshly generated GUID. Copying a neighbouring value or editing a few
    ''' of its digits risks a duplicate, and two names sharing one value would give two types one
    ''' identity.
    ''' </summary>
    Friend Const IPairTraderModuleBase_GUID As String = "AE40D86E-72DE-41E9-9A9B-EEDCC1DAEDD5"
    'end classes

End Module
