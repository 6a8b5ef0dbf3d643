#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("FED940F3-1F4C-4D10-A65E-42D394B7065F")> _
Public Enum enuChartType
    ''' <summary>
    ''' Bar is 0, the default value of a new field of this type.
    ''' </summary>
    enuChartTypeBar
    enuChartTypeCandle
    enuChartTypeLine
    enuChartTypeAuto        ' Decided by profile datafeed and symbol type
End Enum
