' Exposes a set of indicator functions to the scripting language, each marked with
' COTLanguageFunctions and a CProperty that pairs a short script name with a plugin class name and
' a long/short setting. Each function packs its parameters, in declared order, into a Single array
' and passes that array to PluginData together with a display name and a Boolean flag, then
' returns whatever PluginData returns. Several pairs call the same display name with the same
' array and differ only in that flag and their CProperty setting: LRFUpper/LRFLower,
' RhinoSummary2_Long/_Short, RhinoBands/_Trigger and RhinoSynapse/RhinoSynapseFilter. Every
' function wraps the call in the same filtered Catch, which logs the managed and native exception
' details.
Imports EldeLin
Imports EldeLin.TimeFrame
Imports EldeLin.TCPData
Imports EldeLin.BaseFunctions

Imports Editor
Imports OSEditor.modCOMEditor
Imports OSEditor.frmEditor

Imports OSUtility.BaseFunctions
Imports OSIndicators.modSharedStructs
Imports OSGraphs.modGlobalPlot
Imports OSIndicators.modGlobals
Imports System.Runtime.InteropServices


Partial Public Module _modIndicators


	'#######################################################################################
	'#######################################################################################

	<COTLanguageFunctions(), _
	CProperty("T21_ZZ", "OST21.CT21ZigZag", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	Public Function T21_ZZ(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer) As Single()
		' Declared outside the Try so that the When filter and the Catch body work with one
		' variable. Starting it as String.Empty gives the log concatenation a defined string, and
		' the same declaration opens each function below.
		Dim strNativeException As String = String.Empty

		' Only exceptions for which FilterNativeException returns True are caught here; any other
		' exception is not handled in T21_ZZ and reaches the caller.
		Try
			' Arguments are packed in parameter order, and the ATR period count is widened from
			' Integer to Single, so T21_ZZ(2.5, 14) sends {2.5, 14.0}. Not every whole number
			' above 16,777,216 can be held exactly in a Single, so very large counts reach the
			' plugin rounded.
			Return PluginData("T21_ZZ", True, _
							New Single() {fSensitivity, nATRPeriods})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			' Visual Basic fills Err.Number and Err.Description when control enters a Catch block,
			' so here they describe exError. After logging, control runs off the end of the
			' function without a Return, so the caller receives Nothing rather than an array.
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' PluginData is passed True for this Both entry, as it is for most functions marked Both; LRF
	''' and LRO are the exceptions and pass False.
	''' </summary>
	<COTLanguageFunctions(), _
	CProperty("MPAweOsc", "OSMarketPulse.CAwesomeOscillator", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	Public Function MPAweOsc(ByVal nShortPeriods As Integer, ByVal nLongPeriods As Integer) As Single()
		Dim strNativeException As String = String.Empty

		' GetExceptionPointers is read inside the When filter because a filter runs before the
		' stack unwinds, while the exception that triggered it is still the current one.
		Try
			' The name given to PluginData is the long display string, not the CProperty script
			' name. The two are separate literals, so renaming one leaves the other unchanged. The
			' short period goes before the long period.
			Return PluginData("Market Pulse Awesome Oscillator", True, _
							New Single() {nShortPeriods, nLongPeriods})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	<COTLanguageFunctions(), _
	CProperty("MPAweOscNorm", "OSMarketPulse.CAwesomeOscillatorNorm", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	Public Function MPAweOscNorm(ByVal nShortPeriods As Integer, ByVal nLongPeriods As Integer, ByVal fMultiplier As Single) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' Keeps MPAweOsc's first two slots and adds fMultiplier as a third, so this call and
			' MPAweOsc's differ only in the display name and that extra value.
			Return PluginData("Market Pulse Awesome Oscillator Normalized", True, _
							New Single() {nShortPeriods, nLongPeriods, fMultiplier})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	<COTLanguageFunctions(), _
	CProperty("Gappiness", "OSMarketPulse.CGappiness", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	Public Function Gappiness(ByVal nPeriods As Integer, ByVal fAmplifier As Single) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' Integer and Single parameters share one array. Gappiness(20, 1.5) sends {20.0, 1.5},
			' and the Single amplifier goes in without conversion.
			Return PluginData("Gappiness", True, _
							New Single() {nPeriods, fAmplifier})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	<COTLanguageFunctions(), _
	CProperty("HLR", "OSMarketPulse.CHighLowRange", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	Public Function HLR(ByVal nPeriods As Integer) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' A single period count gives a one-element array. HLR(0) still sends {0.0}, because
			' no value is checked before the call.
			Return PluginData("High Low Range", True, _
							New Single() {nPeriods})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	<COTLanguageFunctions(), _
	CProperty("MPAcc", "OSMarketPulse.CMarketPulseAcceleration", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	Public Function MPAcc(ByVal nShortPeriods As Integer, ByVal nLongPeriods As Integer, ByVal nTriggerLine As Integer) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' nTriggerLine is declared Integer, so a fractional trigger level cannot be passed; it
			' is widened like the two period counts.
			Return PluginData("Market Pulse Acceleration", True, _
							New Single() {nShortPeriods, nLongPeriods, nTriggerLine})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	<COTLanguageFunctions(), _
	CProperty("MPAccNorm", "OSMarketPulse.CMarketPulseAccelNorm", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	Public Function MPAccNorm(ByVal nShortPeriods As Integer, ByVal nLongPeriods As Integer, ByVal nTriggerLine As Integer, _
								ByVal fMultiplier As Single) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' Reuses MPAcc's three-slot layout and appends fMultiplier as the fourth slot, so
			' MPAccNorm(5, 34, 5, 1.0) sends {5.0, 34.0, 5.0, 1.0}.
			Return PluginData("Market Pulse AccelNorm", True, _
							New Single() {nShortPeriods, nLongPeriods, nTriggerLine, fMultiplier})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	'#######################################################################################
	'#######################################################################################

	<COTLanguageFunctions(), _
		CProperty("Coppock", "OSUltimateIndicatorSuiteTwo.CIndicatorCoppock", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
		Public Function Coppock(ByVal nROC1Periods As Integer, ByVal nROC2Periods As Integer, ByVal nWMAPeriods As Integer) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' Coppock(14, 11, 10) sends {14.0, 11.0, 10.0}: the two rate-of-change periods first,
			' then the WMA period.
			Return PluginData("Coppock Curve", True, _
							  New Single() {nROC1Periods, nROC2Periods, nWMAPeriods})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	<COTLanguageFunctions(), _
	CProperty("Derivative", "OSUltimateIndicatorSuiteTwo.CIndicatorDerivative", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	Public Function Derivative(ByVal nRSIPeriods As Integer, ByVal nEMA1Periods As Integer, ByVal nEMA2Periods As Integer, ByVal nSMAPeriods As Integer) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' Four Integer periods fill four slots in the order RSI, first EMA, second EMA, SMA.
			' Nothing here tells the slots apart, so swapping arguments in a call swaps the values
			' the plugin receives.
			Return PluginData("Derivative", True, _
							  New Single() {nRSIPeriods, nEMA1Periods, nEMA2Periods, nSMAPeriods})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	''' <summary>
	''' LRFUpper and LRFLower register against the same plugin class, one as Longs and one as
	''' Shorts. The Boolean given to PluginData is the only difference between their calls.
	''' </summary>
	<COTLanguageFunctions(), _
	CProperty("LRF_Upper", "OSUltimateIndicatorSuiteTwo.CIndicatorLinearRegressionForecast", "Plugins", , , , CProperty.enuLongsShorts.Longs)> _
	Public Function LRFUpper(ByVal nSMAPeriods As Integer, ByVal nRegressionPeriods As Integer, ByVal nForecastPeriods As Integer, ByVal fStDevMultiplier As Single) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' True goes with the Longs registration, and the four-value array is the same one
			' LRFLower builds.
			Return PluginData("Linear Regression Forecast", True, _
							  New Single() {nSMAPeriods, nRegressionPeriods, nForecastPeriods, fStDevMultiplier})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	<COTLanguageFunctions(), _
	CProperty("LRF_Lower", "OSUltimateIndicatorSuiteTwo.CIndicatorLinearRegressionForecast", "Plugins", , , , CProperty.enuLongsShorts.Shorts)> _
	Public Function LRFLower(ByVal nSMAPeriods As Integer, ByVal nRegressionPeriods As Integer, ByVal nForecastPeriods As Integer, ByVal fStDevMultiplier As Single) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' Same as LRFUpper's call except that the flag is False, which goes with the Shorts
			' registration of the same class.
			Return PluginData("Linear Regression Forecast", False, _
							  New Single() {nSMAPeriods, nRegressionPeriods, nForecastPeriods, fStDevMultiplier})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	<COTLanguageFunctions(), _
	CProperty("LRF", "OSUltimateIndicatorSuiteTwo.CIndicatorLinearRegressionForecast", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	Public Function LRF(ByVal nSMAPeriods As Integer, ByVal nRegressionPeriods As Integer, ByVal nForecastPeriods As Integer) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' LRF has no multiplier parameter, so 0.0F fills the fourth slot and keeps the
			' four-value layout of LRFUpper and LRFLower; LRF(9, 20, 5) sends {9.0, 20.0, 5.0,
			' 0.0}. Unlike most Both entries, it passes False.
			Return PluginData("Linear Regression Forecast", False, _
							  New Single() {nSMAPeriods, nRegressionPeriods, nForecastPeriods, 0.0F})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	<COTLanguageFunctions(), _
	CProperty("LRO", "OSUltimateIndicatorSuiteTwo.CIndicatorLinearRegressionOscillator", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	Public Function LRO(ByVal nSMAPeriods As Integer, ByVal nRegressionPeriods As Integer) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' Sends only two values and passes False, like LRF, so both linear regression entries
			' marked Both use the False flag.
			Return PluginData("Linear Regression Oscillator", False, _
							  New Single() {nSMAPeriods, nRegressionPeriods})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	'#######################################################################################
	'#######################################################################################
	<COTLanguageFunctions(), _
	   CProperty("RhinoFP", "OSRhinoSuite.CRhinoFirstPrint", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	 Public Function RhinoFP(ByVal fPriceChange As Single) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' A fixed -1.0F follows the caller's price change, so the array always has two slots;
			' RhinoFP(0.5) sends {0.5, -1.0}.
			Return PluginData("Rhino First Print", True, _
							New Single() {fPriceChange, -1.0F})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	'#######################################################################################
	'#######################################################################################
	<COTLanguageFunctions(), _
	   CProperty("RhinoHarmonic", "OSRhinoSuite.CRhinoHarmonic", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	 Public Function RhinoHarmonic(ByVal nEODBOundary As Integer) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' Same shape as RhinoFP: the Integer boundary is widened and -1.0F is appended, so
			' RhinoHarmonic(3) sends {3.0, -1.0}.
			Return PluginData("Rhino Harmonic", True, _
							New Single() {nEODBOundary, -1.0F})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	'#######################################################################################
	'#######################################################################################
	<COTLanguageFunctions(), _
	   CProperty("RhinoSScore", "OSRhinoSuite.CRhinoSummary", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	 Public Function RhinoSScore() As Single()
		Dim strNativeException As String = String.Empty

		Try
			' With no parameters, a zero-length array is passed rather than Nothing; the Rhino
			' Summary 2 pair below does the same.
			Return PluginData("Rhino Summary", True, _
							New Single() {})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	'#######################################################################################
	'#######################################################################################
	<COTLanguageFunctions(), _
		   CProperty("RhinoHullMA", "OSRhinoSuite.CRhinoHMA", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
		 Public Function RhinoHullMA(ByVal nPeriod As Integer) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' A one-element array holding the period, so RhinoHullMA(16) sends {16.0}.
			Return PluginData("Rhino HullMA", True, _
							New Single() {nPeriod})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	'#######################################################################################
	'#######################################################################################
	<COTLanguageFunctions(), _
	   CProperty("RhinoFP2", "OSRhinoSuiteTwo.CRhinoFirstPrint2", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	 Public Function RhinoFP2() As Single()
		Dim strNativeException As String = String.Empty

		Try
			' Takes no arguments but still sends one slot, the same fixed -1.0F that RhinoFP and
			' RhinoHarmonic append.
			Return PluginData("Rhino First Print 2", True, _
							New Single() {-1.0F})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	'#######################################################################################
	'#######################################################################################
	<COTLanguageFunctions(), _
	   CProperty("RhinoSummary2_Long", "OSRhinoSuiteTwo.CRhinoSummary2", "Plugins", , , , CProperty.enuLongsShorts.Longs)> _
	 Public Function RhinoSummary2_Long() As Single()
		Dim strNativeException As String = String.Empty

		Try
			' Long side of the Rhino Summary 2 pair: an empty array with the flag True.
			Return PluginData("Rhino Summary 2", True, _
							New Single() {})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	<COTLanguageFunctions(), _
	   CProperty("RhinoSummary2_Short", "OSRhinoSuiteTwo.CRhinoSummary2", "Plugins", , , , CProperty.enuLongsShorts.Shorts)> _
	 Public Function RhinoSummary2_Short() As Single()
		Dim strNativeException As String = String.Empty

		Try
			' Short side of the pair: the same display name and empty array, with the flag False.
			Return PluginData("Rhino Summary 2", False, _
							New Single() {})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	'#######################################################################################
	'#######################################################################################
	<COTLanguageFunctions(), _
	   CProperty("RhinoBands", "OSRhinoSuiteTwo.CRhinoBands", "Plugins", , , , CProperty.enuLongsShorts.Longs)> _
	 Public Function RhinoBands(ByVal nSlowPeriod As Integer, ByVal nFastPeriod As Integer) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' The slow period goes before the fast one, and RhinoBands_Trigger uses the same
			' order, so both functions send identical arrays.
			Return PluginData("Rhino Bands", True, _
							New Single() {nSlowPeriod, nFastPeriod})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	<COTLanguageFunctions(), _
	CProperty("RhinoBands_Trigger", "OSRhinoSuiteTwo.CRhinoBands", "Plugins", , , , CProperty.enuLongsShorts.Shorts)> _
	Public Function RhinoBands_Trigger(ByVal nSlowPeriod As Integer, ByVal nFastPeriod As Integer) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' This call differs from RhinoBands only in the False flag; the CProperty above marks
			' it Shorts.
			Return PluginData("Rhino Bands", False, _
							New Single() {nSlowPeriod, nFastPeriod})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	'#######################################################################################
	'#######################################################################################
	<COTLanguageFunctions(), _
	   CProperty("RhinoSynapse", "OSRhinoSuiteTwo.CRhinoSynapse", "Plugins", , , , CProperty.enuLongsShorts.Longs)> _
	 Public Function RhinoSynapse(ByVal nPeriod As Integer, ByVal nPredict As Integer, ByVal fBandwidth As Single) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' RhinoSynapse(20, 5, 0.8) sends {20.0, 5.0, 0.8}; the Integer prediction count and
			' the Single bandwidth share one array.
			Return PluginData("Rhino Synapse", True, _
							New Single() {nPeriod, nPredict, fBandwidth})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	<COTLanguageFunctions(), _
	   CProperty("RhinoSynapseFilter", "OSRhinoSuiteTwo.CRhinoSynapse", "Plugins", , , , CProperty.enuLongsShorts.Shorts)> _
	 Public Function RhinoSynapseFilter(ByVal nPeriod As Integer, ByVal nPredict As Integer, ByVal fBandwidth As Single) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' Builds the same array as RhinoSynapse but passes False, which goes with its Shorts
			' registration.
			Return PluginData("Rhino Synapse", False, _
							New Single() {nPeriod, nPredict, fBandwidth})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	'#######################################################################################
	'#######################################################################################
	<COTLanguageFunctions(), _
	   CProperty("RhinoRelVolume", "OSRhinoSuiteTwo.CRhinoRelativeVolume", "Plugins", , , , CProperty.enuLongsShorts.Both)> _
	 Public Function RhinoRelVolume(ByVal nPeriod As Integer) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' One period slot and the flag True, the same shape as RhinoHullMA.
			Return PluginData("Rhino RelVolume", True, _
							New Single() {nPeriod})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, strNativeException)
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function

	'#######################################################################################
	'#######################################################################################
	<COTLanguageFunctions(), _
	   CProperty("AlligatorJaw", "OSGatorTrader.CAlligator", "Plugins", "13,8", , , CProperty.enuLongsShorts.Both)> _
	 Public Function AlligatorJaw(ByVal nPeriod As Integer, ByVal nShift As Integer) As Single()
		Dim strNativeException As String = String.Empty

		Try
			' The period and shift pair is repeated three times, giving six slots, so
			' AlligatorJaw(13, 8) sends {13.0, 8.0, 13.0, 8.0, 13.0, 8.0}. Changing either
			' parameter changes all three pairs together.
			Return PluginData("Alligator", True, _
								New Single() {nPeriod, nShift, _
												nPeriod, nShift, _
												nPeriod, nShift})
		Catch exError As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, strNativeException)
			' As in the functions above, a caught native exception is logged and this function
			' then returns Nothing.
			Call modOTError.LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeException, False)
		End Try
	End Function


End Module
