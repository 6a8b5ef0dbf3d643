' Declares line width, color and style lookups by section and item, each taking a default of the
' same type as its result.
#Region " Interfaces "
<System.Runtime.InteropServices.Guid("A5C1EAF7-01E2-4F41-91FD-8AF39589DBB0")> _
Public Interface INSDisplaySettings

    Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
    Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer
    Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle
End Interface
#End Region
