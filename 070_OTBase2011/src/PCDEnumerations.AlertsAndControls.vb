' Fixed-value enumerations for alert string options, filters, closing, data conversion,
' activation, blinking, categories, colours, distribution, execution mode, extra data kinds and
' trailing-stop adjustment. Each member has an explicit number, so renumbering one changes what
' any stored or compared integer means.
Option Strict On

Public Enum enuAlertTypeStringOptimization
   enuAlertTypeStringOptimizationNone = 0
   enuAlertTypeStringOptimizationCrossOptimization = 1
   enuAlertTypeStringOptimizationMaxGain = 2
   enuAlertTypeStringOptimizationLessLosers = 3
End Enum

Public Enum enuAlertTypeStringReference
   enuAlertTypeStringReferenceSelf = 0
   enuAlertTypeStringReferenceCrossOver = 1
   enuAlertTypeStringReferenceCrossUnder = 2
   enuAlertTypeStringReferenceUnderThreshold = 3
   enuAlertTypeStringReferenceCrossThreshold = 4
   enuAlertTypeStringReferenceAboveThreshold = 5
End Enum

Public Enum enuAlertTypeStringExpirationsControl
   enuAlertTypeStringExpirationsControlNone = 0
   enuAlertTypeStringExpirationsControlSameTrend = 1
   enuAlertTypeStringExpirationsControlOppsiteTrend = 2
   enuAlertTypeStringExpirationsControlAnyTrend = 3
End Enum

''' <summary>
''' enuAll is 0, so a default-initialised variable of this type means all, not enabled.
''' </summary>
Public Enum enuEnabledAllDisabled
   enuAll = 0
   enuEnabled = 1
   enuDisabled = 2
End Enum

''' <summary>
''' Numbering starts at 1, so a zero value, as in a default-initialised field, matches no member.
''' </summary>
Public Enum enuCloseType
   enuCloseTypeExit = 1
   enuCloseTypeCloseAndExit = 2
   enuCloseTypeCloseAndStartup = 3
End Enum

Public Enum enuDataConversionType 'oxhsp.h
   enuDataConversionTypeNone = 0
   enuDataConversionTypeOldToNS = 1
   enuDataConversionTypeOldToOX = 2
   enuDataConversionTypeOXToNS = 3
End Enum

Public Enum enuActivation
   enuActivationTypeUnknown = 0
   enuActivationTypeAny = 1
   enuActivationTypeLong = 2
   enuActivationTypeShort = 3
End Enum

''' <summary>
''' Off is 0 and rates 1 to 5 follow, so any value above zero means blinking.
''' </summary>
Public Enum enuBlinkRate
   enuBlinkRateOff = 0
   enuBlinkRate1 = 1
   enuBlinkRate2 = 2
   enuBlinkRate3 = 3
   enuBlinkRate4 = 4
   enuBlinkRate5 = 5
End Enum

Public Enum enuCategoryType
   ''' <summary>
   ''' Invalid sits below zero, keeping the valid categories numbered 0 to 3.
   ''' </summary>
   enuCategoryTypeInvalid = -1
   enuCategoryTypeMarket = 0
   enuCategoryTypeSignal = 1
   enuCategoryTypeTrade = 2
   enuCategoryTypeSimulation = 3
End Enum

Public Enum enuColorType
   enuNeutral = 0
   enuBullishYellow = 1
   enuBearishBlue = 2
End Enum

Public Enum enuDistributionMethod 'used in many indicators for strings
   enuDistributionMethodInvalid = 0
   enuDistributionMethodTrade = 1
   enuDistributionMethodVolume = 2
End Enum

Public Enum enuExecutionMode
   enuExecMode_Undefined = 0
   enuExecMode_MANUAL = 1
   enuExecMode_AUTOMATIC = 2
End Enum

Public Enum enuExtraType
   ''' <summary>
   ''' Valid kinds run from 0 to 11 without gaps, and -1 marks none.
   ''' </summary>
   enuExtraInvalid = -1
   enuExtraFuturePartialTick = 0
   enuExtraFutureMultiple = 1
   enuExtraStockPartialTick = 2
   enuExtraStockMultiple = 3
   enuExtra1Minute = 4
   enuExtra5Minute = 5
   enuExtra10Minute = 6
   enuExtra20Minute = 7
   enuExtra30Minute = 8
   enuExtra60Minute = 9
   enuExtraDailyPartialTick = 10
   enuExtraDailyMultiple = 11
End Enum

Public Enum enuTrailingStopAdjustment
   ''' <summary>
   ''' Both negative members sit below the modes at 0 and 1, so a default value of 0 selects Last.
   ''' </summary>
   enuTrailingStopAdjustmentInvalid = -2
   enuTrailingStopAdjustmentNoChange = -1
   enuTrailingStopAdjustmentLast = 0
   enuTrailingStopAdjustmentTrend = 1
End Enum
