' Read-only snapshot of a plotted item's parameters and line settings. Each setting is offered
' both as a whole array and through a per-index accessor.
Imports System.Runtime.InteropServices
<Guid("95063CB5-5493-4A4B-84A8-FB3A9E4273FF")> _
Public Interface INSPlottableSettings
   '// This class needs to contain everything you would want to know about an indicator to 
ReadOnly Property ArrParameterValue() As Single()
   ReadOnly Property ArrParameterValueString() As String()
   ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String
   ReadOnly Property ArrParameterType() As enuParamType()
   ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
   ''' <summary>
   ''' Line colours are plain Integers, while style and width use enuLineStyle and Short.
   ''' </summary>
   ReadOnly Property ArrLineColor() As Integer()
   ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer
   ReadOnly Property ArrLineStyle() As enuLineStyle()
   ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
   ReadOnly Property ArrLineWidth() As Short()
   ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short
End Interface
