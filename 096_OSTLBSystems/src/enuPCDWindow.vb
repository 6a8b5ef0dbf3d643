''' <summary>
''' The plot windows of a system, as CSystemTSFTR names the first one when it sets its scale
''' (PlotFullScaleCustom takes the value as its tick count).
''' </summary>
Public Enum enuPCDWindow
    Window1 = 1
End Enum
