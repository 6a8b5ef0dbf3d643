Option Explicit On

''' <summary>
''' The fixed Guid gives this type a stable identity when exposed to COM. Changing it would detach
''' clients built against the old one.
''' </summary>
<System.Runtime.InteropServices.Guid("19A3342A-6593-4B01-8310-571B1E37B3BD")> _
Public Enum enuMode
    STARTUP_MODE = 0
    REAL_MODE = 1
    LAB_MODE = 2
    GAME_MODE = 3        'obsolete
    AUTO_MODE = 4        'obsolete
    WELCOME_MODE = 5
    MARKET_MODE = 6
    SIGNALS_MODE = 7
    TRADES_MODE = 8
    REMOTE_MODE = 9 'Unused
    SIMULATION_MODE = 10
    HOT_STRATEGY_FINDER_MODE = 11
End Enum

<System.Runtime.InteropServices.Guid("00986F89-4794-4D22-A287-E7E3886B2C01")> _
Public Enum enuModelingDataUpdate
    enuInvalid = 0
    enuOnFirstUse = 1
    enuOpenProfile = 2
    enuManual = 3
End Enum

Public Enum enuMoneyZoneBoundaries
    enuDefault = 0
    enuWeekly = 1
    enuMonthly = 2
    enuQuartly = 3
End Enum

<System.Runtime.InteropServices.Guid("CF96CCAB-92F3-4D0E-A71B-2E7C4ABE8892")> _
Public Enum enuMoneyZoneHistorical
    enuHistorical = 0
    enuCurrent = 1
    enuAll = 2
End Enum

<System.Runtime.InteropServices.Guid("F603FA7F-2B0D-4601-BC4D-19B2A897549D")> _
Public Enum enuMoneyZoneUnit
    enuMoneyZoneUnitNone = 0
    enuMoneyZoneUnitTicksPerIncrement = 1
    enuMoneyZoneUnitPointsPerIncrement = 2
    enuMoneyZoneUnitIncrements = 3
End Enum

<System.Runtime.InteropServices.Guid("0EF21C61-2FE2-4411-A79F-A58B90C0A559")> _
Public Enum enuMouseButtons
    ''' <summary>
    ''' Each button is its own bit (1, 2, 4), so pressed buttons can be combined. Left plus middle
    ''' is 5.
    ''' </summary>
    enuLeftButton = 1
    enuRightButton = 2
    enuMiddleButton = 4
End Enum

<System.Runtime.InteropServices.Guid("BB655FDB-4832-49CB-911B-F97CC4E3569C")> _
Public Enum enuMousePointers
    ''' <summary>
    ''' Members are listed by name, not by value. Every value is explicit, so reordering lines
    ''' changes nothing. Values cover 0 to 15, with a custom pointer at 99.
    ''' </summary>
    enuArrow = 1
    enuArrowHourGlass = 13
    enuArrowQuestion = 14
    enuCrossHair = 2
    enuCustom = 99
    enuDefault = 0
    enuHourGlass = 11
    enuIBeam = 3
    enuIconPointer = 4
    enuNoDrop = 12
    enuSizeAll = 15
    enuSizeNESW = 6
    enuSizeNS = 7
    enuSizeNWSE = 8
    enuSizePointer = 5
    enuSizeWE = 9
    enuUpArrow = 10
End Enum

<System.Runtime.InteropServices.Guid("A355D76E-1D6B-4089-B5C8-6E372C2FFCF8")> _
Public Enum enuNSTimeZone
    ''' <summary>
    ''' enuTZInvalid lies outside the enuTZFirst to enuTZLast range, so a loop over that range never
    ''' reaches it.
    ''' </summary>
    enuTZInvalid = -1
    ''' <summary>
    ''' enuTZFirst and enuTZSystem share 0, so converting 0 to a name may give either one.
    ''' </summary>
    enuTZFirst = 0
    enuTZSystem = 0   'maps to TIME_ZONE_ID_UNKNOWN
    enuTZDateline = 1     '(GMT - 12:00) International Date Line West
    enuTZSamoa = 2     '(GMT - 11:00) Samoa
    enuTZHawaiian = 3     '(GMT - 10:00) Hawaiian
    enuTZAlaskan = 4     '(GMT - 09:00) Alaskan
    enuTZPacific = 5     '(GMT - 08:00) Pacific Time (US & Canada); Tijuana
    enuTZMountain = 6     '(GMT - 07:00) Mountain Time (US & Canada)
    enuTZUSArizona = 7     '(GMT - 07:00) Arizona
    enuTZCanadaCentral = 8     '(GMT - 06:00) Saskatchewan
    enuTZCentral = 9     '(GMT - 06:00) Central Time (US & Canada)
    enuTZMexico = 10    '(GMT - 06:00) Guadalajara, Mexico City, Monterrey
    enuTZCentralAmerica = 11    '(GMT - 06:00) Central America
    enuTZEastern = 12    '(GMT - 05:00) Eastern Time (US & Canada)
    enuTZSAPacific = 13    '(GMT - 05:00) Bogota, Lima, Quito
    enuTZUSIndiana = 14    '(GMT - 05:00) Indiana (East)
    enuTZAtlantic = 15    '(GMT - 04:00) Atlantic Time (Canada)
    enuTZSAWestern = 16    '(GMT - 04:00) La Paz
    enuTZPacificSA = 17    '(GMT - 04:00) Santiago
    enuTZNewfoundland = 18    '(GMT - 03:30) Newfoundland
    enuTZESouthAmerica = 19    '(GMT - 03:00) Brasilia
    enuTZSAEastern = 20    '(GMT - 03:00) Buenos Aires, Georgetown
    enuTZGreenland = 21    '(GMT - 03:00) Greenland
    enuTZMidAtlantic = 22    '(GMT - 02:00) Mid-Atlantic
    enuTZAzores = 23    '(GMT - 01:00) Azores
    enuTZCapeVerde = 24    '(GMT - 01:00) Cape Verde Is.
    enuTZGMT = 25    '(GMT) Greenwich Mean Time: Dublin, Edinburgh, Lisbon, London
    enuTZGreenwich = 26    '(GMT) Casablanca, Monrovia
    enuTZCentralEurope = 27    '(GMT + 01:00) Belgrade, Bratislava, Budapest, Ljubljana, Prague
    enuTZRomance = 28    '(GMT + 01:00) Brussels, Copenhagen, Madrid, Paris
    enuTZCentralEuropean = 29    '(GMT + 01:00) Sarajevo, Skopje, Warsaw, Zagreb
    enuTZWEurope = 30    '(GMT + 01:00) Amsterdam, Berlin, Bern, Rome, Stockholm, Vienna
    enuTZWCentralAfrica = 31    '(GMT + 01:00) West Central Africa
    enuTZSouthAfrica = 32    '(GMT + 02:00) Harare, Pretoria
    enuTZEEurope = 33    '(GMT + 02:00) Euro Time Zone
    enuTZGTB = 34    '(GMT + 02:00) Athens, Bucharest, Istanbul
    enuTZIsrael = 35    '(GMT + 02:00) Israel
    enuTZEgypt = 36    '(GMT + 02:00) Cairo
    enuTZFLE = 37    '(GMT + 02:00) Helsinki, Riga, Tallinn
    enuTZEAfrica = 38    '(GMT + 02:00) E. Africa
    enuTZRussian = 39    '(GMT + 03:00) Moscow, St. Petersburg, Volgograd
    enuTZIran = 40    '(GMT + 03:00) Tehran
    enuTZCaucasus = 41    '(GMT + 03:00) Baku
    enuTZArab = 42    '(GMT + 03:00) Arab
    enuTZArabian = 43    '(GMT + 03:00) Nairobi
    enuTZArabic = 44    '(GMT + 03:00) Baghdad
    enuTZAfghanistan = 45    '(GMT + 04:30) Kabul
    enuTZWestAsia = 46    '(GMT + 05:00) Tashkent
    enuTZEkaterinburg = 47    '(GMT + 05:00) Yekaterinburg
    enuTZIndia = 48    '(GMT + 05:30) Calcutta, Chennai, Mumbai, New Delhi
    enuTZNepal = 49    '(GMT + 05:30) Kathmandu
    enuTZSriLanka = 50    '(GMT + 06:00) Sri Jayawardenepura
    enuTZCentralAsia = 51    '(GMT + 06:00) Almaty, Novosibirsk
    enuTZNCentralAsia = 52    '(GMT + 06:00) Astana, Dhaka
    enuTZMyanmar = 53    '(GMT + 06:30) Rangoon
    enuTZSEAsia = 54    '(GMT + 07:00) Bangkok, Hanoi, Jakarta
    enuTZNorthAsia = 55    '(GMT + 08:00) Krasnoyarsk
    enuTZNorthAsiaEast = 56    '(GMT + 08:00) Irkutsk, Ulaan Bataar
    enuTZTaipei = 57    '(GMT + 08:00) Taipei
    enuTZWAustralia = 58    '(GMT + 08:00) Perth
    enuTZChina = 59    '(GMT + 08:00) Beijing, Chongqing, Hong Kong, Urumqi
    enuTZSingapore = 60    '(GMT + 08:00) Kuala Lumpur, Singapore
    enuTZTokyo = 61    '(GMT + 09:00) Osaka, Sapporo, Tokyo
    enuTZYakutsk = 62    '(GMT + 09:00) Yakutsk
    enuTZKorea = 63    '(GMT + 09:00) Seoul
    enuTZCenAustralia = 64    '(GMT + 09:30) Adelaide
    enuTZAUSCentral = 65    '(GMT + 09:30) Darwin
    enuTZAUSEastern = 66    '(GMT + 10:00) Brisbane
    enuTZWestPacific = 67    '(GMT + 10:00) Guam, Port Moresby
    enuTZVladivostok = 68    '(GMT + 10:00) Vladivostok
    enuTZTasmania = 69    '(GMT + 10:00) Hobart
    enuTZEAustralia = 70    '(GMT + 10:00) Canberra, Melbourne, Sydney
    enuTZCentralPacific = 71    '(GMT + 11:00) Solomon Is., New Caledonia
    enuTZFiji = 72    '(GMT + 12:00) Fiji, Kamchatka, Marshall Is.
    enuTZNewZealand = 73    '(GMT + 12:00) Auckland, Wellington
    enuTZTonga = 74    '(GMT + 13:00) Nuku'alofa
    ''' <summary>
    ''' enuTZLast is an alias for the final zone, and the range 0 to 74 has no gaps. A zone added
    ''' after Tonga must also move this alias, or loops from enuTZFirst to enuTZLast will miss it.
    ''' </summary>
    enuTZLast = enuTZTonga
End Enum

<System.Runtime.InteropServices.Guid("B112A279-9624-42FF-BEFB-D42B9CE53B75")> _
Public Enum enuNTBCalcPrice
    enuInvalid = 0                                  'undefined
    ''' <summary>
    ''' Example: a close of 102 after a previous close of 100 gives (102 - 100) / 100 = 0.02.
    ''' </summary>
    enuClose = 1                                    '(enuClose[0] - enuClose[-1]) / enuClose[-1]
    ''' <summary>
    ''' Example: a high of 105 against a previous low of 100 gives (105 - 100) / 100 = 0.05.
    ''' </summary>
    enuHighLow = 2                                  '(enuHigh[0] - enuLow[-1]) / enuLow[-1]
    ''' <summary>
    ''' Example: opening at 100 and closing at 98 gives (98 - 100) / 100 = -0.02.
    ''' </summary>
    enuOpenHighLowClose = 3                         '(enuClose[0] - enuOpen[0]) / enuOpen[0]
End Enum

<System.Runtime.InteropServices.Guid("2423E1B7-4A13-4D6D-91B5-8044CAF613DC")> _
Public Enum enuNeuralNetworkPass
    ''' <summary>
    ''' No values are given, so members number from 0 in listed order. Inserting a pass shifts every
    ''' later value.
    ''' </summary>
    enuAnalyze
    enuCollectDataInitialize        'initialization for data collection stage
    enuCollectData                  'data collection pass
    enuCollectDataFinalize          'finalization for data collection stage
    enuTrain                        'training pass without InArr and OutArr input
    enuTrainPerSymbol               'training pass with InArr and OutArr input
End Enum

<System.Runtime.InteropServices.Guid("EA0B0235-3F19-4A51-925D-6360BD0A7E01")> _
Public Enum enuOptionType
    enuUnknown = 0
    enuWeekly = 1
    enuRegular = 2
    enuQuarterly = 3
End Enum

<System.Runtime.InteropServices.Guid("316D4B61-B525-45A9-A66C-9542F34C4A3D")> _
Public Enum enuOrderModification
    ''' <summary>
    ''' Only success is zero. The failure reasons follow as 1 to 3.
    ''' </summary>
    enuOrderModificationSuccess = 0
    enuOrderModificationUnknownError
    enuOrderModificationAlreadyExecuted
    enuOrderModificationUnknownOrder
End Enum

<System.Runtime.InteropServices.Guid("68934FF8-0055-4244-AD02-1C9B91216054")> _
Public Enum enuOrderTimeFrame
    ''' <summary>
    ''' Numbering starts at 1, so the enum default of 0 names no time frame.
    ''' </summary>
    enuOrderTimeFrameGoodForDay = 1
    enuOrderTimeFrameGoodTillCancelled
    enuOrderTimeFrameGoodForDayAfterHours
    enuOrderTimeFrameGoodTillCancelledAfterHours
    enuOrderTimeFrameImmediateOrCancel
End Enum

<System.Runtime.InteropServices.Guid("D4123CA5-C5AA-4DED-8DD1-8F2D54538F82")> _
Public Enum enuOrderTransactions
    ''' <summary>
    ''' Numbering starts at 1 and None is 5, not 0. An unassigned variable holds 0, which matches no
    ''' member.
    ''' </summary>
    enuOrderTransactionsBuy = 1
    enuOrderTransactionsSell
    enuOrderTransactionsSellShort
    enuOrderTransactionsCover
    enuOrderTransactionsNone
    enuOrderTransactionsInLong
End Enum

<System.Runtime.InteropServices.Guid("53644E00-386B-4952-A756-237A02BC7B6B")> _
Public Enum enuOutRangeProp As Short
    enuLinePropStyle = 0
    enuLinePropWidth = 1
    enuLinePropColor = 2
    enuLinePropDate1 = 3
    enuLinePropDate2 = 4
    enuLinePropPrice1 = 5
    enuLinePropPrice2 = 6
    enuLinePropPriceR1 = 7
    enuLinePropPriceR2 = 8
    enuLinePropTag = 9
    enuLinePropAlert = 10
    enuLinePropAlertEnabled = 11
    enuGraphPoints = 12
End Enum

<System.Runtime.InteropServices.Guid("8B041EA9-9859-4FAC-A734-B72F4775BAFB")> _
Public Enum enuPCDChartZone
    ''' <summary>
    ''' The special zones are negative so they cannot clash with the numbered areas.
    ''' </summary>
    enuChartZoneNone = -1
    enuChartZoneSystemPlot = -2
    enuChartZonePricePlot = 1
    enuChartZonePriceScale = 2
    enuChartZoneVolumePlot = 3
    enuChartZoneVolumeScale = 4
    enuChartZoneStops = 5
    ''' <summary>
    ''' This is the number of extra plot areas. Plot n is 16 + n and its scale is 32 + n, so Plot5
    ''' is 21 and PlotScale5 is 37. More areas would collide with the scales and with the Fibonacci
    ''' zones from 49 on.
    ''' </summary>
    enuNumPlotAreas = 16
    enuChartZonePlot1 = 17
    enuChartZonePlot2 = 18
    enuChartZonePlot3 = 19
    enuChartZonePlot4 = 20
    enuChartZonePlot5 = 21
    enuChartZonePlot6 = 22
    enuChartZonePlot7 = 23
    enuChartZonePlot8 = 24
    enuChartZonePlot9 = 25
    enuChartZonePlot10 = 26
    enuChartZonePlot11 = 27
    enuChartZonePlot12 = 28
    enuChartZonePlot13 = 29
    enuChartZonePlot14 = 30
    enuChartZonePlot15 = 31
    enuChartZonePlot16 = 32
    enuChartZonePlotScale1 = 33
    enuChartZonePlotScale2 = 34
    enuChartZonePlotScale3 = 35
    enuChartZonePlotScale4 = 36
    enuChartZonePlotScale5 = 37
    enuChartZonePlotScale6 = 38
    enuChartZonePlotScale7 = 39
    enuChartZonePlotScale8 = 40
    enuChartZonePlotScale9 = 41
    enuChartZonePlotScale10 = 42
    enuChartZonePlotScale11 = 43
    enuChartZonePlotScale12 = 44
    enuChartZonePlotScale13 = 45
    enuChartZonePlotScale14 = 46
    enuChartZonePlotScale15 = 47
    enuChartZonePlotScale16 = 48
    enuChartZoneFibST = 49
    enuChartZoneFibMT = 50
    enuChartZoneFibLT = 51
    enuChartZoneChevron = 52
End Enum

<System.Runtime.InteropServices.Guid("8F0B30C2-BD88-414E-AA5A-5B12F1A785F1")> _
Public Enum enuPCDDrawMode
    ''' <summary>
    ''' Values 1 to 16 are contiguous and follow the order of the Windows binary raster operations,
    ''' from black to white.
    ''' </summary>
    enuDrawBlack = 1                                'Draws black bits
    enuDrawNotMergePen = 2                          'Inverts the destination color and merges the result with the pen color.
    enuDrawMaskNotPen = 3                           'Inverts the destination color and applies the result to the color of the pen, using the MergeCopy mode.
    enuDrawNotCopyPen = 4                           'Draws with the inverse of the display color.
    enuDrawMaskPenNot = 5                           'Applies a bitmask by inverting the destination color, and then uses the And operation with the color of the pen.
    enuDrawNot = 6                                  'Inverts the background color
    enuDrawXorPen = 7                               'Inverts black pen or makes white pen translucent
    enuDrawNotMaskPen = 8                           'Inverts destination color, applies bit mask with pen color using the And operator, then inverts the result.
    enuDrawMaskPen = 9                              'Applies bit mask with pen color to destination color
    enuDrawNotXorPen = 10                           'Inverts white pen or makes black pen translucent
    enuDrawNop = 11                                 'Leaves the bitmap unchanged
    enuDrawMergeNotPen = 12                         'Inverts the destination color and merges the result with the color of the pen.
    enuDrawCopyPen = 13                             'Draws with the color of the pen.
    enuDrawMergePenNot = 14                         'Inverts the display color and merges the result with the pen color.
    enuDrawMergePen = 15                            'Draws black bits as pen color, white bits with destination color
    enuDrawWhite = 16                               'Draws white bits
End Enum

<System.Runtime.InteropServices.Guid("62D4C43B-007B-4E49-91B8-00D848E6ECB1")> _
Public Enum enuPCDGraphMode
    ''' <summary>
    ''' Implicit numbering from 0: None is 0 and SineWave is 32. New modes belong at the end so
    ''' existing values keep their numbers.
    ''' </summary>
    enuGraphModeNone                        'default object mode
    enuGraphModeLine                        'special event for Auto line objects
    enuGraphModeSupport                     'special event for Auto support objects
    enuGraphModeSegment                     'special event for Segment objects
    enuGraphModeRay                         'special event for Ray objects
    enuGraphModeText                        'special event for Text objects
    enuGraphModeAlert                       'special event for Aler objects
    enuGraphModeEights                      'special event for EightModifeir objects
    enuGraphModeLongSignal                  'special event for LongSignal objects
    enuGraphModeReinforcingLongSignal       'special event for ReinforcingLongSignal objects
    enuGraphModeShortSignal                 'special event for ShortSignal objects
    enuGraphModeReinforcingShortSignal      'special event for ReinforcingShortSignal objects
    enuGraphModeFibonacciRetracement        'special event for FibonacciRetracement objects
    enuGraphModeRewardRisk                  'special event for RewardRisk objects
    enuGraphModeDelete                      'special event for Delete an object
    enuGraphModeFulcrum                     'special event for Fulcrum objects
    enuGraphModePitchfork                   'special event for Pitchfork objects
    enuGraphModeRegressionChannel           'special event for Regression Channel objects
    enuGraphModeFibonacciArc
    enuGraphModeGannFan
    enuGraphModeTironeLevels
    enuGraphModeCycleLines
    enuGraphModeFibonacciExt
    enuGraphModeArc
    enuGraphModeEllipse
    enuGraphModeRectangle
    enuGraphModeParallelLines
    enuGraphModeVLine
    enuGraphModeArrow
    enuGraphModeTarget
    enuGraphModeInRange
    enuGraphModeOutRange
    enuGraphModeSineWave
End Enum

<System.Runtime.InteropServices.Guid("A22B5482-3C14-496D-8224-8CBA8F392EE8")> _
Public Enum enuPCDPalette
    ''' <summary>
    ''' Entries run without gaps from 0 to 30, so 31 slots indexed by value cover the whole palette.
    ''' A new colour must take 31 to keep earlier numbers.
    ''' </summary>
    enuPalPrice = 0
    enuPalVolume = 1
    enuPalScale = 2
    enuPalScaleText = 3                             'added v4.2
    enuPalBackground = 4                            'was 3
    enuPalGridlines = 5                             'was 4
    enuPalAsstlines = 6                             'was 5
    enuPalAsstbuytag = 7
    enuPalAsstselltag = 8
    enuPalOverlayplot = 9                           'was 6
    enuPalSysplot1 = 10                             'was 7
    enuPalSysplot2 = 11
    enuPalSysplot3 = 12
    enuPalSysplot4 = 13
    enuPalSysplot5 = 14
    enuPalBorder = 15
    enuPalSigLong = 16
    enuPalSigShort = 17
    enuPalSigExit = 18
    enuPalSidTxt = 19
    enuPalSidTxtSel = 20
    enuPalPcdMarkBT = 21
    enuPalGraphText = 22
    enuPalGraphLine = 23
    enuPalGraphAlert = 24                           'was 20
    enuPalGraphEights = 25                          'was 21 In OTBase4 OTChart3 Eights modifiers were drawn in SIGNAL color
    enuPalSysGenEntry = 26                          'was 22
    enuPalSysGenExit = 27                           'was 23
    enuPalSysConfirmEntry = 28                      'was 24
    enuPalSysConfirmExit = 29                       'was 25
    enuPalSysBlue = 30                              'was 26 Different from enuPalSysplot1
End Enum

Public Enum enuPairRatioDateType
    BacketestEnd = 0
    FloatDate = 1
    Current = 2
    Dynamic = 3
End Enum

<System.Runtime.InteropServices.Guid("992C44E8-F3CB-4885-A600-F818A3289C53")> _
Public Enum enuParamType
    enuParamTypeFloat = 0
    enuParamTypeInteger = 1
    enuParamTypeBoolean = 2
    enuParamTypeString = 3
    enuParamTypeEnum = 4
    enuParamTypePeriod = 5
    enuParamTypePlot = 6
End Enum

<System.Runtime.InteropServices.Guid("A1C948FD-486D-4576-AB43-8459A401E070")> _
Public Enum enuPatternDirection
    ''' <summary>
    ''' Every member is negative and enuNone is -7, so the default 0 is not a valid direction.
    ''' </summary>
    enuLongCurrent = -1
    enuLongRecent = -2
    enuLongDistant = -3
    enuShortCurrent = -4
    enuShortRecent = -5
    enuShortDistant = -6
    enuNone = -7
    enuBoth = -8
End Enum

<System.Runtime.InteropServices.Guid("188A0360-49AC-4B42-831A-58975942AE80")> _
Public Enum enuPatternPower
    ''' <summary>
    ''' -1 defers to the toolbar setting, 0 turns patterns off, and 1 to 5 are the power levels.
    ''' </summary>
    enuPatternPowerToolbarDefined = -1
    enuPatternPowerOff = 0
    enuPatternPower1 = 1
    enuPatternPower2 = 2
    enuPatternPower3 = 3
    enuPatternPower4 = 4
    enuPatternPower5 = 5
End Enum

<System.Runtime.InteropServices.Guid("CE3DF102-2D48-459D-A1D3-CF4432299BC4")> _
Public Enum enuPeriodicity
    ''' <summary>
    ''' Non-time chart types are negative, ticks are 0, and the time periods count up from there:
    ''' Minutes 1, Daily 2, through Yearly 6. Inserting a period before Yearly renumbers the rest.
    ''' 255 and -100 lie outside both ranges.
    ''' </summary>
    enuPeriodInvalid = -100
    enuPeriodHeikinAshi = -7
    enuPeriodPointAndFigure = -6
    enuPeriodRenko = -5
    enuPeriodKagi = -4
    enuPeriodThreeLineBreak = -3
    enuPeriodRange = -2
    enuPeriodVolume = -1
    enuPeriodTicks = 0
    enuPeriodMinutes
    enuPeriodDaily
    enuPeriodWeekly
    enuPeriodMonthly
    enuPeriodQuarterly
    enuPeriodYearly
    enuPeriodAll = 255
End Enum

<System.Runtime.InteropServices.Guid("49D83800-9E0F-4BCB-B63D-A7CA7EF3C804")> _
Public Enum enuPitchforkProp
    enuLinePropLineWidth = 0
    enuLinePropLineColor = 1
    enuLinePropLinetyle = 2
    enuLinePropDate1 = 3
    enuLinePropDate2 = 4
    enuLinePropDate3 = 5
    enuLinePropPrice1 = 6
    enuLinePropPrice2 = 7
    enuLinePropPrice3 = 8
    enuLinePropTag = 9
End Enum

<System.Runtime.InteropServices.Guid("88D093CA-F0E2-4298-9441-03653D5573CD")> _
Public Enum enuPivotPointType
    enuPeak = 0
    enuValley = 1
    enuAny = 2
End Enum

<System.Runtime.InteropServices.Guid("3F0CFD40-F3D1-4CC6-9AFD-5F4944927776")> _
Public Enum enuPlaceOrderResult
    ''' <summary>
    ''' Only success is 0. Pending submit (8), pending cancel (9) and pre-submitted (10) are
    ''' non-zero like the errors, so a test for zero alone does not tell them apart from failures.
    ''' </summary>
    enuPlaceOrderResultSuccess = 0
    enuPlaceOrderResultUnknownError
    enuPlaceOrderResultUnknownSymbol
    enuPlaceOrderResultNotEnoughMoney
    enuPlaceOrderResultInvalidOrder
    enuPlaceOrderResultCantShort
    enuPlaceOrderResultNotUpTick
    enuPlaceOrderResultRejected
    enuPlaceOrderResultPendingSubmit
    enuPlaceOrderResultPendingCancel
    enuPlaceOrderResultPreSubmitted
End Enum

<System.Runtime.InteropServices.Guid("7881B9F2-A0AF-4E1C-8CDD-37861C34DD98")> _
Public Enum enuPlotScale
    enuPlotScaleCustom = 0
    enuPlotScalePrice = 1
    enuPlotScaleVolume = 2
End Enum


<System.Runtime.InteropServices.Guid("D111336A-F93D-4610-93A0-84C967A02AEC")> _
Public Enum enuPlotType
    enuPlotTypeNone = 0
    enuPlotTypeSystem = 1
    enuPlotTypeIndicator = 2
    enuPlotTypeFilter = 3
    enuPlotTypeStops = 4
    enuPlotTypePatterns = 5
    enuPlotTypeTradePlans = 6
    enuPlotTypeMeasurement = 7
    ''' <summary>
    ''' This is the count of types 0 to 7. It must be raised when a type is added before it.
    ''' </summary>
    enuNumPlotTypes = 8
End Enum

<System.Runtime.InteropServices.Guid("72C63F19-E413-425A-82A8-4A5ED272CF9D")> _
Public Enum enuPortSimCompareField
    ''' <summary>
    ''' enuNone and enuStart share 0, and enuEnd equals enuStrategy (16). A loop from Start to End
    ''' therefore visits 17 values, including the none slot.
    ''' </summary>
    enuNone = 0
    enuStart = 0
    enuLongShort = 1
    enuSymbol = 2
    enuExchange = 3
    enuAdvisor = 4
    enuBTHR = 5
    enuBTAPR = 6
    enuBTNumLongs = 7
    enuBTNumShorts = 8
    enuBTNumTrades = 9
    enuBTNumProfitableLongs = 10
    enuBTNumProfitableShorts = 11
    enuBTNumProfitableTrades = 12
    enuBTNetProfit = 13
    enuBTAvgProfitPerTrade = 14
    enuBTNumDaysInTrade = 15
    enuStrategy = 16
    enuEnd = 16
End Enum

<System.Runtime.InteropServices.Guid("14A16E86-58AE-47A0-9FF7-69E96033F9D4")> _
Public Enum enuPositionUnit
    enuDollars = 0
    enuShares = 1
End Enum

<System.Runtime.InteropServices.Guid("9E744B5F-2210-4DED-825F-D0E4C02B717A")> _
Public Enum enuPrice
    ''' <summary>
    ''' 0 is unused: Invalid is -1 and the fields run from Open 1 to OpenInterest 6.
    ''' </summary>
    enuInvalid = -1
    enuOpen = 1
    enuHigh
    enuLow
    enuClose
    enuVolume
    enuOpenInterest
End Enum

<System.Runtime.InteropServices.Guid("E59EF863-6C8A-40AF-AE75-9C60514C1DD0")> _
Public Enum enuPriceScalePosition
    enuPriceScaleRight = 0
    enuPriceScaleLeft = 1
End Enum

<System.Runtime.InteropServices.Guid("9BEB5D41-8C2B-4189-A8A2-7CE0CACD18C0")> _
Public Enum enuPriceUnit
    enuPriceUnitNone = 0
    enuPriceUnitATR = 1
    enuPriceUnitPercent = 2
    enuPriceUnitPoints = 3
End Enum

<System.Runtime.InteropServices.Guid("4884A515-47EE-45A2-9E9D-8F01859F561D")> _
Public Enum enuPriority
    enuPriorityHigh = 0
    enuPriorityNormal
    enuPriorityLow
    enuPrioritySystem
End Enum

<System.Runtime.InteropServices.Guid("DAAF3931-7281-4D7F-AD21-CA258B631E33")> _
Public Enum enuProcessRequire
    None = 0
    NotInDataEvent = 1
    NotInAnalysisEvent = 2
    SameProfile = 4
    SameMode = 8
    ''' <summary>
    ''' Adding the bits gives 1 + 2 + 4 + 8 = 15. The + only works because the bits are distinct.
    ''' The flags from 16 up are not part of ALL.
    ''' </summary>
    ALL = NotInDataEvent + NotInAnalysisEvent + SameProfile + SameMode
    AllowDuringExiting = 16
    AllowOnlyOnce = 32
    EmptyCallstack = 64
    NoUserInteraction = 128
    AlwaysRunThroughTheQueue = 256
End Enum

<System.Runtime.InteropServices.Guid("239E9AF6-30F2-4897-A3D2-43EE754FDDB4")> _
Public Enum enuProfileMode
    ''' <summary>
    ''' Here 0 is the valid EOD mode, so an unset variable reads as EOD, not Invalid.
    ''' </summary>
    enuInvalid = -1
    enuEOD         'EOD mode
    enuRT          'Real Time mode
    enuTest    'Testing mode
End Enum

<System.Runtime.InteropServices.Guid("114B556F-F45B-4F04-BAA0-7EA6EFEC44B7")> _
Public Enum enuProfileType
    ''' <summary>
    ''' Likewise 0 is Stocks, while Invalid is -1.
    ''' </summary>
    enuInvalid = -1
    enuStocks
    enuFutures
    enuFunds    'not implemented
End Enum

<System.Runtime.InteropServices.Guid("EA93B0DD-6F28-4BF0-8A06-25C5FF0BA455")> _
Public Enum enuRTStartup
    enuAlways
    enuRTProfile
    enuManual
End Enum

<System.Runtime.InteropServices.Guid("CB3522FB-84B2-4CB5-B47B-F7164169FA7C")> _
Public Enum enuRTStatistic
    ''' <summary>
    ''' Numbered 1 to 22 in listed order, from Open 1 through AskTime 22. 0 names no field.
    ''' </summary>
    enuRTOpen = 1
    enuRTHigh
    enuRTLow
    enuRTLast
    enuRTPrevClose
    enuRTBid
    enuRTAsk
    enuRTVolume
    enuRTOpenInt
    enuRTTradeSize
    enuRTBidSize
    enuRTAskSize
    enuRTBidExchange
    enuRTAskExchange
    enuRTTradeTime
    enuRT52WeekHigh
    enuRT52WeekLow
    enuRTNet
    enuRTNetPct
    enuRTBidIndicator
    enuRTBidTime
    enuRTAskTime
End Enum

<System.Runtime.InteropServices.Guid("E7911E54-5A1D-44A8-AE5F-DA30B47721C7")> _
Public Enum enuRTStatusCode
    ''' <summary>
    ''' Unlike the order results, success is 1 here. 0 is NotInitialized and -1 is Failure.
    ''' </summary>
    enuRTFailure = -1
    enuRTNotInitialized
    enuRTSuccess
    enuRTServerClosed
    enuRTLogoff
    enuRTLogonFailed
    enuRTLogonOK
    enuRTMaxConnectionsReached
    enuRTUserNotFound
    enuRTPasswordNotFound
    enuRTSymbolNotFound
    enuRTTimeout
    enuRTConnectFailed
    enuRTInitializePending
    enuRTDisconnected
    enuRTReconnecting
End Enum

<System.Runtime.InteropServices.Guid("48B4348F-A45E-4DE2-9BF1-8A0B7041B5FA")> _
Public Enum enuRecalcChart
    ''' <summary>
    ''' The values are bits: All (3) is SystemPlot (1) Or Refresh (2).
    ''' </summary>
    enuRecalcChartSystemPlot = 1                    'recalculate system plot area
    enuRecalcChartRefresh = 2                       'refresh chart
    enuRecalcChartAll = 3                           'recalc chart and refresh
End Enum

<System.Runtime.InteropServices.Guid("D04E603F-07D3-4882-9424-1D90AC52E0E2")> _
Public Enum enuReleaseType
    ALPHARELEASE = 0
    BETARELEASE = 1
    AUTOBUILD = 2
    PRERELEASE = 3
    OFFICIALRELEASE = 4
End Enum

<System.Runtime.InteropServices.Guid("B4D1FE61-2267-402C-9EF9-1318D2B19FFF")> _
Public Enum enuReportTypes
    ''' <summary>
    ''' Implicit numbering 0 to 21 in listed order. A new report belongs at the end.
    ''' </summary>
    enuStrategyPerformanceDetail = 0
    enuSymbolPerformanceDetail
    enuStrategyPerformanceSummary
    enuSymbolPerformanceSummary
    enuStrategyPortfolioSimulation
    enuSymbolPortfolioSimulation
    enuVoteLineSummary
    enuVoteLineReport
    enuSystemsSummary
    enuSystemsPerformance
    enuGARuleSummary
    enuPortfolioAccountSummary
    enuPortfolioOrdersPending
    enuPortfolioOpenPositions
    enuPortfolioClosedPositions
    enuPortfolioTransactionHistory
    enuPortfolioScheduleD
    enuPortfolioEquity
    enuTradeReport
    enuTradesStatsReport
    enuConsensusReport
    enuPatternReport
End Enum


<System.Runtime.InteropServices.Guid("50012990-C72C-4884-8A0E-88939C90A027")> _
Public Enum enuScanList
    enuScanListAll = 0
    enuScanListCurrent = 1      'deparecated scanlist properties gScanList and bgScanStarted
    enuScanListMySymbols = 2
    enuScanListSpecific = 3
    enuScanListFocusList = 4
End Enum

<System.Runtime.InteropServices.Guid("8326DEC3-9B61-4035-A4DB-25BDEB3C702D")> _
Public Enum enuSeasonalityFloatingPeriod
    enuYearly = 0
    enuQuarterly
    enuMonthly
    enuWeekly
    enuDaily
End Enum

<System.Runtime.InteropServices.Guid("927198CF-A366-4AE3-AFC7-3EE415CA06C8")> _
Public Enum enuSeasonalityPeriodicity
    enuSeasonalityQuarterly = 0
    enuSeasonalityMonthly
    enuSeasonalityWeekOfYear
    enuSeasonalityWeekOfQuarter
    enuSeasonalityDayOfMonth
    enuSeasonalityDayOfWeek
    enuSeasonalityHourOfWeek
    enuSeasonalityHourOfDay
End Enum


<System.Runtime.InteropServices.Guid("9D6373DA-819C-437D-A70E-5A2815779A79")> _
Public Enum enuSectorPlacement
    enuAuto = 0
    enuMaxRows = 1
    enuMaxCols = 2
End Enum

<System.Runtime.InteropServices.Guid("960000DE-2D26-4DC2-A7B0-692F030D12F0")> _
Public Enum enuService
    ''' <summary>
    ''' Services are bits. All is 65535, every bit of the low 16, so it also covers services added
    ''' later up to &amp;H8000.
    ''' </summary>
    enuServiceQuotes = 1
    enuServiceIntraday = 2
    enuServiceHistorical = 4
    enuServiceAll = 65535
End Enum

<System.Runtime.InteropServices.Guid("FA9770D8-225A-4613-B237-711E13605816")> _
Public Enum enuSignalAlertDirections
    Both = 0
    SigLong = 1
    SigShort = 2
End Enum

<System.Runtime.InteropServices.Guid("5F658848-7FAD-4302-8E5C-B373AE93A0A9")> _
Public Enum enuSignals
    ''' <summary>
    ''' Each member is a separate bit, so states can be combined; for example, Long Or TradingLong
    ''' is &amp;H4001. Members are not listed in value order.
    ''' </summary>
    enuSignalsNone = 0
    enuSignalsLong = 1
    enuSignalsShort = 2
    enuSignalsExit = 4
    enuSignalsReinforcingLong = 512
    enuSignalsReinforcingShort = 1024
    enuSignalsTradingLong = &H4000      'on a long position
    enuSignalsTradingShort = &H8000     'on a short position
    enuSignalsPendingLong = &H1000      'pending order for long entry
    enuSignalsPendingShort = &H2000     'pending order for short entry
    enuSignalsPendingExit = &H800       'pending order for position exit
End Enum

<System.Runtime.InteropServices.Guid("2F34994B-B30E-4857-B191-4AE8B90628C5")> _
Public Enum enuSimulationPeriod
    ''' <summary>
    ''' enuBoth is its own code 2, not BackTest Or ForwardTest, which would be 1.
    ''' </summary>
    enuBackTest = 0
    enuForwardTest = 1
    enuBoth = 2
    enuDateRange = 3
End Enum

<System.Runtime.InteropServices.Guid("B68AD56A-9845-4766-8A3C-6B26E801CD92")> _
Public Enum enuSortType
    enuDataSingle = 0       '(sort single array)
    enuDataInteger = 1      '(sort dependant array of integers)
    enuDataString = 2       '(sort dependant array of strings)
End Enum

Public Enum enuSpreadOperation
    None = 0
    Addition = 1
    SubtractionAB = 2
    SubtractionBA = 3
    Multiplication = 4
    DivisionAB = 5
    DivisionBA = 6
End Enum

<System.Runtime.InteropServices.Guid("6999EA2C-2B01-46C0-A87F-C531B74268EA")> _
 Public Enum enuStops
    ''' <summary>
    ''' These are codes, not bit flags: &amp;H10 Or &amp;H20 equals &amp;H30, which is FixedLoss, so
    ''' stops must not be combined with Or. Values step by &amp;H10 and leave unused gaps.
    ''' </summary>
    enuStopReversing = &H10             'price action may not trigger this type of stop within the entry bar.
    enuStopSystemDefined = &H20         'price action may not trigger this type of stop within the entry bar.
    enuStopFixedLoss = &H30             'Could be triggered in entry bar, see [Generated stops / a.k.a. dueling stops]
    enuStopLossPivot = &H40
    enuStopInactivity = &H50
    enuStopFixedProfit = &H60
    enuStopProfitPivot = &H70
    enuStopProfitTrail = &H80
    enuStopBreakEven = &H90
    enuStopTrailPivot = &HE0            'price action may not trigger this type of stop within the entry bar.
    enuStopNextPivot = &HF0
    enuStopMovAvgXOver = &H100          'price action may not trigger this type of stop within the entry bar.
    enuStop2MovAvgXOver = &H110         'price action may not trigger this type of stop within the entry bar.
    enuStopEights = &H130
    enuStopUserDefined = &H140
    enuStopNBar = &H150
    enuStopTimeBoundary = &H160         'price action may not trigger this type of stop within the entry bar.
    enuStopOptionExpiration = &H170     'price action may not trigger this type of stop within the entry bar.
    enuStopPositionFixedLoss = &H180
    enuStopPositionFixedProfit = &H190
    enuStopPositionTrailing = &H1A0
    enuStopTRADEPLAN = &H1B0
    enuStopGENERATED = &H1C0
    enuStopEndOfData = &H1F0
End Enum

<System.Runtime.InteropServices.Guid("DE704B29-EFC3-4A0E-8F43-6C02BAE58A68")> _
Public Enum enuStrategyExitType
    enuAny = 0
    enuMechanical = 1
    enuNextPivotPoint = 2
End Enum

<System.Runtime.InteropServices.Guid("1C1E9208-DFE3-4787-AA60-994BD8EA50D8")> _
Public Enum enuStrategyOptimizationType
    enuAny = 0
    enuNonOptimized = 1
    enuOptimized = 2
End Enum

Public Enum enuSymPairRatioMethod
    PriceRatio = 0
    BetaRatio = 1
    Division = 2
    ATRRatio = 3
    SDRRatio = 4
End Enum

<System.Runtime.InteropServices.Guid("4AA749F7-A375-4588-B634-D7E0F56C0DF3")> _
 Public Enum enuSymbolClass
    ''' <summary>
    ''' Invalid has no bit set and the others are single bits, so Group Or Optionable would be
    ''' &amp;HA.
    ''' </summary>
    enuInvalid = &H0     ' Not yet classified
    enuDefault = &H1     ' Default OT symbol
    enuGroup = &H2     ' Symbol group
    enuETF = &H4     ' EIDs
    enuOptionable = &H8   ' for profile entry qualifiers
End Enum
