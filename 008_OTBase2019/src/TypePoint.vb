' A two-dimensional point with Double X and Y coordinates.
Imports System.Runtime.InteropServices

<Guid("1CEE1D3E-B71F-4C13-A789-9192229BC57C")>
Public Structure TypePoint
    Public dX As Double
    Public dY As Double
End Structure
