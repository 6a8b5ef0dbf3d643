''' <summary>
''' Drawing styles for price bars, numbered from 0.
''' </summary>
<System.Runtime.InteropServices.Guid("4C58D07C-0A4D-4517-909A-11FE4C43A1B6")> _
Public Enum enuChartType

    ' chart drawing options
    enuChartTypeBar = 0
    enuChartTypeCandle = 1
    enuChartTypeLine = 2
    ''' <summary>
    ''' Takes the next value implicitly, so it is 3, one past Line.
    ''' </summary>
    enuChartTypeAuto

End Enum
