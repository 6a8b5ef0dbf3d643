' Holds one point as a pair of double-precision X and Y coordinates.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("F9C4CD4C-CB8B-41EC-9F4D-00650A653711")> _
Public Structure TypePoint
    Public dX As Double
    Public dY As Double
End Structure
