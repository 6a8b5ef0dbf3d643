Imports System.Runtime.InteropServices

' Used in the ComboBox of the Grid in PropertyEditor.vb
Public Enum enuPCDLinePropClass
    ''' <summary>
    ''' Zero is None; real classes run 1 to 4 in listed order.
    ''' </summary>
    enuPCDLinePropClassNone = 0
    enuPCDLinePropClassChartZone
    enuPCDLinePropClassLineStyle
    enuPCDLinePropClassLineWidth
    enuPCDLinePropClassTradeConditions
End Enum
