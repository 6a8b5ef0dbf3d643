' Looks up line width, color and style by section and item, each call taking a default value of
' the type it returns.
Imports System.Runtime.InteropServices

<GuidAttribute("EC863D68-790D-4B82-9FD4-E82FF3BC739C")> _
Public Interface INSDisplaySettings

#Region "Methods"

    Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
    Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer
    Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle

#End Region

End Interface
