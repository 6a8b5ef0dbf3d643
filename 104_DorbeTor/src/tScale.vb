''' <summary>
''' Four single-precision values, an origin point plus a width and height, laid out sequentially for
''' interop.
''' </summary>
<System.Runtime.InteropServices.Guid("749AA100-D062-46F2-A70C-DE39CD48919F"), _
 System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
Public Structure tScale

    Dim fOriginX As Single
    Dim fOriginY As Single
    Dim fWidth As Single
    Dim fHeight As Single

End Structure
