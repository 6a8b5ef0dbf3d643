' Declares read-only plot settings that a caller reads by index or as a whole array. Parameter
' value text, parameter type, line colour, line style and line width each come in both forms,
' while ArrParameterValue exists only as an array.
Imports System.Runtime.InteropServices

<Guid("21512BFC-128C-49EB-A5FE-739D60A8E9E7")> _
Public Interface INSPlottableSettings

    ReadOnly Property ArrParameterValue() As Single()
    ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String
    ReadOnly Property ArrParameterValueString() As String()
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
    ReadOnly Property ArrParameterType() As enuParamType()
    ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer
    ReadOnly Property ArrLineColor() As Integer()
    ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
    ReadOnly Property ArrLineStyle() As enuLineStyle()
    ReadOnly Property LineWidth(ByVal nIndex As Integer) As Int16
    ReadOnly Property ArrLineWidth() As Int16()

End Interface
