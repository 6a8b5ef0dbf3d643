' Declares what the main application object offers its form layer: status queries, shutdown,
' built-in test runs, forwarded window and input events, rendering hooks, and a handler for each
' menu item and timer tick. Window-level events carry a Short window ID, so one implementer serves
' several windows through the same methods. Mouse and key handlers take most arguments ByRef, so
' the implementer can change the values the caller sees once the call returns. IVTMDIMainUI is the
' matching contract in the other direction, and many tick handlers here have an Enabled property
' there.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid attribute fixes this interface's COM identity; COM callers built against it rely on it
''' staying the same.
''' </summary>
<Guid("A8A82164-3F71-474F-9367-938003247BE7")> Public Interface IVTMDIMain

    'Used to set VTEXE.Global before we have popped up the main form.
    ReadOnly Property GetgoGlobals() As Object

    ''' <summary>
    ''' Both flags come back through ByRef parameters rather than a return value, so the caller must
    ''' pass variables it can read after the call.
    ''' </summary>
    Sub VTStatus(ByRef bInitialized As Boolean, ByRef bExiting As Boolean)

    ''' <summary>
    ''' The caller picks the shutdown path by passing an enumShutdownMethod value.
    ''' </summary>
    Sub CloseVT(ByVal nMethod As enumShutdownMethod)
    ''' <summary>
    ''' Pass or fail is the return value, while the diagnostic text and the total run time come back
    ''' through the ByRef arguments.
    ''' </summary>
    Function RunSmokeTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single) As Boolean
    ''' <summary>
    ''' Same shape as RunSmokeTest, with a third ByRef output, sCulpritsEmails, passed back
    ''' alongside the message and run time.
    ''' </summary>
    Function RunFullTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single, ByRef sCulpritsEmails As String) As Boolean

    Sub FormLoad()
    Sub SubmitLogs()


  ''' <summary>
  ''' Pairs the Short window ID used by every later form event with the window's native handle,
  ''' passed as an Integer.
  ''' </summary>
  Sub HandleCreated(ByVal nWindowID As Short, ByVal hWnd As Integer)

  ''' <summary>
  ''' Three rendering hooks sit next to the window events; PreventShadows is the only one that takes
  ''' an argument, a Boolean render switch.
  ''' </summary>
  Sub PreventShadows(ByVal bRender As Boolean)
  Sub PresentDirectX()
  Sub DisplayChanged()

  ''' <summary>
  ''' Every form event from here on takes the Short window ID first, so a single implementer can
  ''' route each call to the right window by that ID.
  ''' </summary>
  Sub FormMove(ByVal nWindowID As Short)
    Sub FormResize(ByVal nWindowID As Short)
    Sub FormDblClick(ByVal nWindowID As Short)
    ''' <summary>
    ''' Button, shift and both coordinates are ByRef in the down, move and up handlers, so the
    ''' implementer can alter them and the caller sees the changed values.
    ''' </summary>
    Sub FormMouseDown(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single)
    Sub FormMouseMove(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single)
    Sub FormMouseUp(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single)
    ''' <summary>
    ''' Unlike the other mouse handlers, every argument here is ByVal, so nothing can be passed
    ''' back, and the wheel delta is an Integer rather than a Short.
    ''' </summary>
    Sub FormMouseWheel(ByVal nWindowID As Short, ByVal nButton As Short, ByVal nShift As Short, ByVal nDelta As Integer, ByVal fX As Single, ByVal fY As Single)
    Sub FormMouseLeave(ByVal nWindowID As Short)

    ''' <summary>
    ''' nKeyAscii and nShift are ByRef, so the implementer can change or clear the key the caller
    ''' goes on to use; FormKeyPress passes back only the key.
    ''' </summary>
    Sub FormKeyDown(ByVal nWindowID As Short, ByRef nKeyAscii As Short, ByRef nShift As Short)
    Sub FormKeyPress(ByVal nWindowID As Short, ByRef nKeyAscii As Short)

    'Format subscriptions text depending on selected language
    Function FormatSubscriptionsInfo() As String

  ''' <summary>
  ''' The nested enum has its own Guid attribute, giving it a COM identity separate from the
  ''' enclosing interface.
  ''' </summary>
  <Guid("1426F71A-2EC1-4666-B2C5-0109F54962E2")> _
  Enum enuPasteSymbolsAction
    ''' <summary>
    ''' With no explicit values the members are 0, 1 and 2 in declaration order, so inserting or
    ''' reordering members changes what an already stored or marshalled number means.
    ''' </summary>
    enuCurrentGroup
    enuNewGroup
    enuAutoGroup
  End Enum

  '*******************************************************************************
  ' Menu and key events
  '*******************************************************************************
  Sub mnuEditBrokerSettingsClick()
  ''' <summary>
  ''' Menu handlers take no arguments unless the action needs a value from the caller, such as a
  ''' profile name, file path, caption or flag.
  ''' </summary>
  Sub mnuEditTradePlansClick()
  Sub mnuEditPatternsClick()
  Sub mnuEditToDoListClick()
  Sub mnuEditEliteTraderClick()
  Sub mnuEditVotePCsClick()

  Sub mnuEditVBAClick()
  Sub mnuExchangeEditClick()
  Sub mnuFileImportDataClick()

  Sub mnuPopupAddSymbolClick()
  Sub mnuPopupFLCopySymbolsClick()
  ''' <summary>
  ''' The only symbol popup handler with an argument: the caller's enuPasteSymbolsAction picks the
  ''' current group, a new group or the auto group.
  ''' </summary>
  Sub mnuPopupFLPasteSymbolsClick(ByVal pasteAction As enuPasteSymbolsAction)
  Sub mnuPopupEditTransformMultiplierClick()
  Sub mnuPopupPlaybackBookmarksClick()
  Sub mnuPopupPlaybackLabmodeClick()
  Sub mnuPopupPositionsClosePositionClick()
  Sub mnuPopupPositionsPropertiesClick()
  Sub mnuPopupPositionsCreateChartBookClick()

  Sub mnuPrintReportsClick()

  Sub mnuToolsClick()
  Sub mnuHelpDalrizaClubClick()
  Sub mnuHolidayEditClick()
  Sub mnuViewBrokerageClick()
  Sub mnuViewQuickTradeClick()
  Sub mnuViewPositionsClick()
  Sub mnuViewFulcrumManagerClick()
  Sub mnuViewTradeThrottleClick()
  Sub mnuViewOmniFundsMethodClick()
  Sub mnuViewOmniFundsClick()

  ''' <summary>
  ''' The file profile handlers receive the profile as a string from the caller;
  ''' mnuFileOpenProfileClick names its argument sProfileName instead.
  ''' </summary>
  Sub mnuFileDeleteClick(ByVal sProfile As String)
  Sub mnuFileNewClick(ByVal sProfile As String)
  Sub mnuFileOpenClick(ByVal sProfile As String)
  Sub mnuFileOpenProfileClick(ByVal sProfileName As String)
  Sub mnuFileImportListClick(ByVal sCaption As String)
  ''' <summary>
  ''' Both the scans flag and the file path come from the caller, so the same handler serves every
  ''' import source in the menu.
  ''' </summary>
  Sub mnuFileImportFromOtherProductsClick(ByVal bScans As Boolean, ByVal sFile As String)
  Sub mnuFileImportBrowseClick(ByVal sFile As String)
  Sub mnuFileSaveAsClick(ByVal sProfile As String)
  Sub mnuEditSymbolListClick()
  Sub mnuEditTransformClick()
  Sub mnuToolsOptionsClick()
  Sub mnuToolsImportPriorSettingsClick()
  Sub mnuToolsMoneyZoneClick()
  Sub mnuToolsTradeScopeClick()
  Sub mnuToolsInitializeDatafeedClick()
  Sub mnuToolsDisconnectClick()
  Sub mnuToolsEnableGeometryServerClick()
  Sub mnuToolsDisableGeometryServerClick()

  ''' <summary>
  ''' The manual's path is handed in by the caller rather than chosen inside the handler.
  ''' </summary>
  Sub mnuHelpManualClick(ByVal sPath As String)
  Sub mnuHelpContentsClick()
  Sub mnuHelpIndicatorsSystemsClick()
  Sub mnuWhatsNewClick()
  Sub mnuHelpTutorialsClick()
  Sub mnuHelpVisualTraderHomeClick()
  Sub mnuHelpTechnicalSupportClick()
    Sub mnuHelpRemoteSupportClick()
  Sub mnuHelpForumClick()
  Sub mnuHelpRegistrationClick()
  Sub mnuHelpAboutClick()
    Sub mnuHelpGXTraderQuickStartClick()

  ''' <summary>
  ''' The test handlers are argument-free except mnuTestMeasurementSpecificClick, which receives the
  ''' measurement name.
  ''' </summary>
  Sub mnuTestAllFullRunClick()
  Sub mnuTestAllShortRunClick()
  Sub mnuTestAlertsClick()
  Sub mnuTestChartBookClick()
  Sub mnuTestChartingClick()
  Sub mnuTestDataFeedsClick()
  Sub mnuTestSizingClick()
  Sub mnuTestSmokeClick()
  Sub mnuTestFullTestClick()
  Sub mnuTestTBOsClick()
  Sub mnuTestProfilesClick()
  Sub mnuTestLocaleSetToInternationalClick()
  Sub mnuTestLocaleResetToEnglishClick()
  Sub mnuTestEditListClick()

  ''' <summary>
  ''' Error-handling test entries come in Solved and Unsolved pairs, eight pairs in all, one pair
  ''' per area.
  ''' </summary>
  Sub mnuTestErrorHandlingSolvedClick()
  Sub mnuTestErrorHandlingUnsolvedClick()
  Sub mnuTestErrorHandlingExchangeMgrSolvedClick()
  Sub mnuTestErrorHandlingExchangeMgrUnSolvedClick()
  Sub mnuTestErrorHandlingGraphsSolvedClick()
  Sub mnuTestErrorHandlingGraphsUnsolvedClick()
  Sub mnuTestErrorHandlingIndicatorSolvedClick()
  Sub mnuTestErrorHandlingIndicatorUnsolvedClick()
  Sub mnuTestErrorHandlingMeasureSolvedClick()
  Sub mnuTestErrorHandlingMeasureUnsolvedClick()
  Sub mnuTestErrorHandlingLoadSaveSolvedClick()
  Sub mnuTestErrorHandlingLoadSaveUnsolvedClick()
  Sub mnuTestErrorHandlingControlsSolvedClick()
  Sub mnuTestErrorHandlingControlsUnsolvedClick()
  Sub mnuTestErrorHandlingReportingEngineSolvedClick()
  Sub mnuTestErrorHandlingReportingEngineUnsolvedClick()

  Sub mnuTestExchangeInfoClick()
  Sub mnuTestFileMenusClick()
  Sub mnuTestGraphicalObjectsClick()
  Sub mnuTestIndicatorsClick()
  Sub mnuTestLinksClick()
  Sub mnuTestTransformsClick()
  Sub mnuTestMeasurementsAllShortRunClick()
  Sub mnuTestMeasurementsAllFullRunClick()
  Sub mnuTestMeasurementSpecificClick(ByVal sMeasurement As String)
  Sub mnuTestUserInterfaceRandomClick()
  Sub mnuTestUserInterfaceSpecificRandomClick()
  Sub mnuTestPageUpDownClick()

  ''' <summary>
  ''' Timer ticks arrive as plain method calls; tmrEODUpdateEnabled and tmrTestingEnabled on
  ''' IVTMDIMainUI switch the matching timers on and off.
  ''' </summary>
  Sub tmrEODUpdateTimer()
  Sub tmrTestingTimer()

  Sub mnuPopupAlertsEditClick()
  Sub mnuPopupAlertsDeleteClick()
  Sub mnuPopupAlertsDeleteAllClick()
  Sub mnuPopupAlertsPlotFloatingChart()
  Sub mnuPopupLoadAllDataClick()
  Sub mnuPopupAlertsDeleteAllWatchlistItemsClick()
  Sub mnuPopupAlertsDeleteAllFiredClick()
  Sub mnuPopupAlertsDeleteAllAcknowledgedClick()
  Sub mnuPopupAlertsDeleteAllUnacknowledgedClick()
  Sub mnuPopupFLPlotClick()
  Sub mnuPopupFLPlotFloatingClick()
  Sub mnuPopupFLCreateChartBookClick()
  Sub mnuPopupReloadClick()
  Sub mnuPopupReloadAllDataClick()

  Sub mnuPopupLeadingIndicatorPropertiesClick()
  Sub mnuPopupLeadingIndicatorEnableClick()
  Sub mnuPopupLeadingIndicatorSilenceClick()
  Sub mnuPopupLeadingIndicatorEnableAllClick()
  Sub mnuPopupLeadingIndicatorSilenceAllClick()
  ''' <summary>
  ''' Adding a clock is the only leading-indicator handler that takes a value, the sMap string
  ''' supplied by the caller.
  ''' </summary>
  Sub mnuPopupLeadingIndicatorAddClockClick(ByVal sMap As String)
  Sub mnuPopupLeadingIndicatorNewClockClick()
  Sub mnuPopupLeadingIndicatorRemoveClockClick()
  Sub mnuPopupLeadingIndicatorEnableGeometryServerClick()
  Sub mnuPopupLeadingIndicatorDisableGeometryServerClick()

  Sub mnuPopupPlaybackPropertiesClick()
  Sub mnuPopupPlaybackPauseClick()
  Sub mnuPopupPlaybackPlayClick()
  Sub mnuPopupPlaybackStopClick()
  Sub mnuPopupPlaybackStartGameModeClick()
    Sub mnuPopupPlaybackStartGameModeAsStudentClick()
  Sub mnuPopupTransformMultiplierEndSimulationClick()

  ''' <summary>
  ''' One handler serves both the single-alert and the group-alert menu entries, told apart by
  ''' bGroup.
  ''' </summary>
  Sub mnuPopupAddAlertClick(ByVal bGroup As Boolean)
  Sub mnuPopupAddGroupClick()
  Sub mnuPopupAddMarketScanGroupClick()
  Sub mnuPopupAddCorrelatedGroupClick()
  Sub mnuPopupBuildETFGroupClick()
  Sub mnuPopupAddSectorClick()
  Sub mnuPopupRenameSectorClick()
  Sub mnuPopupDeleteSectorClick()
  Sub mnuPopupAddoptionGroupClick()
  Sub mnuPopupAddToWatchListClick()
  Sub mnuPopupRenameGroupClick()
  Sub mnuPopupShowDataSourceClick()

  Sub mnuPopupViewOptionChainClick()
  Sub mnuPopupTradeBasketClick()
  Sub mnuPopupCloseBasketPositionsClick()

  Sub mnuPopupFindSymbolClick()
  Sub mnuRemoveGroupOrSymbolClick()
  Sub mnuPopupChartBookAddClick()
  Sub mnuPopupChartBookDeleteClick()
  Sub mnuPopupChartBookNewPageClick()
  Sub mnuPopupChartBookCopyLayoutClick()
  Sub mnuPopupChartBookRenameClick()
  Sub mnuPopupChartBookPrintClick()

  Sub mnuFileExitClick()

  Sub mnuViewCheckSpeedClick()


  Sub mnuEditDataSettingsClick()
  Sub mnuEditBackupGroupsLocationClick()
  Sub mnuEditRestoreGroupsLocationClick()
  Sub mnuEditResetGroupsLocationClick()
  Sub mnuEditServerSettingsClick()

  Sub mnuViewChartsClick()
  Sub mnuViewListClick()
  Sub mnuViewList2Click()
  Sub mnuEditMapOptionsClick()
  Sub mnuEditChartOptionsClick()
  Sub mnuEditNewLeadingIndicatorClick()
  Sub mnuEditLeadingIndicatorClick()
  Sub mnuViewPlaybackFeatureClick()
  Sub mnuViewPatternsFeatureClick()
  Sub mnuViewResetClick()

  'Symbol field
  Sub txtSymbolKeyPress(ByVal sSymbol As String)
  ''' <summary>
  ''' The symbol comes with two separate Boolean flags about profile membership, which the caller
  ''' sets independently.
  ''' </summary>
  Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean)


  ''' <summary>
  ''' These four tick handlers pair with tmrRenderEnabled, tmrAnimationEnabled,
  ''' tmrProcessSymbolEnabled and tmrProcessCmdsEnabled on IVTMDIMainUI; only the render timer also
  ''' has an interval property there.
  ''' </summary>
  Sub tmrRenderTimer()
  Sub tmrAnimationTimer()
  Sub tmrProcessSymbolTimer()
  Sub tmrProcessCmdsTimer()

  Sub mnuWindowHideShowChartsClick()
    Sub mnuWindowCloseAllChartsClick()
    Sub mnuWIndowTileHorizontalClick()
    Sub mnuWindowTileVerticalClick()

    ''' <summary>
    ''' Each argument-free column handler names one fixed column; the LTime and STime handlers
    ''' further down instead receive the clicked caption.
    ''' </summary>
    Sub mnuPopupColumnsAboveClick()
    Sub mnuPopupColumnsBelowClick()
    Sub mnuPopupColumnsBodyClick()
    Sub mnuPopupColumnsRoofClick()
    Sub mnuPopupColumnsSignalClick()
    Sub mnuPopupColumnsPatternClick()
    Sub mnuPopupColumnsPatternNameClick()
    Sub mnuPopupColumnsCompClick()
    Sub mnuPopupColumnsSetupClick()
    Sub mnuPopupColumnsPositionClick()
    Sub mnuPopupColumnsIndicatorClick()
    Sub mnuPopupColumnsStrategyNameClick()
    Sub mnuPopupColumnsAdvClick()
    Sub mnuPopupColumnsBarsClick()
    Sub mnuPopupColumnsBTNTClick()
    Sub mnuPopupColumnsBTNLClick()
    Sub mnuPopupColumnsBTNSClick()
    Sub mnuPopupColumnsBTHRClick()
    Sub mnuPopupColumnsBTAPRClick()
    Sub mnuPopupColumnsBTProfClick()
    Sub mnuPopupColumnsFTNTClick()
    Sub mnuPopupColumnsFTNLClick()
    Sub mnuPopupColumnsFTNSClick()
    Sub mnuPopupColumnsFTHRClick()
    Sub mnuPopupColumnsFTAPRClick()
    Sub mnuPopupColumnsFTProfClick()
    Sub mnuPopupColumnsCloseClick()
    Sub mnuPopupColumnsHighClick()
    Sub mnuPopupColumnsLowClick()
    Sub mnuPopupColumnsOpenClick()
    Sub mnuPopupColumnsVolumeClick()
    Sub mnuPopupColumnsATRClick()
    Sub mnuPopupColumnsExchangeClick()
    Sub mnuPopupColumnsNameClick()
    Sub mnuPopupColumnsDaysToEarningsClick()
    Sub mnuPopupColumnsEarningsDateClick()
    Sub mnuPopupColumnsConsensusEstimateClick()
    Sub mnuPopupColumnsZacksRankClick()
    Sub mnuPopupColumnsZacksIndustryRankClick()

    Sub mnuPopupColumnsAskClick()
    Sub mnuPopupColumnsBidClick()
    Sub mnuPopupColumnsLastPriceClick()
    Sub mnuPopupColumnsNetClick()
    Sub mnuPopupColumnsNetPctClick()
    Sub mnuPopupColumns52HighClick()
    Sub mnuPopupColumns52LowClick()
    Sub mnuPopupColumnsAskSizeClick()
    Sub mnuPopupColumnsBidSizeClick()
    Sub mnuPopupColumnsPrevCloseClick()

    Sub mnuPopupColumnsSTSClick()
    Sub mnuPopupColumnsRemoveClick()
    ''' <summary>
    ''' The LTime handlers run from 1 to 7, and each receives the clicked menu caption as sCaption.
    ''' </summary>
    Sub mnuPopupColumnsLTime1Click(ByVal sCaption As String)
    Sub mnuPopupColumnsLTime2Click(ByVal sCaption As String)
    Sub mnuPopupColumnsLTime3Click(ByVal sCaption As String)
    Sub mnuPopupColumnsLTime4Click(ByVal sCaption As String)
    Sub mnuPopupColumnsLTime5Click(ByVal sCaption As String)
    Sub mnuPopupColumnsLTime6Click(ByVal sCaption As String)
    Sub mnuPopupColumnsLTime7Click(ByVal sCaption As String)
    ''' <summary>
    ''' The STime handlers form the series Sig, PD, Pat, PName and Str, each for indexes 1 to 7;
    ''' STime7Pat is declared after the Str series rather than with the rest of Pat.
    ''' </summary>
    Sub mnuPopupColumnsSTime1SigClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime2SigClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime3SigClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime4SigClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime5SigClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime6SigClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime7SigClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime1PDClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime2PDClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime3PDClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime4PDClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime5PDClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime6PDClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime7PDClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime1PatClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime2PatClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime3PatClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime4PatClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime5PatClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime6PatClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime1PNameClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime2PNameClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime3PNameClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime4PNameClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime5PNameClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime6PNameClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime7PNameClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime1StrClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime2StrClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime3StrClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime4StrClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime5StrClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime6StrClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime7StrClick(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime7PatClick(ByVal sCaption As String)
    ''' <summary>
    ''' The remaining column handlers take no caption.
    ''' </summary>
    Sub mnuPopupColumnsEditWidthClick()
    Sub mnuPopupColumnsOVSignalClick()
    Sub mnuPopupColumnsOVSharesClick()
    Sub mnuPopupColumnsOVStrategyClick()
    Sub mnuPopupColumnsCysaTroScanInClick()
    Sub mnuPopupColumnsCysaTroScanOutClick()
    Sub mnuPopupColumnsCysaTroHaltedClick()
    Sub mnuPopupColumnsCysaTroRhinoFPClick()

    Sub mnuPopupFLPlotAllFloatingClick()

    'Popup positions
    Sub mnuPopupPositionsPlotPositionAsFloatingChartClick()
    ''' <summary>
    ''' The single-position and all-positions floating chart handlers are declared as a pair.
    ''' </summary>
    Sub mnuPopupPositionsPlotAllFloatingChartsClick()

    ''' <summary>
    ''' The caller picks the drawing mode by passing an enuTargetMode value.
    ''' </summary>
    Sub DrawDynamicTarget(ByVal nMode As enuTargetMode)

    'DirectX handling

    Sub DrawCommand(ByVal nCmd As enuDrawCommand)

End Interface
