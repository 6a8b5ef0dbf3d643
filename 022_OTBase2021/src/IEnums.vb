Imports System.Runtime.InteropServices

''' <summary>
''' Zero is enuInvalid, so an unset value reads as invalid rather than as base.
''' </summary>
<GuidAttribute("B410314A-C5D6-47A6-993B-D185BB03AFBD")>
Public Enum enuGlobalCurrencyIndicator
    enuInvalid = 0
    enuGlobalCurrencyBase
    enuGlobalCurrencyCounter
    enuGlobalCurrencyNotPresent
End Enum

''' <summary>
''' Starts at 1; 0 matches no member.
''' </summary>
<GuidAttribute("D95CD8EE-586B-4D4E-B20F-4738D81CA92A")>
Public Enum enuOptionsSimData
    enuModeling = 1
    enuActualLast = 2
    enuActualBidAsk = 3
    enuMeanBidAsk = 4
End Enum

''' <summary>
''' Numbers are explicit and 9 stays taken, so new modes take 12 or above.
''' </summary>
<GuidAttribute("7D95AD44-3A82-4B6F-9801-AD8B1BFD299F")>
Public Enum enuMode
    STARTUP_MODE = 0
    REAL_MODE = 1
    LAB_MODE = 2
    GAME_MODE = 3       ' Added to existing labmode event
    AUTO_MODE = 4       ' Auto Mode indicates that running in automatic mode for testing (Market Replay for example installs the default settings file)
    WELCOME_MODE = 5    ' Welcome Sequence Launch
    MARKET_MODE = 6     ' Enter Market
    SIGNALS_MODE = 7
    TRADES_MODE = 8
    REMOTE_MODE_OBSOLETE = 9 ' OBSOLETE very early version for remote mode
    SIMULATION_MODE = 10 ' Used to indicate an open from portfolio in Trades Mode, Signals Mode or Monitoring Mode
    HOT_STRATEGY_FINDER_MODE = 11 'Used to indicate that the real id = 0
End Enum


Public Enum enuFilledPriceType
    FilledWithClose = 0
    FilledWithOpen = 1
    FilledWithStop = 2
    FilledWithLimit = 3
End Enum

Public Enum enuMoneyZoneBoundaries
    enuDefault = 0
    enuWeekly = 1
    enuMonthly = 2
    enuQuartly = 3
End Enum

Public Enum enuMTVisionBinMethod
    enuAuto
    enuEqualSize
    enuCustom
End Enum

''' <summary>
''' Several names share each value: 0 is min, highest and priority 0; 1 is none, lowest and max.
''' A lower number is a higher priority, and ToString on such a value may return any of its
''' names.
''' </summary>
<GuidAttribute("1C25CED5-4479-4E5E-BC26-1FAD9AA9D250")>
Public Enum enuEventPriority
    enuPriorityMin = 0
    enuPriorityHighest = 0
    enuPriority0 = 0
    enuPriorityNone = 1
    enuPriorityLowest = 1
    enuPriorityMax = 1
End Enum
