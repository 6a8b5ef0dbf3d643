' Trend line record with a Single slope and intercept, followed by five Integer markers in
' sequential layout.
Imports System.Runtime.InteropServices

<Guid("D01A927C-88BB-4A0F-9B83-BC122A632509"), StructLayout(LayoutKind.Sequential)> Public Structure tTrendLine
    Public fSlope As Single
    Public fIntercept As Single
    Public nStart As Integer
    Public nBroken As Integer
    Public nStop As Integer
    Public nStopValid As Integer
    Public nValid As Integer
End Structure
