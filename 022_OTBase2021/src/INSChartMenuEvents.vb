''' <summary>
''' The GUID fixes the COM identity of both the interface and the nested enum.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("4E4C5B23-570C-4445-8E70-73D1DBCD7502")> _
Public Interface INSChartMenuEvents
    ' Sub for handling the Right Click over the server area of a VB6 Chart
    ' This is currently only used to display the right click menus
    '
    <System.Runtime.InteropServices.GuidAttribute("9978B31C-6636-4299-8242-478FA89A7038")> _
    Enum enuChartRightClick
        ''' <summary>
        ''' These numbers are passed across COM to RightClick. New menus take the next free
        ''' value, 9, and existing values must stay as they are.
        ''' </summary>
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
    ''' fX and fY are Single coordinates.
    ''' </summary>
    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)

End Interface
