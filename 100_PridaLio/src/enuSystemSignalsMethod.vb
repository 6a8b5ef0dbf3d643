Imports System.Runtime.InteropServices

''' <summary>
''' Picks how system signals are combined: off, any, all or percent.
''' </summary>
<Guid("8AD5042D-5655-4E66-9B3D-F4D28ABF26D1")> Public Enum enuSystemSignalsMethod
    enuSystemSignalsMethodOFF = 0
    enuSystemSignalsMethodANY = 1
    enuSystemSignalsMethodALL = 2
    enuSystemSignalsMethodPERCENT = 3
End Enum
