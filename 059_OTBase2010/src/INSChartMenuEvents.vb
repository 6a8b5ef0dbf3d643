' Callback through which a chart reports which right-click menu was requested and the point where
' it happened.
Imports System.Runtime.InteropServices

<Guid("F6A66074-1470-4201-A266-A92E6B679990")> _
Public Interface INSChartMenuEvents

#Region " Enums "

    <Guid("BB219C35-E293-4652-977B-4832A2AECD4B")> _
    Enum enuChartRightClick
        ''' <summary>
        ''' There are no explicit values, so members are numbered 0 (enuChartRightClickMain) through
        ''' 7 (enuStopsRightClick) in declared order, and inserting one shifts the rest.
        ''' </summary>
        enuChartRightClickMain
        enuChartRightClickTemplates
        enuChartRightClickTimeFrame
        enuChartRightClickSymbol
        enuChartRightClickSynchronization
        enuChartRightClickAutoScale
        enuChevronRightClick
        enuStopsRightClick
    End Enum

#End Region

#Region " Menu Events "

    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)

#End Region

End Interface
