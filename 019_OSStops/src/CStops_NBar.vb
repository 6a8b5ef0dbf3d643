' Implements a time exit that closes a trade a fixed number of bars after entry, taken from the
' single Bars parameter. CalculateExit only moves the exit earlier, never later, and it marks the
' stop active from entry. ValidParameters requires the bar count to be a non-negative whole number
' that fits in an Integer. Plot draws nothing, matching the zero display settings set up in the
' constructor.
#Region " Imports "
Imports System.Math
#End Region

' ----------------------------------------------------------------------
' N-Bar Time Stops Option
' ----------------------------------------------------------------------
Public Class CStops_NBar
	Inherits EldeLin.CStopBase

    ''' <summary>
    ''' Bars defaults to 10. No price unit is used, since the exit depends only on the bar count.
    ''' </summary>
    Public Sub New()
        MyBase.InitializeStop(False, False, enuPriceUnit.enuPriceUnitNone, False, False, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("N-Bar stop", "NB", "Exits a fixed number of bars after entry.")
        MyBase.InitializeDisplaySettings(0)
        MyBase.InitializeParameters(1, New String() {"Bars"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {10})
    End Sub

	' ----------------------------------------------------------------------
	' Summary
	' ----------------------------------------------------------------------
	Public Overrides ReadOnly Property Summary() As String
		Get
			Dim sMsg As String = String.Empty

			Try
				' The Bars value is passed to TL for the %1 placeholder; a filtered exception
				' makes the getter return Nothing.
				Return EldeLin.modLocalize.TL("N-Bar stop with an exit firing after %1 period(s).", New Object() {mafParamValue(0)})
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			End Try
		End Get
	End Property

	' ----------------------------------------------------------------------
	' Calculate Exit during Analyze() or Backtest() (REQUIRED)
	' ----------------------------------------------------------------------
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
		Dim sMsg As String = String.Empty

		Try
			' A negative Bars value leaves the exit untouched.
			If mafParamValue(0) < 0 Then Exit Sub
			' An exit that already falls within Bars of entry is kept. Example: entry 100, Bars 10
			' and current exit 105 give 10 > 5, so nothing changes.
			If mafParamValue(0) > tExitInfo.nExitBar - lEntryRec Then Exit Sub

			tExitInfo.bActive = True

			' The check above guarantees the loop reaches lEntryRec + Bars and sets the exit
			' there; e.g. entry 100, Bars 10 and current exit 120 give exit bar 110. Bars 0 exits
			' on the entry bar itself.
			For lTemp As Integer = lEntryRec To tExitInfo.nExitBar
				If lTemp >= lEntryRec + mafParamValue(0) Then
					tExitInfo.nExitBar = lEntryRec + CInt(mafParamValue(0))
					tExitInfo.nSigExit = EldeLin.enuStops.enuStopNBar
					Exit Sub
				End If
			Next
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Sub

	' ----------------------------------------------------------------------
	' Plot Stop An Exit in the Chart (REQUIRED)
	' ----------------------------------------------------------------------
	Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
		Dim sMsg As String = String.Empty
	End Sub

	' ----------------------------------------------------------------------
	' ValidParameters (REQUIRED)
	' ----------------------------------------------------------------------
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Dim sMsg As String = String.Empty

		Try
			Dim bValid As Boolean = True
			Dim nTemp As Integer

			' Check Param Values
			For nTemp = 0 To mafParamValue.Length - 1
				' OrElse short-circuits, so the Integer.MaxValue check runs before CInt, and CInt
				' never sees an out-of-range value. The last test rejects fractions: CInt rounds
				' 10.5 to 10, leaving a difference of 0.5.
				If mafParamValue(nTemp) < 0 _
				OrElse CDbl(mafParamValue(nTemp)) > Integer.MaxValue _
				OrElse Abs(mafParamValue(nTemp) - CInt(mafParamValue(nTemp))) > 0 Then
					bValid = False
				End If
			Next

			' The same generic localized message is returned whichever parameter failed. On a
			' filtered exception the function returns the default, False.
			If Not bValid Then sErrorDescription = EldeLin.modLocalize.TL("Invalid Parameter")
			Return bValid
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try
	End Function
End Class
