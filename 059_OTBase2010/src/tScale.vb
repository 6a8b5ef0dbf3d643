Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' Width and height are totals, not end points: origin 10 with width 50 reaches 60.
''' </summary>
<Guid("DC17592E-3D25-4FFD-B467-D0BDC1ED9C6A")> _
Public Structure tScale
	Dim fOriginX As Single 'origin X value
	Dim fOriginY As Single 'origin Y value
	Dim fWidth As Single 'total scale X value
	Dim fHeight As Single 'total scale Y value
End Structure
