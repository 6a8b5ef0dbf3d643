' Declares the callback a chart invokes when one of its right-click menus is used, naming the menu
' and the X and Y position.
Imports System.Runtime.InteropServices

''' <summary>
''' Used to react to chart menu operations
''' </summary>
<Guid("677CD2DD-0065-48C9-87B9-4A6D2DC73F9A")> Public Interface INSChartMenuEvents

    ''' <summary>
    ''' Members are unnumbered, so values run 0 to 7 in declared order.
    ''' </summary>
    <Guid("BE1040E8-A8F9-43BD-B818-F95EF16C3329")> Enum enuChartRightClick
        enuChartRightClickMain 'FULCRUM
        enuChartRightClickTemplates 'CHANGE TEMPLATE
        enuChartRightClickTimeFrame
        enuChartRightClickSymbol
        enuChartRightClickSynchronization
        enuChartRightClickAutoScale
        enuChevronRightClick
        enuStopsRightClick
    End Enum

    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)

End Interface
