' Four Single values, an origin and a size, laid out sequentially so field order is memory order.
Option Explicit On

<System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential)> _
<System.Runtime.InteropServices.Guid("E39A37F4-CB81-48AC-921E-998C87DA14DC")> _
Public Structure tScale

    Public fOriginX As Single
    Public fOriginY As Single
    Public fWidth As Single
    Public fHeight As Single

End Structure
