' Looks up line width, color and style by section and item, each call passing the default value.
Imports System.Runtime.InteropServices

<Guid("31FD6692-B5CA-4813-A81F-638C2B0AE86A")> _
Public Interface INSDisplaySettings

    Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
    Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer
    Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle

End Interface
