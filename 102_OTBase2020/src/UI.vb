Option Explicit On

Imports System.Runtime.InteropServices

#Region "Scroll bar event"
''' <summary>
''' Handlers get the sender and a ScrollbarEventArgs, following the usual .NET event signature.
''' </summary>
Public Delegate Sub ScrollbarEventHandler(sender As Object, e As ScrollbarEventArgs)
''' <summary>
''' The values are implicit, Horizontal 0 and Vertical 1. Inserting a member before them renumbers
''' them.
''' </summary>
<Guid("C22653B6-FA7C-4325-AD7B-A7E4B6D87810")> Public Enum ScrollDirection
    Horizontal ' Indicates a horizontal scroll bar.
    Vertical   ' Indicates a vertical scroll bar. 
End Enum

#End Region

#Region "Shared Enums"
'=================================================================================
' enuParentCriteria
'
<ComVisible(False)> Public Enum enuParentCriteria
    ''' <summary>
    ''' This enum is hidden from COM. Its implicit values are 0, 1 and 2 in declaration order.
    ''' </summary>
    enuSymbols
    enuGroups
    enuNets
End Enum

' The following Enum enuSelectionCriteria represents the various methods on which a child list of symbols can be selected
' The selection is based on the current active symbol, group or net.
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

#End Region

#Region "Printing and Reports"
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
#End Region
