' Stores a slope and intercept as Singles plus five Int32 fields named for start, broken, stop and
' validity.
Option Strict On
Option Explicit On


<System.Runtime.InteropServices.Guid("8360A922-2669-4903-9F47-639B323F1281")> _
Public Structure tTrendLine
    Public fSlope As Single
    Public fIntercept As Single
    Public nStart As Int32
    Public nBroken As Int32
    Public nStop As Int32
    Public nStopValid As Int32
    Public nValid As Int32
End Structure
