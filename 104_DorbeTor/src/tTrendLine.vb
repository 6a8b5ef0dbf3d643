''' <summary>
''' Holds a line's slope and intercept as singles plus five integer fields, laid out sequentially
''' for interop.
''' </summary>
<System.Runtime.InteropServices.Guid("108F3A9E-591C-4F05-BEAC-4B935AB2A738"), _
 System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
Public Structure tTrendLine

    Dim fSlope As Single
    Dim fIntercept As Single
    Dim nStart As Integer
    Dim nBroken As Integer
    Dim nStop As Integer
    Dim nStopValid As Integer
    Dim nValid As Integer

End Structure
