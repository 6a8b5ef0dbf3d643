' A pair of Double coordinates, dX and dY, with a fixed COM Guid.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("FBF94E31-9A4A-4F51-BC62-F0A0E6393208")> Public Structure TypePoint
    Public dX As Double
    Public dY As Double
End Structure
