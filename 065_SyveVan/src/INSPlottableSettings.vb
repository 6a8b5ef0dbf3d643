' Declares read-only access to a plottable's settings. Each setting is offered both as a whole
' array and as one element by index: parameter values, parameter strings, parameter types, line
' colours as Integer, line styles and line widths.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

<Guid("BC57FDFF-DB38-471D-A254-1C3245D5A0C9")>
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
