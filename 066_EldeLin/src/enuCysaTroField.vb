' Field states with implicit values 0 to 4; enuNotSet, at 0, is the default.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("BC51A81F-2C6F-49AA-A0D5-1746F803BC12")> Public Enum enuCysaTroField
    enuNotSet
    enuInScan
    enuOutOfScan
    enuHalted
    enuOutOfScanSystemTime
End Enum
