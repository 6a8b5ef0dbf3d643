' Stores a straight line's slope and intercept as Singles, together with five Integer markers for
' its start, break, stop and validity.
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("814CD3CF-43EE-4F69-9552-835EF62BDEF9")> _
Public Structure tTrendLine
    Dim fSlope As Single
    Dim fIntercept As Single
    Dim nStart As Integer
    Dim nBroken As Integer
    Dim nStop As Integer
    Dim nStopValid As Integer
    Dim nValid As Integer
End Structure
