' Trend line record: Single slope and intercept, then five Integer fields, in sequential layout so
' unmanaged code sees the same order.
Option Explicit On

Imports System.Runtime.InteropServices

<System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential)> _
<System.Runtime.InteropServices.Guid("AC8B65F3-49C0-42D5-90C1-4F6704B10431")> _
Public Structure tTrendLine

        Public fSlope As Single
        Public fIntercept As Single
        Public nStart As Integer
        Public nBroken As Integer
        Public nStop As Integer
        Public nStopValid As Integer
        Public nValid As Integer

End Structure
