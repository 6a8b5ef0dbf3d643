' Callback for chart right-clicks; RightClick receives which menu area was clicked and the click
' coordinates as Singles.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices


<Guid("E9A20B4C-FCB8-4C3B-918B-847028F56896")>
Public Interface INSChartMenuEvents

#Region "Enum"

    ''' <summary>
    ''' Members are numbered 0 to 8 in declaration order, so reordering them changes the values
    ''' passed across COM.
    ''' </summary>
    <Guid("B8A6ACF6-0051-4896-BEB6-9E85F25227E8")>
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

#End Region

#Region "Methods"

    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)

#End Region

End Interface
