' Signal combining methods numbered 0 to 3, where OFF is 0 and so also an unset variable's value.
Option Explicit On

<System.Runtime.InteropServices.Guid("4B3105EA-00B0-45BD-A127-909DD355F395")> _
Public Enum enuSystemSignalsMethod
    enuSystemSignalsMethodOFF = 0
    enuSystemSignalsMethodANY
    enuSystemSignalsMethodALL
    enuSystemSignalsMethodPERCENT
End Enum
