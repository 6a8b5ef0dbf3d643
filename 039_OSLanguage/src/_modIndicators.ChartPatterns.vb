' Exposes system and chart-pattern signals to the scripting language as functions that each return
' a Single array. Every function packs its arguments, in declaration order, into a new Single
' array and returns the result of SystemAsIndicatorData for that array and a system code string,
' without changing it. The SystemAsIndicator overloads take the code from the caller and forward
' zero to seven values, while each Pattern function fixes its own code literal and its own
' parameter layout. All of them share one error path: an exception filter receives the native
' exception pointers, and when it accepts the exception the handler logs it and the function
' returns Nothing instead of an array.
Imports OSIndi

Partial Public Module _modIndicators


	''' <summary>
	''' The attribute registers this function under a short code and a class-name string. All eight
	''' SystemAsIndicator overloads carry identical attribute values, so they differ only in how
	''' many Single parameters they take. Overload resolution picks the one whose parameter count
	''' matches the call.
	''' </summary>
	<Editor.CProperty("SYSIND", "OSIndi.CSystemIndicator", "Indicator", "", "System As Indicator", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function SystemAsIndicator(ByVal sSystem As String, ByVal fParam1 As Single, ByVal fParam2 As Single, ByVal fParam3 As Single, ByVal fParam4 As Single, ByVal fParam5 As Single, ByVal fParam6 As Single, ByVal fParam7 As Single) As Single()

		' OL_Pointers starts empty and is handed to the exception filter. Whatever text it holds
		' when the Catch body runs is appended to the logged stack trace under a native-exception
		' heading, so an untouched value still leaves the heading in the log.
		Dim OL_Pointers As String = String.Empty

		' The When clause runs before the stack unwinds, while Marshal.GetExceptionPointers still
		' describes the exception in flight. If the filter returns False, nothing is caught here,
		' no log entry is written by this function, and the exception propagates to the caller
		' unchanged.
		Try
			' Values travel by position only: the callee sees fParam1 at index 0 through fParam7
			' at index 6. Swapping two arguments at a call site silently changes which setting
			' each value feeds, since every entry has the same type.
			Return SystemAsIndicatorData(sSystem, New Single() {fParam1, fParam2, fParam3, fParam4, fParam5, fParam6, fParam7})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			' Inside a Catch block Visual Basic fills the Err object from the caught exception, so
			' Err.Number and Err.Description describe ex here and need no separate lookup.
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		' Reached only after a failure that the filter accepted and that was logged. The caller
		' then gets Nothing, not an empty array, and must test for it before reading Length or any
		' element.
		Return Nothing

	End Function

	''' <summary>
	''' Six-value form of the overload set; the array handed on has exactly six elements, one per
	''' parameter, in the order they are declared.
	''' </summary>
	<Editor.CProperty("SYSIND", "OSIndi.CSystemIndicator", "Indicator", "", "System As Indicator", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function SystemAsIndicator(ByVal sSystem As String, ByVal fParam1 As Single, ByVal fParam2 As Single, ByVal fParam3 As Single, ByVal fParam4 As Single, ByVal fParam5 As Single, ByVal fParam6 As Single) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			Return SystemAsIndicatorData(sSystem, New Single() {fParam1, fParam2, fParam3, fParam4, fParam5, fParam6})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	''' <summary>
	''' Five-value form; apart from the parameter count, its body and error handling match the other
	''' overloads.
	''' </summary>
	<Editor.CProperty("SYSIND", "OSIndi.CSystemIndicator", "Indicator", "", "System As Indicator", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function SystemAsIndicator(ByVal sSystem As String, ByVal fParam1 As Single, ByVal fParam2 As Single, ByVal fParam3 As Single, ByVal fParam4 As Single, ByVal fParam5 As Single) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			Return SystemAsIndicatorData(sSystem, New Single() {fParam1, fParam2, fParam3, fParam4, fParam5})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	''' <summary>
	''' Four-value form, forwarding fParam1 through fParam4 at indices 0 to 3.
	''' </summary>
	<Editor.CProperty("SYSIND", "OSIndi.CSystemIndicator", "Indicator", "", "System As Indicator", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function SystemAsIndicator(ByVal sSystem As String, ByVal fParam1 As Single, ByVal fParam2 As Single, ByVal fParam3 As Single, ByVal fParam4 As Single) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			Return SystemAsIndicatorData(sSystem, New Single() {fParam1, fParam2, fParam3, fParam4})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	''' <summary>
	''' Three-value form, forwarding fParam1 through fParam3 at indices 0 to 2.
	''' </summary>
	<Editor.CProperty("SYSIND", "OSIndi.CSystemIndicator", "Indicator", "", "System As Indicator", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function SystemAsIndicator(ByVal sSystem As String, ByVal fParam1 As Single, ByVal fParam2 As Single, ByVal fParam3 As Single) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			Return SystemAsIndicatorData(sSystem, New Single() {fParam1, fParam2, fParam3})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	''' <summary>
	''' Two-value form, forwarding fParam1 at index 0 and fParam2 at index 1.
	''' </summary>
	<Editor.CProperty("SYSIND", "OSIndi.CSystemIndicator", "Indicator", "", "System As Indicator", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function SystemAsIndicator(ByVal sSystem As String, ByVal fParam1 As Single, ByVal fParam2 As Single) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			Return SystemAsIndicatorData(sSystem, New Single() {fParam1, fParam2})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	''' <summary>
	''' One-value form; the forwarded array holds only fParam1.
	''' </summary>
	<Editor.CProperty("SYSIND", "OSIndi.CSystemIndicator", "Indicator", "", "System As Indicator", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function SystemAsIndicator(ByVal sSystem As String, ByVal fParam1 As Single) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			Return SystemAsIndicatorData(sSystem, New Single() {fParam1})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	''' <summary>
	''' Form with no parameters, for systems called by code alone.
	''' </summary>
	<Editor.CProperty("SYSIND", "OSIndi.CSystemIndicator", "Indicator", "", "System As Indicator", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function SystemAsIndicator(ByVal sSystem As String) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' New Single() {} has Length 0 but is not Nothing, so a zero-parameter call still
			' passes a real array that can be indexed by length checks.
			Return SystemAsIndicatorData(sSystem, New Single() {})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	''' <summary>
	''' Uses a fixed system code instead of a caller-supplied one. nType and nStrength are Integer
	''' and are widened to Single in the array; Single holds every integer exactly only up to
	''' 16,777,216, so 16,777,217 would arrive as 16,777,216.
	''' </summary>
	<Editor.CProperty("PATCAN", "OSPatternSystemsSeven.CSystemPATCAN7", "Patterns", "", "Candle Patterns", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternCandle(ByVal nType As Integer, ByVal nStrength As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' The literal passed here is separate text from the first attribute argument, PATCAN;
			' editing one does not change the other.
			Return SystemAsIndicatorData("PAT7-CAN", New Single() {nType, nStrength})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATCH", "OSPatternSystemsSeven.CSystemPATCUP7", "Patterns", "", "Cup and Handle Pattern", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternCupAndHandle( _
			ByVal fMaxWidth As Single, _
			ByVal nMinLength As Integer, _
			ByVal nMaxLength As Integer, _
			ByVal fMinHandleSize As Single, _
			ByVal fMaxHandleSize As Single, _
			ByVal nConfirmBars As Integer, _
			ByVal nStrength As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Seven values in order, fMaxWidth at index 0 through nStrength at index 6. Integer
			' lengths and counts share one Single array with Single sizes, so the receiver can
			' only tell them apart by position.
			Return SystemAsIndicatorData("PAT7-CH", New Single() {fMaxWidth, nMinLength, nMaxLength, fMinHandleSize, fMaxHandleSize, nConfirmBars, nStrength})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			' Unlike every other function in this module, this call passes True as the final
			' LogError argument.
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, True)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATCHN", "OSPatternSystemsSeven.CSystemPATCHN7", "Patterns", "", "Channel Pattern", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternChannel( _
			ByVal fMaxWidth As Single, _
			ByVal nMinLength As Integer, _
			ByVal nMaxLength As Integer, _
			ByVal nConfirmBars As Integer, _
			ByVal nStrength As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Same five-value layout as PatternRange, fMaxWidth, nMinLength, nMaxLength,
			' nConfirmBars, nStrength; only the code literal differs.
			Return SystemAsIndicatorData("PAT7-CHN", New Single() {fMaxWidth, nMinLength, nMaxLength, nConfirmBars, nStrength})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATCNS", "OSPatternSystemsSeven.CSystemPATCON7", "Patterns", "", "Consolidation Pattern", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternConsolidation( _
			ByVal nType As Integer, _
			ByVal nMode As Integer, _
			ByVal fMinWidth As Single, _
			ByVal fMaxWidth As Single, _
			ByVal nMinLength As Integer, _
			ByVal nMaxLength As Integer, _
			ByVal fAnchorDistance As Single, _
			ByVal fMinAspectRatio As Single, _
			ByVal fMaxAspectRatio As Single, _
			ByVal nConfirmBars As Integer, _
			ByVal nStrength As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Eleven values. nType and nMode lead the array, so the width bounds start at index 2,
			' the length bounds sit at 4 and 5, fAnchorDistance at 6, the aspect-ratio bounds at 7
			' and 8, and nStrength is last at index 10.
			Return SystemAsIndicatorData("PAT7-CNS", New Single() {nType, nMode, fMinWidth, fMaxWidth, nMinLength, nMaxLength, fAnchorDistance, fMinAspectRatio, fMaxAspectRatio, nConfirmBars, nStrength})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATDBM", "OSPatternSystemsSeven.CSystemPATDM7", "Patterns", "", "Double Top and Bottom Pattern", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternDoubleTopAndBottom( _
			ByVal nPivotTerm As Integer, _
			ByVal fShapeSensitivity As Single, _
			ByVal fCenterSymmetry As Single, _
			ByVal fAnchor As Single, _
			ByVal fPivotWidth As Single, _
			ByVal nATRPeriods As Integer, _
			ByVal fCrossCenter As Single, _
			ByVal nConfirmBars As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Has no strength parameter; nConfirmBars closes the array at index 7. The layout
			' matches PatternTripleTopAndBottom position by position, with fCrossCenter at index 6
			' where that function places fCrossPeakr.
			Return SystemAsIndicatorData("PAT7-DBM", New Single() {nPivotTerm, fShapeSensitivity, fCenterSymmetry, fAnchor, fPivotWidth, nATRPeriods, fCrossCenter, nConfirmBars})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATFIB", "OSPatternSystemsSeven.CSystemPATFIB7", "Patterns", "", "Fibonacci Retracement Pattern", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternFibonacciRetracement( _
			ByVal nType As Integer, _
			ByVal nMinLength As Integer, _
			ByVal nMaxLength As Integer, _
			ByVal fShortTermMaxWidth As Single, _
			ByVal fMediumTermMaxWidth As Single, _
			ByVal fLongTermMaxWidth As Single, _
			ByVal nConfirmBars As Integer, _
			ByVal nStrength As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Eight values: nType at index 0, the length bounds at 1 and 2, the short, medium and
			' long term maximum widths at 3 to 5, then nConfirmBars and nStrength.
			Return SystemAsIndicatorData("PAT7-FIB", New Single() {nType, nMinLength, nMaxLength, fShortTermMaxWidth, fMediumTermMaxWidth, fLongTermMaxWidth, nConfirmBars, nStrength})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATGAP", "OSPatternSystemsSeven.CSystemPATGAP7", "Patterns", "", "Gap Pattern", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternGap( _
			ByVal nType As Integer, _
			ByVal nMACDPeriod1 As Integer, _
			ByVal nMACDPeriod2 As Integer, _
			ByVal nMACDPeriod3 As Integer, _
			ByVal nBreakAwayBars As Integer, _
			ByVal nMeasuredBars As Integer, _
			ByVal nExhaustionBars As Integer, _
			ByVal nConfirmBars As Integer, _
			ByVal fMinGapSizeFactor As Single, _
			ByVal fMaxGapSizeFactor As Single, _
			ByVal nGapMAPeriod As Integer, _
			ByVal fMinRelativeGapSize As Single, _
			ByVal fMaxRelativeGapSize As Single, _
			ByVal nStrength As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Fourteen values, the longest array here after PatternTrendLine. The three MACD
			' periods fill indices 1 to 3, the bar counts 4 to 7, the gap-size factors 8 and 9,
			' the Integer nGapMAPeriod sits at 10 between Single bounds, and nStrength is at 13.
			Return SystemAsIndicatorData("PAT7-GAP", New Single() {nType, nMACDPeriod1, nMACDPeriod2, nMACDPeriod3, nBreakAwayBars, nMeasuredBars, nExhaustionBars, nConfirmBars, fMinGapSizeFactor, fMaxGapSizeFactor, nGapMAPeriod, fMinRelativeGapSize, fMaxRelativeGapSize, nStrength})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATHNS", "OSPatternSystemsSeven.CSystemPATHNS7", "Patterns", "", "Head and Shoulders Pattern", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternHeadAndShoulders( _
			ByVal nPivotTerm As Integer, _
			ByVal fShapeSensitivity As Single, _
			ByVal fMaxSlope As Single, _
			ByVal fAnchor As Single, _
			ByVal fPivotWidth As Single, _
			ByVal nATRPeriods As Integer, _
			ByVal nTrendline As Integer, _
			ByVal nConfirmBars As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Shares the double-top layout except that index 2 carries fMaxSlope and index 6
			' carries the Integer nTrendline; like that function it has no strength value.
			Return SystemAsIndicatorData("PAT7-HNS", New Single() {nPivotTerm, fShapeSensitivity, fMaxSlope, fAnchor, fPivotWidth, nATRPeriods, nTrendline, nConfirmBars})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATRNG", "OSPatternSystemsSeven.CSystemPATRNG7", "Patterns", "", "Range Pattern", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternRange( _
			ByVal fMaxWidth As Single, _
			ByVal nMinLength As Integer, _
			ByVal nMaxLength As Integer, _
			ByVal nConfirmBars As Integer, _
			ByVal nStrength As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Five values in the same order as PatternChannel, sent under its own code literal.
			Return SystemAsIndicatorData("PAT7-RNG", New Single() {fMaxWidth, nMinLength, nMaxLength, nConfirmBars, nStrength})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATSAU", "OSPatternSystemsSeven.CSystemPATSAU7", "Patterns", "", "Saucer Pattern", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternSaucer( _
			ByVal fMaxWidth As Single, _
			ByVal nMinLength As Integer, _
			ByVal nMaxLength As Integer, _
			ByVal fAnchorDistance As Single, _
			ByVal nConfirmBars As Integer, _
			ByVal nStrength As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Same six-value layout as PatternScallop, with fAnchorDistance at index 3; only the
			' code literal differs.
			Return SystemAsIndicatorData("PAT7-SAU", New Single() {fMaxWidth, nMinLength, nMaxLength, fAnchorDistance, nConfirmBars, nStrength})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATSCL", "OSPatternSystemsSeven.CSystemPATSCL7", "Patterns", "", "Scallop Pattern", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternScallop( _
			ByVal fMaxWidth As Single, _
			ByVal nMinLength As Integer, _
			ByVal nMaxLength As Integer, _
			ByVal fAnchorDistance As Single, _
			ByVal nConfirmBars As Integer, _
			ByVal nStrength As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Six values; fMaxWidth leads and nStrength closes the array at index 5.
			Return SystemAsIndicatorData("PAT7-SCL", New Single() {fMaxWidth, nMinLength, nMaxLength, fAnchorDistance, nConfirmBars, nStrength})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATSR", "OSPatternSystemsSeven.CSystemPATSAR7", "Patterns", "", "Support and Resistance Pattern", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternSupportAndResistance( _
			ByVal nPivotPeriods As Integer, _
			ByVal nBreakType As Integer, _
			ByVal fCorrelationCoefficient As Single, _
			ByVal nMinLen As Integer, _
			ByVal nMaxLen As Integer, _
			ByVal nHighLowNPeriods As Integer, _
			ByVal bAllowOnePivotBreaks As Boolean, _
			ByVal bDrawATRBand As Boolean, _
			ByVal fATRMultiplier As Single, _
			ByVal nConfirmBars As Integer, _
			ByVal nStrength As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Booleans are mapped explicitly to 1 and 0. A plain Visual Basic conversion of True
			' to Single gives -1, so with bAllowOnePivotBreaks True index 6 holds 1, not -1;
			' bDrawATRBand lands at index 7 by the same rule.
			Return SystemAsIndicatorData("PAT7-SR", New Single() {nPivotPeriods, nBreakType, fCorrelationCoefficient, nMinLen, nMaxLen, nHighLowNPeriods, If(bAllowOnePivotBreaks, 1, 0), If(bDrawATRBand, 1, 0), fATRMultiplier, nConfirmBars, nStrength})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATTLN", "OSPatternSystemsSeven.CSystemPATTDL7", "Patterns", "", "Trend Line Patterns", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternTrendLine(ByVal nPivotPeriods As Integer, _
			ByVal nBreakType As Integer, _
			ByVal nMinPivots As Integer, _
			ByVal nMinLen As Integer, _
			ByVal nMaxLen As Integer, _
			ByVal fMinDist As Single, _
			ByVal fMaxDist As Single, _
			ByVal fMinSlope As Single, _
			ByVal fMaxSlope As Single, _
			ByVal bDisplay As Boolean, _
			ByVal fATRMultiplier As Single, _
			ByVal fDistLimit As Single, _
			ByVal fCorrCoef As Single, _
			ByVal nConfirmBars As Integer, _
			ByVal nStrength As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Fifteen values, the longest array in the module. bDisplay becomes 1 or 0 at index 9
			' by the same explicit mapping used for the support and resistance flags, and
			' nStrength is last at index 14.
			Return SystemAsIndicatorData("PAT7-TLN", New Single() {nPivotPeriods, nBreakType, nMinPivots, nMinLen, nMaxLen, fMinDist, fMaxDist, fMinSlope, fMaxSlope, If(bDisplay, 1, 0), fATRMultiplier, fDistLimit, fCorrCoef, nConfirmBars, nStrength})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		Return Nothing

	End Function

	<Editor.CProperty("PATTBM", "OSPatternSystemsSeven.CSystemPATTBM7", "Patterns", "", "Triple Top and Bottom Pattern", "", Editor.CProperty.enuLongsShorts.NONE)> <Editor.COTLanguageFunctions()> _
	Public Function PatternTripleTopAndBottom( _
			ByVal nPivotTerm As Integer, _
			ByVal fShapeSensitivity As Single, _
			ByVal fCenterSymmetry As Single, _
			ByVal fAnchor As Single, _
			ByVal fPivotWidth As Single, _
			ByVal nATRPeriods As Integer, _
			ByVal fCrossPeakr As Single, _
			ByVal nConfirmBars As Integer) As Single()

		Dim OL_Pointers As String = String.Empty

		Try
			' Eight values with no strength entry; fCrossPeakr takes index 6, the slot that
			' PatternDoubleTopAndBottom gives to fCrossCenter.
			Return SystemAsIndicatorData("PAT7-TBM", New Single() {nPivotTerm, fShapeSensitivity, fCenterSymmetry, fAnchor, fPivotWidth, nATRPeriods, fCrossPeakr, nConfirmBars})
		Catch ex As Exception When (EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), OL_Pointers))
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OL_Pointers, False)
		End Try
		' As in every function here, Nothing reaches the caller only when the filter accepted and
		' logged an exception.
		Return Nothing

	End Function

End Module
