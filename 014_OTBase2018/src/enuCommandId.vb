#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("714DDB44-B180-4AE6-9785-7D53302C28CE")> _
Public Enum enuCommandId
    ''' <summary>
    ''' All values are implicit, counting up from enuNone at 0, so each member's number depends on
    ''' its position. Add new commands only at the end, or every later number shifts.
    ''' </summary>
    enuNone
    enuExit
    enuModeChange
    enuModeChangeProgramatically
    enuCloseProfile
    enuOpenProfile
    enuSelectProfile
    enuCopyProfile
    enuNewProfile
    enuImportProfile
    enuDataPeriods_Update
    enuProfile_EditStrategy
    enuViewTODOList
    enuViewPatternSettings
    enuContinueTODOList
    enuFL_EditSymbols
    enuFL_RemoveSymbols
    enuFL_DeleteData
    enuMDI_ViewDataSettings
    enuMDI_ViewBrokerageSettings
    enuMenuReloadData
    enuReloadAllData
    enuSymbolReloadData
    enuViewOptionChain
    enuUpdateAllSessions
    enuSymbolUpdateAllSessions
    enuFL_ConfigureFL
    enuUpdatePortfolio
    enuTrainNeuralNetwork
    enuFLResort
    enuRunPortfolioSimulation
    enuCallFreeKeepGetReferences
    enuFL_SetQuickChart
    enuMDI_PrintReports
    enuCalculateGroupStatistics
    ''' <summary>
    ''' Position sets the value: enuSaveMapAs is 35.
    ''' </summary>
    enuSaveMapAs                 'Saves the selected profile chart with a new name
    enuTimeframesToVote          'Shows the Timeframes to Vote dialog
    enuOpenMap                   'Opens the selected profile chart for the plot screen
    enuNewMap                    'Opens a new profile chart
    enuImportSymbols             'Imports symbols from text file
    enuConnectToDatafeed         'Connects to datafeed
    enuDisconnectFromDatafeed    'Disconnects from datafeed
    enuOpenHandle                'Creates a new datafeed handle and assigns it to current symbol
    enuCloseHandle               'Closes tghe datafeed handle of the selected symbol
    enuRequestData               'Requests data for the selected symbol over all the configured timeframes
    enuInitializeRealTime        'Requests data for the selected symbol and initializes all the underlying RT objects
    enuRolloverContracts         'Shows the Rollover Contracts from dialog
    enuRunDSSAnalysis            'Run DSS Analysis
    enuSetQuickTradeSymbol       'Sets the QuickTradeSymbol to current profile focus list/map symbol
    enuAddSymbol                 'Adds the current symbol to focus list / Map
    enuRemoveSymbol              'Removes the current symbol from focus list / Map
    enuGetRTObjectsForSymbols    'Initializes all the underlying RT objects for every symbol in the focus list (can call initialize for a group too)
    enuUpdateServerSignals       'Updates the servers with the latest signals
    enuStartGameModeAsInstructor 'Allows the profile to start the game in instructor mode
    enuStartGameModeAsStudent    'Allows the profile to join the game mode and play as student
    enuDownloadDataForSymbol     'Resets the data to default settings of the current symbol and updates over all selected timeframes
    enuRemoveGroup               'Removes all the symbols that belong to a group from focus list / Map
    enuImportSymbolsFromOmniScan 'Imports symbols from omniscan file
    enuEditEliteTraderSettings   'Edit EliteTrader Settings
    enuRunDynamicScansAnalysis   'Run Dynamic Scans Analysis, enabled for Elite testing flag
    enuSendEmailAlert            'Sends email alerts as configured
    ''' <summary>
    ''' Last member, value 61; new commands go after it so no existing number moves.
    ''' </summary>
    enuCalcATMColumns            'Calculates ATM columns
End Enum
