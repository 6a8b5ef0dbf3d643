' This interface defines the methods that provide access to the Display Settings
' 
<System.Runtime.InteropServices.GuidAttribute("E278DE50-21B4-491E-84D5-6D0C6C6F994D")> _
Public Interface INSDisplaySettings

    ' Method to retrieve the LineWidth
    '
    'modification for bug # 510 - Leaving the REAL default to zero, which implies when DisplaySettings is saved to ini file
    ' the value will be zero - and hence the reset menu
    Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short

    ' Method to retrieve the LineColor
    '
    Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer

    ' Method to retrieve the LineStyle
    '
    Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle

End Interface
