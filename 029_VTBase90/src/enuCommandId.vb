''' <summary>
''' Numbers the commands the application can issue, from 0 for no command through 48, each member
''' one higher than the last so the values form an unbroken range. They cover exit and mode changes,
''' profile, focus list and map handling, data reload and session updates, datafeed connection and
''' handle requests, and analysis or simulation runs.
''' </summary>
<System.Runtime.InteropServices.Guid("DED1A74B-C49E-4003-B77A-646A9D6751C7")> _
Public Enum enuCommandId
    enuNone = 0
    enuExit = 1
    enuModeChange = 2
    ''' <summary>
    ''' A separate value from enuModeChange (2), so a mode change made in code carries its own
    ''' command number.
    ''' </summary>
    enuModeChangeProgramatically = 3
    enuCloseProfile = 4
    enuOpenProfile = 5
    enuSelectProfile = 6
    enuCopyProfile = 7
    enuNewProfile = 8
    enuImportProfile = 9
    enuDataPeriods_Update = 10
    enuProfile_EditStrategy = 11
    enuViewTODOList = 12
    enuViewPatternSettings = 13
    enuContinueTODOList = 14
    enuFL_EditSymbols = 15
    enuFL_RemoveSymbols = 16
    enuFL_DeleteData = 17
    enuMDI_ViewDataSettings = 18
    enuMDI_ViewBrokerageSettings = 19
    enuMenuReloadData = 20
    enuReloadAllData = 21
    enuSymbolReloadData = 22
    enuViewOptionChain = 23
    enuUpdateAllSessions = 24
    enuSymbolUpdateAllSessions = 25
    enuFL_ConfigureFL = 26
    enuUpdatePortfolio = 27
    enuTrainNeuralNetwork = 28
    enuFLResort = 29
    enuRunPortfolioSimulation = 30
    enuCallFreeKeepGetReferences = 31
    enuFL_SetQuickChart = 32
    enuMDI_PrintReports = 33
    enuCalculateGroupStatistics = 34
    enuSaveMapAs = 35
    enuTimeframesToVote = 36
    enuOpenMap = 37
    enuNewMap = 38
    enuImportSymbols = 39
    enuConnectToDatafeed = 40
    enuDisconnectFromDatafeed = 41
    enuOpenHandle = 42
    enuCloseHandle = 43
    enuRequestData = 44
    enuInitializeRealTime = 45
    enuRolloverContracts = 46
    enuRunDSSAnalysis = 47
    enuSetQuickTradeSymbol = 48
End Enum
