' Looks up line width, color and style by section and item, with each call passing a default of
' the result's type.
Option Explicit On 
Option Strict On

Imports System
Imports System.Runtime.InteropServices

<Guid("4A5D7943-5970-49B3-94A8-DA14E9D0780A")> Public Interface INSDisplaySettings
    Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
    Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer
    Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle
End Interface
