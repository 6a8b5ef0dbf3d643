' A trend line as a slope and intercept, plus five integer fields for its start, break, stop and
' validity.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Runtime.InteropServices.Guid("91D77D51-2757-4BC6-8C2A-D95131B3E038")> _
Public Structure tTrendLine
	Dim fSlope As Single
	Dim fIntercept As Single
	Dim nStart As Integer
	Dim nBroken As Integer
	Dim nStop As Integer
	Dim nStopValid As Integer
	Dim nValid As Integer
End Structure
