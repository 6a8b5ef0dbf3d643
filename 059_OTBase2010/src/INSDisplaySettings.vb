' Looks up line width, color and style by section and item, and each call carries a default value
' of the same type.
Imports System.Runtime.InteropServices

<Guid("755DEA55-EDA3-419F-988D-A8D0522396CF")> _
Public Interface INSDisplaySettings

    Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
    Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer
    Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle

End Interface
