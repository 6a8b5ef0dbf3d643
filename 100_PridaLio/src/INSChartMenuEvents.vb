' Callback for chart right-click menus: the enum names which menu was hit, and RightClick receives
' it with a position.
Imports System.Runtime.InteropServices

<GuidAttribute("20346488-5E28-475B-91D3-B2D3D5FE5AC7")> _
Public Interface INSChartMenuEvents

    <GuidAttribute("ECA25F52-7511-42A1-AAEE-E7A56FA92614")> _
    Enum enuChartRightClick
        enuChartRightClickMain = 0
        enuChartRightClickTemplates = 1
        enuChartRightClickTimeFrame = 2
        enuChartRightClickLockLeftDate = 3
        enuChartRightClickSymbol = 4
        enuChartRightClickSynchronization = 5
        enuChartRightClickAutoScale = 6
        enuChevronRightClick = 7
        enuStopsRightClick = 8
    End Enum

    ''' <summary>
    ''' Enum values are explicit, 0 through 8, so appending a member keeps existing numbers stable
    ''' for COM callers passing integers.
    ''' </summary>
    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)
End Interface
