' Declares a COM-visible callback for chart context menus. RightClick receives which of nine menu
' kinds was requested, plus X and Y as Single values.
Imports System.Runtime.InteropServices

<Guid("E6961BB8-4AC3-4A08-BC4A-E8D458EB2ECE")> _
Public Interface INSChartMenuEvents
    ''' <summary>
    ''' Values are implicit, starting at 0 for the main menu and rising by one in declaration order.
    ''' </summary>
    <Guid("A6E80384-6A9E-4BD1-ABBC-5A3431FB763E")> _
    Enum enuChartRightClick
        enuChartRightClickMain
        enuChartRightClickTemplates
        enuChartRightClickTimeFrame
        enuChartRightClickLockLeftDate
        enuChartRightClickSymbol
        enuChartRightClickSynchronization
        enuChartRightClickAutoScale
        enuChevronRightClick
        enuStopsRightClick
    End Enum
    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)
End Interface
