' Four Single values, an origin X and Y plus width and height, in sequential layout.
Imports System.Runtime.InteropServices

''' <summary>
''' Sequential layout keeps the fields in the declared order when the structure is marshaled to
''' unmanaged code.
''' </summary>
<Guid("7E7F0595-A4CB-4FE8-BB0F-93515ABEEF7B"), StructLayout(LayoutKind.Sequential)> Public Structure tScale
    Public fOriginX As Single
    Public fOriginY As Single
    Public fWidth As Single
    Public fHeight As Single
End Structure
