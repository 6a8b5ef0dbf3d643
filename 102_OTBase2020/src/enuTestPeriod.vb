' Byte-sized test period marker: not set 0, back test 1, forward test 2, or none 3.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("6412F384-CC7A-4C2C-9572-D68ACE825A08")>
Public Enum enuTestPeriod As Byte
    enuNotSet
    enuBackTest
    enuForwardTest
    enuNone
End Enum
