' Declares the program-wide enumerations and a module of delegate types, with no executable logic.
' Each enum carries its own fixed Guid attribute, which gives the type a stable identity when it
' is exposed through COM interop. Most enums set their numbers explicitly, enumVBAScriptType
' chains each member from the one before, and a few rely on the implicit count from 0. Callers can
' store or pass these values as plain numbers, so renumbering a member changes the meaning of any
' saved value.
#Region "enums & types"
<System.Runtime.InteropServices.Guid("75B1E21E-77DF-4B36-9949-76A105ED6F54")> _
Public Enum enumVBAScriptType
    enuInvalid = 0

    enuIndicator = 1
    ''' <summary>
    ''' Alias of the first real script type, marking the lower bound of the range from enuStartEnum
    ''' to enuEndEnum.
    ''' </summary>
    enuStartEnum = enuIndicator

    enuSystem = enuIndicator + 1
    enuStop = enuSystem + 1
    enuFloatFunc = enuStop + 1
    enuBoolFunc = enuFloatFunc + 1
    enuTechFormula = enuBoolFunc + 1
    enuColorChartsFunc = enuTechFormula + 1

    enuNamedFormulas = enuColorChartsFunc + 1
    enuOmniPilot = enuNamedFormulas + 1

    enuFilter = enuOmniPilot + 1
    enuTradePlans = enuFilter + 1
    enuMeasurement = enuTradePlans + 1
    enuSetupFunc = enuMeasurement + 1
    enuOptionTarget = enuSetupFunc + 1

    enuTradeScopeFloat = enuOptionTarget + 1
    enuTradeScopeBool = enuTradeScopeFloat + 1
    enuDynamicTrendFunc = enuTradeScopeBool + 1
    enuDSSSignalRankFunc = enuDynamicTrendFunc + 1
    enuDSSMarketFilterFunc = enuDSSSignalRankFunc + 1

    enuAlertFunc = enuDSSMarketFilterFunc + 1
    enuQuickIndicator = enuAlertFunc + 1
    enuITSFilter = enuQuickIndicator + 1
    enuITSRank = enuITSFilter + 1
    enuITSMarketState = enuITSRank + 1
    enuSWMarketState = enuITSMarketState + 1
    enuInternalIndicator = enuSWMarketState + 1
    enuNamedFormulaMarketState = enuInternalIndicator + 1
    enuNamedFormulaTradeFiltering = enuNamedFormulaMarketState + 1
    enuNamedFormulaTradeRanking = enuNamedFormulaTradeFiltering + 1
    enuThrottle = enuNamedFormulaTradeRanking + 1
    ''' <summary>
    ''' Alias of the last real type (30). A member added after enuThrottle must become the new
    ''' enuEndEnum or the range stops short of it, and enuAny must stay chained one past the end.
    ''' </summary>
    enuEndEnum = enuThrottle
    enuAny = enuEndEnum + 1
End Enum

<System.Runtime.InteropServices.Guid("9A154110-F923-4F23-B64F-3C252FD264C5")> _
Public Enum enumShutdownMethod
    ''' <summary>
    ''' Later members count up implicitly from 0, so enuWMCLOSE is 5.
    ''' </summary>
    enuFileExit = 0
    enuExitOT
    enuUnload
    enuEnd
    enuExitProcess
    enuWMCLOSE
End Enum

<System.Runtime.InteropServices.Guid("F8B6A3A3-16EA-4A49-929B-081657F42E97")> _
Public Enum enumRunType
    ''' <summary>
    ''' Starts at 1, so a variable left at its default of 0 matches no member.
    ''' </summary>
    enuPartialRun = 1
    enuFullRun = 2
End Enum

<System.Runtime.InteropServices.Guid("F6BFAA41-007F-4B98-83AC-50BA6E8F2EA3")> _
Public Enum enuVBACompileProject
    enuCompileInvalid = 0
    enuCompileAll = 1
    'Functions
    enuCompileAllUserDefined = 2
    enuCompileAllUserDefinedGlobal = 3
    enuCompileAllLists = 4
    enuCompileAllStrategies = 5
    enuCompileAllColorCharts = 6
    enuCompileAllTradePlans = 7
    enuCompileAllSetups = 8
    enuCompileAllITS = 9
    enuCompileGlobal = 10
    enuCompileOuterloop = 11
    enuCompileUserDefined = 12
    enuCompileLists = 13
    enuCompileStrategies = 14
    enuCompileColorCharts = 15
    enuCompileTradePlans = 16
    enuCompileSetups = 17
    enuCompileOptionTargets = 18
    enuCompileTradeScopes = 19
    enuCompileDynamicTrends = 20
    enuCompileDSSSignalRanks = 21
    enuCompileDSSMarketFilters = 22
    enuCompileAlerts = 23
    enuCompileQuickIndicators = 24
    enuCompileITS = 25
    enuCompileWizard = 26
    enuCompileInternalIndicators = 27
    enuCompileThrottle = 28
End Enum

<System.Runtime.InteropServices.Guid("F8EB9B62-81CE-4A17-AC3F-D799B732D458")> _
Public Enum enuTradeSizeUnit
    enuTradeSizeUnitDollar = 0
    enuTradeSizeUnitPercent = 1
    enuTradeSizeUnitShares = 2
End Enum

<System.Runtime.InteropServices.Guid("C1099962-F196-4A70-ACBE-0DCA669C9935")> _
Public Enum enuVotingStrategy
    enuVotingStrategyClassicOT = 0
    enuVotingStrategySystemsOnly = 1
    enuVotingStrategyARM2R2 = 2
    enuVotingStrategyARM2R3 = 3
    enuVotingStrategyARM2R4 = 4
End Enum

<System.Runtime.InteropServices.Guid("98202C2F-5295-4478-8BAE-7F216BD5B60E")> _
Public Enum enuTradeTypes
    ''' <summary>
    ''' enuBoth (3) has the bits of both enuShorts (1) and enuLongs (2), since 1 Or 2 = 3.
    ''' </summary>
    enuShorts = 1
    enuLongs = 2
    enuBoth = 3
End Enum

<System.Runtime.InteropServices.Guid("E56703D1-4DAC-47f1-9CB7-DE6E249F702A")> _
Public Enum enuTradingSession
    enuInvalid = 0
    enuRTH = 1
    enuPreMarket = 2
    enuPostMarket = 3
End Enum

<System.Runtime.InteropServices.Guid("A648CF27-8531-4D0B-9DCE-597C557759D2")> _
Public Enum enuTradingSessionEx
    ''' <summary>
    ''' enuRegularTradingHours and enuAllSessions take the values 1 and 2 implicitly.
    ''' </summary>
    enuInvalid = 0
    enuRegularTradingHours
    enuAllSessions
End Enum

<System.Runtime.InteropServices.Guid("B5EB4E51-9883-49D2-9F0A-B5787F5877D9")> _
Public Enum enumNotifyPriority
    enuLowest = 0
    enuMedium = 1
    ''' <summary>
    ''' By value enuHighest2 (2) is below enuHighest1 (3), so sorting by number puts enuHighest1 on
    ''' top.
    ''' </summary>
    enuHighest2 = 2
    enuHighest1 = 3
End Enum

<System.Runtime.InteropServices.Guid("2EA6036A-F325-497B-802C-286CB77CEC3F")> _
Public Enum enuUnitType
    enuUnitPrice = 1
    enuUnitReturn = 2
End Enum

<System.Runtime.InteropServices.Guid("2489E844-D9AB-4A1C-A92C-169C6D72FD9A")> _
Public Enum enuZOrder
    ''' <summary>
    ''' Implicit values 0 to 3, rising from enuZOrderBack to enuZOrderFrontFront.
    ''' </summary>
    enuZOrderBack
    enuZOrderMiddle
    enuZOrderFront
    enuZOrderFrontFront
End Enum

<System.Runtime.InteropServices.Guid("260F536A-1F5C-46BB-847A-839FF2D20EDA")> _
Public Enum enuTrackType
    enuTrackTypeVote
    enuTrackTypeSystem
    enuTrackTypeFilter
End Enum

<System.Runtime.InteropServices.Guid("0E59BE66-78B8-49FC-AD21-D2F4C9EE0960")> _
Public Enum enuTrendlineProp As Short
    enuLinePropStyle = 100
    enuLinePropWidth = 101
    enuLinePropColor = 102
    enuLinePropDate1 = 103
    enuLinePropDate2 = 104
    enuLinePropPrice1 = 105
    enuLinePropPrice2 = 106
    enuLinePropTag = 107
    enuLinePropAlert = 108
    enuLinePropAlertEnabled = 109

    enuGraphPoints = 110
    enuInRange = 111
End Enum

#End Region 'enums & types

#Region "delegate functions and subs"
''' <summary>
''' The ThreadSynch delegates return nothing and take zero or one argument, except
''' DelegateThreadSynchSubPC, which carries a periodicity and a Short compression in one call. The
''' Get delegates take nothing and return one Boolean, String or Single.
''' </summary>
Public Module modDelegates
    Public Delegate Sub DelegateThreadSynchSub()

    Public Delegate Sub DelegateThreadSynchSubBoolean(ByVal bValue As Boolean)
    Public Delegate Sub DelegateThreadSynchSubInteger(ByVal nValue As Integer)
    Public Delegate Sub DelegateThreadSynchSubString(ByVal sValue As String)
    Public Delegate Sub DelegateThreadSynchSubPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Public Delegate Sub DelegateThreadSynchSubSingle(ByVal fValue As Single)

    Public Delegate Function DelegateGetBoolean() As Boolean
    Public Delegate Function DelegateGetString() As String
    Public Delegate Function DelegateGetSingle() As Single

End Module
#End Region 'delegate functions and subs
