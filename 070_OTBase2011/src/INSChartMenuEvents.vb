' Callback that receives which chart menu area was right-clicked and the X and Y coordinates.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("80031A17-C96D-4FFE-948D-A707D83DDFB0")> _
Public Interface INSChartMenuEvents

    <Guid("7C2558E9-7110-4B0E-B845-9EA7C48F1C89")> _
    Enum enuChartRightClick
        enuChartRightClickMain
        enuChartRightClickTemplates
        enuChartRightClickTimeFrame
        enuChartRightClickSymbol
        enuChartRightClickSynchronization
        enuChartRightClickAutoScale
        enuChevronRightClick
        enuStopsRightClick
    End Enum

    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)
End Interface
