' Display-style lookups keyed by a section and item name. Each call takes a default of the same
' type it returns, so the caller always passes a fallback width, color or line style.
Imports System.Runtime.InteropServices
''--------------------------------------------------------------------------------------------------
'' DISPLAY SETTINGS INTERFACE
''--------------------------------------------------------------------------------------------------
<Guid("A868F2A7-D297-4F50-9FB5-D6DDD00EC370")> _
Public Interface INSDisplaySettings

#Region "Properties & Methods"

	Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
	Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer
	Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle

#End Region

End Interface
