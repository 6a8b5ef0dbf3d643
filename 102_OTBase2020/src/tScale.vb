' Groups an origin point with a width and height as four Single values.
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("1669AE91-04F7-4A3C-B82C-C7831666F831")> _
Public Structure tScale
    Dim fOriginX As Single
    Dim fOriginY As Single
    Dim fWidth As Single
    Dim fHeight As Single
End Structure
