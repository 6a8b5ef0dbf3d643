' Holds an origin point and a width and height as Singles, all zero in a new value.
Option Strict On
Option Explicit On


<System.Runtime.InteropServices.Guid("238CD9E2-F678-4B36-AAB3-6C7D84F2CAF3")> _
Public Structure tScale
    Public fOriginX As Single
    Public fOriginY As Single
    Public fWidth As Single
    Public fHeight As Single
End Structure
