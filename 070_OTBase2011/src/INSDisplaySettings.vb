Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' Gets called from the Indicators to load certain display settings
''' </summary>
''' <remarks>
''' Originally introduced to support OHLC bars and draw stops using the did stop line style
''' </remarks>
<Guid("284EE427-5D26-42FF-A452-6FA8760E7F80")> _
Public Interface INSDisplaySettings
    ''' <summary>
    ''' Each getter takes the caller's default value along with section and item. LineColor works
    ''' with a plain Integer colour, not System.Drawing.Color.
    ''' </summary>
    Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
    Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer
    Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle
End Interface
