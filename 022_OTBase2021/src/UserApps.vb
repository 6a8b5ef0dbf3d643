#Region "Public Structures"

''' <summary>
''' By default sItem and afValues are Nothing and nNumValues is 0.
''' </summary>
<System.Runtime.InteropServices.Guid("4877FE42-11B5-4442-8DDF-45649FDCD1D7")> _
Public Structure TypeResult 'Representation of the results to be returned to the Genetic Algorithm.
    Dim sItem As String
    Dim nNumValues As Integer            '   V7.0.32 (10/2/07)
    Dim afValues() As Single
End Structure
#End Region

#Region " Enumerations"
''' <summary>
''' Members are numbered by position from enuNone = 0, so enuFLFreeObjectsForSymbol is 66. Inserting
''' a member shifts every later value, including any value that is stored or passed over COM.
''' </summary>
<System.Runtime.InteropServices.Guid("5A9FAEEA-5120-49C6-B3B2-F600065948AC")> _
Public Enum enuCommandId
    enuNone 'Intialization condition, when host application has not yet assigned a target.
    enuExit				             ' 30 Jan 2008 V7.0.42
    enuModeChange
    enuModeChangeProgramatically     ' ON-103 Changes V7.0.67 (5/30/08)
    enuCloseProfile
    enuOpenProfile                   ' V7.0.91 (3/8/09)
    enuSelectProfile                 ' 02 Sept 2008 V7.0.77
    enuCopyProfile                   ' 02 Sept 2008 V7.0.77
    enuNewProfile                    ' V7.0.86 (2/16/09)
    enuImportProfile                 ' ON-102 Changes V7.0.70 (6/09/08)
    enuDataPeriods_Update
    enuProfile_EditStrategy
    enuViewTODOList
    enuViewPatternSettings
    enuContinueTODOList
    enuFL_EditSymbols
    enuFL_RemoveSymbols
    enuFL_DeleteData
    enuMDI_ViewDataSettings          ' 10/22/07
    enuMDI_ViewBrokerageSettings
    enuMenuReloadData                ' 3/23/08
    enuReloadAllData                 ' 3/23/08
    enuSymbolReloadData              ' 3/23/08
    enuViewOptionChain
    enuUpdateAllSessions
    enuSymbolUpdateAllSessions
    enuFL_ConfigureFL
    enuUpdatePortfolio      ' V 7.0.32 11/12/07
    enuTrainNeuralNetwork   ' V 7.0.51 5/6/2008
    enuFLResort             ' v7.0.68 (7/14/08)
    enuRunPortfolioSimulation ' ON-101 Changes V7.0.73 (8/25/08)
    enuCallFreeKeepGetReferences 'v7.0.98 (2/27/09)
    enuFL_SetQuickChart 'V7.0.129 (7/09/09)
    enuMDI_PrintReports   ' ON-98 Changes In v7.0.97 (2/6/09)
    enuCalculateGroupStatistics  ' ON-95 Changes In v7.0.97 (2/10/09)
    enuSaveMapAs               ' v7.0.98 (2/25/09)
    enuTimeframesToVote        ' v7.0.98 (2/25/09)
    enuOpenMap                ' 7.0.131 (07/29/09)
    enuNewMap                 ' 7.0.132 (08/26/09)
    enuImportSymbols          ' 7.0.152 (7/26/10)
    enuConnectToDatafeed      ' if re-wiring button on the toolbar and have more buttons check ApplicationSettings toolbar position
    enuDisconnectFromDatafeed
    enuOpenHandle
    enuCloseHandle
    enuRequestData
    enuInitializeRealTime 'v8.0.1
    enuRolloverContracts
    enuRunDSSAnalysis                  ' v7.0.179 (2012-02-09)
    enuSetQuickTradeSymbol             '9/18/2013
    enuAddSymbol                       ' 7.0.152 (7/26/10)
    enuRemoveSymbol                    ' 7.0.152 (7/26/10)
    enuGetRTObjectsForSymbols          ' 7.0.152 (7/26/10)
    enuUpdateServerSignals             'V8.0.16 (11/30/2016)
    enuStartGameModeAsInstructor       'V8.0.19 (01/08/2017)
    enuStartGameModeAsStudent          'V8.0.19 (01/08/2017)
    enuDownloadDataForSymbol           'V8.0.29 (11/13/2017)
    enuRemoveGroup                     'V8.0.48 (08/09/2018)
    enuImportSymbolsFromOmniScan       'V8.0.49 (11/08/2018)
    enuEditEliteTraderSettings          'V8.0.50 (10/22/2018)
    enuRunDynamicScansAnalysis          'V8.0.50 (04/03/2020)
    enuSendEmailAlert           'V8.0.52
    enuCalcATMColumns            'V8.0.60 (2020.06.05)
    enuCysaTroAddList               ' Version 9.0.0
    enuCysaTroRemoveList            ' Version 9.0.0
    enuCysaTroAddSymbol            ' Version 9.0.0
    enuCysaTroRemoveSymbol         ' Version 9.0.0
    enuFLFreeObjectsForSymbol               ' Version 9.0.0
End Enum
#End Region
