' Numbers the commands the program can issue and the ways a commission can be counted, as
' COM-visible enums. Under Option Strict On, an Integer must be cast explicitly to either type.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

''' <summary>
''' Members after enuNone take implicit values that count up by one, so enuExit is 1, enuModeChange
''' 2 and enuSimulationUpdatePlay 67; inserting a member shifts the value of every later one.
''' </summary>
<Guid("1F13B879-59A7-4839-94C7-479155E21D0E")> _
Public Enum enuCommandId

    ''' <summary>
    ''' Value 0, which is also what an unset enuCommandId variable holds.
    ''' </summary>
    enuNone

    ' Menu Command Ids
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
    enuSaveMapAs
    enuTimeframesToVote
    enuOpenMap
    enuNewMap
    enuImportSymbols
    enuConnectToDatafeed
    enuDisconnectFromDatafeed
    enuOpenHandle
    enuCloseHandle
    enuRequestData
    enuInitializeRealTime
    enuRolloverContracts
    enuRunDSSAnalysis
    enuSetQuickTradeSymbol
    enuAddSymbol
    enuRemoveSymbol
    enuGetRTObjectsForSymbols
    enuUpdateServerSignals
    enuStartGameModeAsInstructor
    enuStartGameModeAsStudent
    enuDownloadDataForSymbol
    enuRemoveGroup
    enuImportSymbolsFromOmniScan
    enuEditEliteTraderSettings
    enuRunDynamicScansAnalysis
    enuSendEmailAlert
    enuCalcATMColumns
    enuCysaTroAddList
    enuCysaTroRemoveList
    enuCysaTroAddSymbol
    enuCysaTroRemoveSymbol
    enuFLFreeObjectsForSymbol
    enuSimulationUpdatePlay

End Enum


<Guid("AAC715F5-1258-4197-8B05-9B6C039ACEBD")> _
Public Enum enuCommissionReference
    ''' <summary>
    ''' Starts at 1, so a zero-initialized enuCommissionReference matches no member.
    ''' </summary>
    enuShareContract = 1
    enuTrade = 2
End Enum
