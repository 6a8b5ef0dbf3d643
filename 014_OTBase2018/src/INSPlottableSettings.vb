' Most settings of a plottable item are exposed read-only in two forms: a whole array (the Arr
' properties) and an accessor for one entry by zero-based nIndex. ArrParameterValue has only the
' array form. The Guid attribute fixes the interface identity that COM clients bind to, so
' changing it breaks those clients.
Imports System.Runtime.InteropServices

<Guid("F0F21B5F-783C-42E9-9A59-12CCF4DBA378")> _
Public Interface INSPlottableSettings

    ReadOnly Property ArrParameterValue() As Single()
    ReadOnly Property ArrParameterValueString() As String()
    ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String

    ReadOnly Property ArrParameterType() As enuParamType()
    ' Parameters are zero indexed
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType

    ReadOnly Property ArrLineColor() As Integer()
    ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer

    ReadOnly Property ArrLineStyle() As enuLineStyle()
    ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle

    ReadOnly Property ArrLineWidth() As Short()
    ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short

End Interface
