' Looks up line width, color and style by section and item. Each call carries the caller's own
' default value.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("8373AC34-A583-4E86-9FEF-98179592D8A1")> Public Interface INSDisplaySettings
	Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
	Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer
	Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle
End Interface
