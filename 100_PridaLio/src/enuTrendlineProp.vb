Imports System.Runtime.InteropServices

''' <summary>
''' Trend line property identifiers stored as Short, starting at 100 to stay clear of small numbers.
''' </summary>
<Guid("DD3F250A-80A2-4A78-BEBC-96D84F166694")> Public Enum enuTrendlineProp As Short
    enuLinePropStyle = 100
    ''' <summary>
    ''' Members without values count up from Style, so Width is 101 and the last, InRange, is 111.
    ''' </summary>
    enuLinePropWidth
    enuLinePropColor
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropTag
    enuLinePropAlert
    enuLinePropAlertEnabled
    enuGraphPoints
    enuInRange
End Enum
