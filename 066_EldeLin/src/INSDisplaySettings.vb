' Declares a COM-visible lookup of line width, color and style by section and item, where each
' call supplies its own default of the matching type.
Imports System.Runtime.InteropServices

<Guid("7616168D-AD28-45D2-AB80-FE0586A2B854")> _
Public Interface INSDisplaySettings
    Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
    Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer
    Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle
End Interface
