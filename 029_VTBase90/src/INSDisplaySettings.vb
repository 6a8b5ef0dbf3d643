' Looks up line width, color and style by section and item, each call taking a default value of
' the same type as its result.
Imports System.Runtime.InteropServices

<Guid("5A1A00BA-B622-4F5A-981D-B7045BBF8FD6")> _
Public Interface INSDisplaySettings
	Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
	Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer
	Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle
End Interface
