' Display settings looked up by section and item. Each lookup takes a default of the same type as
' its result, for width, color and style.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("D36942C7-084A-4851-9934-3E643C3D7614")> _
Public Interface INSDisplaySettings

    Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short

    Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer

    Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle

End Interface
