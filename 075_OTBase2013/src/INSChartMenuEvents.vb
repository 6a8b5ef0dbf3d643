' Callback contract for right-click menus on a chart. The enum names the menu, and the Single
' coordinates give the click point.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("7BC84051-4A99-47BA-AE96-1F5500932C58")> _
Public Interface INSChartMenuEvents

    ''' <summary>
    ''' The values are implicit, 0 to 8. The two newer members come after
    ''' enuChartRightClickAutoScale, so the earlier values stay the same. Inserting a member before
    ''' the end would renumber every value after it.
    ''' </summary>
    <Guid("23B2B599-D864-4F56-9D2A-AAFE83421F7F")> _
    Enum enuChartRightClick
        enuChartRightClickMain
        enuChartRightClickTemplates
        enuChartRightClickTimeFrame
        enuChartRightClickLockLeftDate
        enuChartRightClickSymbol
        enuChartRightClickSynchronization
        enuChartRightClickAutoScale

        ' New for 8.1
        enuChevronRightClick
        enuStopsRightClick
    End Enum

    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)

End Interface
