'***************************************************************************************************************************
'*  INSPlottableSettings.vbc- Interface for Plottable Settings
'***************************************************************************************************************************
Option Strict On
Imports System.Math

''' <summary>
''' ArrParameterValue has no single-index counterpart here, unlike the other Arr properties, so one
''' value must be read from the returned array.
''' </summary>
<Runtime.InteropServices.Guid("C9D5AF4E-66C2-4080-8280-9F5380111F5B")> Public Interface INSPlottableSettings

  ReadOnly Property ArrParameterValue() As Single()
  ReadOnly Property ArrParameterValueString() As String()
  ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String
  ReadOnly Property ArrParameterType() As enuParamType()
  ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
  ''' <summary>
  ''' Colors come back as Integer and widths as Short, so under Option Strict On callers must
  ''' convert explicitly to any narrower type.
  ''' </summary>
  ReadOnly Property ArrLineColor() As Integer()
  ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer
  ReadOnly Property ArrLineStyle() As enuLineStyle()
  ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
  ReadOnly Property ArrLineWidth() As Short()
  ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short

End Interface
