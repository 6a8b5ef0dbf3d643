''' <summary>
''' Exposes a plottable's parameter values, parameter types and the color, style and width of each
''' line for reading only. Each is available both as a whole array and by index. Line colors are
''' plain Integers rather than Color values. The Guid fixes its COM identity.
''' </summary>
<System.Runtime.InteropServices.Guid("E8967819-75BF-47FF-BC24-FF4643D93916")> _
Public Interface INSPlottableSettings
    ReadOnly Property ArrParameterValue() As Single()
    ReadOnly Property ArrParameterValueString() As String()
    ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String
    ReadOnly Property ArrParameterType() As enuParamType()
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType

    ReadOnly Property ArrLineColor() As Integer()
    ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer

    ReadOnly Property ArrLineStyle() As enuLineStyle()
    ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle

    ReadOnly Property ArrLineWidth() As Short()
    ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short
End Interface
