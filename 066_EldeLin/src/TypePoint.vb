' Two-dimensional point with double-precision X and Y.
Imports System.Runtime.InteropServices

<Guid("248E9CF3-6207-4BEC-83D0-6C173B957AB4")> _
    Public Structure TypePoint
    Public dX As Double
    Public dY As Double
End Structure
