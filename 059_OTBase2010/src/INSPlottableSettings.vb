Option Explicit On 
Option Strict On
Imports System.Runtime.InteropServices

''' <summary>
''' Object to store basic description information for application of indicators and stops to the system
''' </summary>
''' <remarks></remarks>
<Guid("721C6762-D874-4462-AFE3-CBA2C46C4BFF")> _
Public Interface INSPlottableSettings
 
    ''' <summary>
    ''' Array of values if parameters
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ArrParameterValue() As Single()
    ''' <summary>
    ''' Array of string values of parameters
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ArrParameterValueString() As String()
    ''' <summary>
    ''' Returns the current value of one of the parameters as string by index
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String
    ''' <summary>
    ''' Array of parameter types
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ArrParameterType() As enuParamType()
    ''' <summary>
    ''' Returns the current type of parameter value by index
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
    ''' <summary>
    '''      Array of colors
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ArrLineColor() As Integer()
    ''' <summary>
    ''' Returns line color for a trading tool or indicator represented by nIndex.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer
    ''' <summary>
    ''' Array of styles
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ArrLineStyle() As enuLineStyle()
    ''' <summary>
    ''' Returns line style for a trading tool or indicator represented by nIndex.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
    ''' <summary>
    ''' Array of line widths
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ArrLineWidth() As Short()
    ''' <summary>
    ''' Returns line width for a trading tool or indicator represented by nIndex.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short

End Interface
