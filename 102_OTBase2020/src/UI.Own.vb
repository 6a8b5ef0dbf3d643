Option Explicit On
Imports System.Runtime.InteropServices

<ComVisible(False)> Public Enum enuParentCriteria
    ''' <summary>
    ''' This enum is hidden from COM. Its implicit values are 0, 1 and 2 in declaration order.
    ''' </summary>
    enuSymbols
    enuGroups
    enuNets
End Enum

Public Enum enuSelectionCriteria
    ''' <summary>
    ''' enuSelNone is -1, below the default. A zero-initialised field therefore means enuSelSymbols,
    ''' not none.
    ''' </summary>
    enuSelNone = -1
    enuSelSymbols = 0 ' Select by symbol
    enuSelGrp = 1 ' Select shares in same group
    enuSelSubGrp = 2 ' Select shares in same subgroup
    enuSelMarket = 3 ' Select same market sector, e.g. Canada
    enuSelMSector = 4 ' Select same market sector
    enuSelMGroup = 5 ' Select same market group
    enuSelMSubGrp = 6 ' Select same market subgroup
    enuSelASector = 7 ' Select same aggregated sector (customized)
    enuSelAGroup = 8 ' Select same aggregated group (customized)
    enuSelASubGrp = 9 ' Select same aggregated subgroup (customized)
    enuSelTS2 = 10 ' Select same TimeSearch category 2 (Stochastics)
    enuSelOption = 11 ' Select same option chain, base on underlying symbol
    enuSelPattern = 12 ' Select same base pattern
    enuSelSP100 = 13 ' Select stocks belonging to SP100
    enuSelSP500 = 14 ' Select stocks belonging to SP500
    enuSelRT = 15 ' Update list based on RT index membership
    enuSelEstimates = 16 ' Update list based on primary estimates category
    enuSelNet = 17 ' Update list based on primary analysis schema
    enuSelSystem = 18 ' Update list based on TPS system
End Enum

''' <summary>
''' The values are implicit, 0 to 11. Inserting a member renumbers every one after it. The enum is
''' hidden from COM.
''' </summary>
<ComVisible(False)> Public Enum enuReportPage
    enuReportPageRightHeader
    enuReportPageRightSubHeader
    enuReportPageRightFooter
    enuReportPageLeftHeader
    enuReportPageLeftSubHeader
    enuReportPageLeftFooter
    enuReportPageTopHeader
    enuReportPageTopSubHeader
    enuReportPageTopFooter
    enuReportPageBottomHeader
    enuReportPageBottomSubHeader
    enuReportPageBottomFooter
End Enum

''' <summary>
''' Portrait is 0, so it is the default.
''' </summary>
<ComVisible(False)> Public Enum enuReportOrientation
    enuReportOrientationPortrait
    enuReportOrientationLandscape
End Enum
