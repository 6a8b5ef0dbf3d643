Imports System.Runtime.InteropServices

' needs to be logical object not just a letter
<Guid("40213A01-E50C-4540-90FC-D138132FF507")> Public Enum enuSystemSignalsMethod
    ''' <summary>
    ''' Implicit values: OFF 0, ANY 1, ALL 2, PERCENT 3.
    ''' </summary>
    enuSystemSignalsMethodOFF
    enuSystemSignalsMethodANY
    enuSystemSignalsMethodALL
    enuSystemSignalsMethodPERCENT
End Enum
