' Exposes money-zone, value-line, volume-at-price, confluence and VWAP indicators as
' script-language functions. Each one is a thin wrapper: it packs its arguments into a Single
' array and passes that array to PluginData with a plugin name and a Boolean, then returns
' PluginData's result unchanged. The attributes on each function register it for the language
' editor under a short key, a plugin class, a display name and a long, short or both side. Paired
' Upper/Lower functions differ only in attribute key, side and the Boolean, which is True for
' upper and False for lower. Every wrapper uses the same error path and keeps no state between
' calls.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility.modUtility
Imports OSUtility.modDateTime
Imports OSUtility.modStatistics
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic

Imports OSGraphs.modGraphicObject
Imports OSIndicators.modIndicator
Imports OSIndicators.CTechnicalFunction
Imports System.Drawing

Partial Public Module _modIndicators
	''' <summary>
	''' Money Zone upper side. It sends five values under the plugin name "Money Zone" with True:
	''' the four arguments followed by a fixed 1. nUnit is an enuMoneyZoneUnit, so it is stored as
	''' its underlying number converted to Single.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("MZ_Upper", "BrisaNex.CMoneyZone", "Plugins", "", "Money Zone", "", Editor.CProperty.enuLongsShorts.Longs)> Public Function MoneyZone_Upper(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        ' Starts empty, so the native section of the log is blank when the filter adds nothing to
        ' it.
        Dim sExtendedStackInfo As String = String.Empty
        Try
            ' The plugin tells the values apart by position, not by name, so the order Size, Unit,
            ' LookbackEOD, LookbackRT must be kept. Integer arguments become Single elements, and
            ' Single holds integers exactly only up to 16,777,216, so a lookback of 16,777,217
            ' would arrive as 16,777,216.
            MoneyZone_Upper = PluginData("Money Zone", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, 1})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			' Inside a Catch, Visual Basic fills Err from the caught exception, which supplies
			' Err.Number and Err.Description here. The exception is not rethrown, so the
			' unassigned return variable comes back as Nothing rather than an empty array, and
			' callers must test for that. Exceptions the filter rejects skip this block and reach
			' the caller.
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Lower counterpart of MoneyZone_Upper. It builds the same five-value array under the same
	''' plugin name, with False instead of True and the Shorts side in the attribute.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("MZ_Lower", "BrisaNex.CMoneyZone", "Plugins", "", "Money Zone", "", Editor.CProperty.enuLongsShorts.Shorts)> Public Function MoneyZone_Lower(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
            ' Keep this array identical to the one in MoneyZone_Upper, so that both sides are
            ' requested with the same settings.
            MoneyZone_Lower = PluginData("Money Zone", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, 1})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Sends only the four arguments, with no trailing 1, under "Developing Volume At Price" with
	''' True.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("DVAP", "BrisaNex.CDevelopingVolumeAtPrice", "Plugins", "", "Developing Volume At Price", "", Editor.CProperty.enuLongsShorts.Both)> Public Function DevelopingVolumeAtPrice(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
            ' DevelopingVolumeAtPrice2 passes exactly the same name, flag and array, so the two
            ' functions differ only in how their attributes register them.
            DevelopingVolumeAtPrice = PluginData("Developing Volume At Price", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Uses the same five-value layout as MoneyZone_Upper, sent under "Volume At Price".
	''' VolumeAtPrice2 uses the same name but inserts nBoundary before the 1, giving six values.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VAP", "BrisaNex.CVolumeAtPrice", "Plugins", "", "Volume At Price", "", Editor.CProperty.enuLongsShorts.Both)> Public Function VolumeAtPrice(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
            ' Example: VolumeAtPrice(0.25, u, 20, 5) sends {0.25, u, 20, 5, 1}, where u is the
            ' numeric value of the chosen unit.
            VolumeAtPrice = PluginData("Volume At Price", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, 1})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Registered under BrisaNexTwo, yet the plugin name passed carries no suffix. The array has
	''' four entries and no fixed trailing 1.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("DVL2", "BrisaNexTwo.CDevelopingValueLine", "Plugins", "", "Developing Value Line Indicator", "", Editor.CProperty.enuLongsShorts.Both)> Public Function DevelopingValueLine2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
            ' The plugin name here differs from the attribute's display text "Developing Value
            ' Line Indicator". PluginData receives only the string written in this call.
            DevelopingValueLine2 = PluginData("Developing Value Line", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Sends six values: the four common arguments, nBoundary as its enum number, then a fixed 1.
	''' This function has no lower twin and passes True.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VL2", "BrisaNexTwo.CValueLine", "Plugins", "", "Value Line 2", "", Editor.CProperty.enuLongsShorts.Both)> Public Function ValueLine2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As enuMoneyZoneBoundaries) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
            ' Example: size 0.5, a unit whose value is 1, lookbacks 10 and 3, and a boundary whose
            ' value is 2 give {0.5, 1, 10, 3, 2, 1}.
            ValueLine2 = PluginData("Value Line", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, 1})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Sends four values, with no boundary and no trailing 1, under "Developing Money Zone" with
	''' True. DevelopingMoneyZone_Lower2 sends the same array with False. Both attributes name the
	''' same plugin class and differ in key and side.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("DMZ_Upper2", "BrisaNexTwo.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone 2", "", Editor.CProperty.enuLongsShorts.Longs)> Public Function DevelopingMoneyZone_Upper2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
            DevelopingMoneyZone_Upper2 = PluginData("Developing Money Zone", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Lower half of the Developing Money Zone pair. Keeping its array in step with
	''' DevelopingMoneyZone_Upper2 means both sides are requested with the same settings.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("DMZ_Lower2", "BrisaNexTwo.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone 2", "", Editor.CProperty.enuLongsShorts.Shorts)> Public Function DevelopingMoneyZone_Lower2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
            DevelopingMoneyZone_Lower2 = PluginData("Developing Money Zone", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Uses the same plugin name, "Money Zone", as MoneyZone_Upper but sends six values instead of
	''' five. nBoundary sits at index 4 and the fixed 1 moves to index 5. Code that reads the
	''' five-value form would find the boundary where it expects the 1.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("MZ_Upper2", "BrisaNexTwo.CMoneyZone", "Plugins", "", "Money Zone 2", "", Editor.CProperty.enuLongsShorts.Longs)> Public Function MoneyZone_Upper2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As enuMoneyZoneBoundaries) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
            MoneyZone_Upper2 = PluginData("Money Zone", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, 1})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Builds the same six-value array as MoneyZone_Upper2 but passes False. The two functions must
	''' list their arguments in the same order.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("MZ_Lower2", "BrisaNexTwo.CMoneyZone", "Plugins", "", "Money Zone 2", "", Editor.CProperty.enuLongsShorts.Shorts)> Public Function MoneyZone_Lower2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As enuMoneyZoneBoundaries) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
            MoneyZone_Lower2 = PluginData("Money Zone", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, 1})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Makes exactly the same PluginData call as DevelopingVolumeAtPrice; only the attribute's key,
	''' class and display text differ. Changing this array therefore leaves the unnumbered version
	''' untouched.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("DVAP2", "BrisaNexTwo.CDevelopingVolumeAtPrice", "Plugins", "", "Developing Volume At Price 2", "", Editor.CProperty.enuLongsShorts.Both)> Public Function DevelopingVolumeAtPrice2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
            DevelopingVolumeAtPrice2 = PluginData("Developing Volume At Price", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Adds nBoundary at index 4, ahead of the fixed 1. The plugin therefore gets six values here,
	''' where VolumeAtPrice sends five under the same name.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VAP2", "BrisaNexTwo.CVolumeAtPrice", "Plugins", "", "Volume At Price 2", "", Editor.CProperty.enuLongsShorts.Both)> Public Function VolumeAtPrice2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As enuMoneyZoneBoundaries) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
            VolumeAtPrice2 = PluginData("Volume At Price", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, 1})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Sends ten values in the order shown by the column comment below, with no trailing constant.
	''' fConfluenceBuffer is already a Single and passes unchanged; every other argument is an
	''' Integer or an enum converted to Single.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VL_Conf_Upper", "BrisaNexThree.CValueLineConfluence", "Plugins", "", "Value Line Confluence", "", Editor.CProperty.enuLongsShorts.Longs)> Public Function ValueLine_Conf_Upper(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As enuMoneyZoneBoundaries, ByVal nATRPeriods As Integer, ByVal nConfluenceLookback As Integer, ByVal fConfluenceBuffer As Single, ByVal nMinConfluence As Integer, ByVal nLevelDuration As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
            '                                  Size  Unit     LookbackEOD LookbackRT    Boundary    ATRPeriods            ConfluenceLookback       ConfluenceBuffer       MinConfluence        LevelDuration
            ValueLine_Conf_Upper = PluginData("Value Line Confluence", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, nATRPeriods, nConfluenceLookback, fConfluenceBuffer, nMinConfluence, nLevelDuration})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Lower side of Value Line Confluence. It sends the same ten-value array as
	''' ValueLine_Conf_Upper, with False.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VL_Conf_Lower", "BrisaNexThree.CValueLineConfluence", "Plugins", "", "Value Line Confluence", "", Editor.CProperty.enuLongsShorts.Shorts)> Public Function ValueLine_Conf_Lower(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As enuMoneyZoneBoundaries, ByVal nATRPeriods As Integer, ByVal nConfluenceLookback As Integer, ByVal fConfluenceBuffer As Single, ByVal nMinConfluence As Integer, ByVal nLevelDuration As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
      
            ' The array follows the column layout commented in ValueLine_Conf_Upper, and both
            ' functions must change together.
            ValueLine_Conf_Lower = PluginData("Value Line Confluence", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, nATRPeriods, nConfluenceLookback, fConfluenceBuffer, nMinConfluence, nLevelDuration})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	''' <summary>
	''' Upper side of the volume-at-price confluence pair. Its array is laid out exactly like
	''' ValueLine_Conf_Upper's but is sent under a different plugin name.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VAP_Conf_Upper", "BrisaNexThree.CVolumeAtPriceConfluence", "Plugins", "", "Volume At Price Confluence", "", Editor.CProperty.enuLongsShorts.Longs)> Public Function VolumeAtPrice_Conf_Upper(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As enuMoneyZoneBoundaries, ByVal nATRPeriods As Integer, ByVal nConfluenceLookback As Integer, ByVal fConfluenceBuffer As Single, ByVal nMinConfluence As Integer, ByVal nLevelDuration As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
          
            '                                  Size  Unit     LookbackEOD LookbackRT    Boundary    ATRPeriods            ConfluenceLookback       ConfluenceBuffer       MinConfluence        LevelDuration
			VolumeAtPrice_Conf_Upper = PluginData("Volume at Price Confluence", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, nATRPeriods, nConfluenceLookback, fConfluenceBuffer, nMinConfluence, nLevelDuration})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function
	<Editor.COTLanguageFunctions(), Editor.CProperty("VAP_Conf_Lower", "BrisaNexThree.CVolumeAtPriceConfluence", "Plugins", "", "Volume At Price Confluence", "", Editor.CProperty.enuLongsShorts.Shorts)> Public Function VolumeAtPrice_Conf_Lower(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As enuMoneyZoneBoundaries, ByVal nATRPeriods As Integer, ByVal nConfluenceLookback As Integer, ByVal fConfluenceBuffer As Single, ByVal nMinConfluence As Integer, ByVal nLevelDuration As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
          
			' The plugin name keeps a lowercase "at", unlike the attribute's display text. Both
			' confluence calls pass this same string.
			VolumeAtPrice_Conf_Lower = PluginData("Volume at Price Confluence", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, nATRPeriods, nConfluenceLookback, fConfluenceBuffer, nMinConfluence, nLevelDuration})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
    End Try
    
End Function


	''' <summary>
	''' One-argument VWAP overload. It sends nBoundary plus a fixed 1 in the slot the two-argument
	''' overload fills from nBoundaryPeriods, so VolumeWeightedAveragePrice(b) sends the same array
	''' as VolumeWeightedAveragePrice(b, 1). Both overloads carry the attribute key "VWAP".
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VWAP", "OSProfitBands.CVWAPIndicator", "Plugins", vbNullString, "VWAP Indicator", vbNullString, Editor.CProperty.enuLongsShorts.Both)> Public Function VolumeWeightedAveragePrice(nBoundary As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
			' Return exits directly on success. On a logged failure, control falls past End Try
			' and the function yields Nothing.
			Return PluginData("VWAP", True, New Single() {nBoundary, 1})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
		End Try
	End Function
	''' <summary>
	''' These parameters have no ByVal keyword, and Visual Basic treats them as ByVal by default, so
	''' the caller's variables are never altered.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VWAP", "OSProfitBands.CVWAPIndicator", "Plugins", vbNullString, "VWAP Indicator", vbNullString, Editor.CProperty.enuLongsShorts.Both)> Public Function VolumeWeightedAveragePrice(nBoundary As Integer, nBoundaryPeriods As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
			Return PluginData("VWAP", True, New Single() {nBoundary, nBoundaryPeriods})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
		End Try
	End Function
	''' <summary>
	''' Short VWAPPivot overload. The seven values are boundary, boundary periods, method, periods,
	''' deviation factor, then two constants; this overload fixes boundary periods and deviation
	''' factor at 1. Index 5 holds 1, which sets it apart from VWAPHighPivot (3) and VWAPLowPivot
	''' (2), and index 6 is 5 in every pivot call here.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VWAPPivot", "OSProfitBands.CVWAPPivotsIndicator", "Plugins", vbNullString, "VWAP Pivots Indicator", vbNullString, Editor.CProperty.enuLongsShorts.Both)> Public Function VWAPPivot(nBoundary As Integer, nMethod As Integer, nPeriods As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
			' Example: VWAPPivot(2, 0, 14) sends {2, 1, 0, 14, 1, 1, 5}, the same array as
			' VWAPPivot(2, 1, 0, 14, 1).
			Return PluginData("VWAP Pivots", True, New Single() {nBoundary, 1, nMethod, nPeriods, 1, 1, 5})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
		End Try
	End Function
	''' <summary>
	''' Full VWAPPivot overload. fDeviationFactor is the only non-integer input and goes into index
	''' 4 unchanged.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VWAPPivot", "OSProfitBands.CVWAPPivotsIndicator", "Plugins", vbNullString, "VWAP Pivots Indicator", vbNullString, Editor.CProperty.enuLongsShorts.Both)> Public Function VWAPPivot(nBoundary As Integer, nBoundaryPeriods As Integer, nMethod As Integer, nPeriods As Integer, fDeviationFactor As Single) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
			Return PluginData("VWAP Pivots", True, New Single() {nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, 1, 5})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
		End Try
	End Function
	''' <summary>
	''' Uses the same plugin and layout as VWAPPivot, changing only index 5 from 1 to 3. Like the
	''' short VWAPPivot, this overload fixes boundary periods and deviation factor at 1.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VWAPHighPivot", "OSProfitBands.CVWAPPivotsIndicator", "Plugins", vbNullString, "VWAP Pivots Indicator", vbNullString, Editor.CProperty.enuLongsShorts.Both)> Public Function VWAPHighPivot(nBoundary As Integer, nMethod As Integer, nPeriods As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
			' Example: VWAPHighPivot(2, 0, 14) sends {2, 1, 0, 14, 1, 3, 5}.
			Return PluginData("VWAP Pivots", True, New Single() {nBoundary, 1, nMethod, nPeriods, 1, 3, 5})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
		End Try
	End Function
	''' <summary>
	''' Long VWAPHighPivot overload. Its array matches the long VWAPPivot one except at index 5,
	''' which is 3.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VWAPHighPivot", "OSProfitBands.CVWAPPivotsIndicator", "Plugins", vbNullString, "VWAP Pivots Indicator", vbNullString, Editor.CProperty.enuLongsShorts.Both)> Public Function VWAPHighPivot(nBoundary As Integer, nBoundaryPeriods As Integer, nMethod As Integer, nPeriods As Integer, fDeviationFactor As Single) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
			Return PluginData("VWAP Pivots", True, New Single() {nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, 3, 5})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
		End Try
	End Function
	''' <summary>
	''' Sets index 5 to 2. This overload always sends boundary periods and deviation factor as 1.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("VWAPLowPivot", "OSProfitBands.CVWAPPivotsIndicator", "Plugins", vbNullString, "VWAP Pivots Indicator", vbNullString, Editor.CProperty.enuLongsShorts.Both)> Public Function VWAPLowPivot(nBoundary As Integer, nMethod As Integer, nPeriods As Integer) As Single()
        Dim sExtendedStackInfo As String = String.Empty
        Try
			' Example: VWAPLowPivot(2, 0, 14) sends {2, 1, 0, 14, 1, 2, 5}.
			Return PluginData("VWAP Pivots", True, New Single() {nBoundary, 1, nMethod, nPeriods, 1, 2, 5})
		Catch e As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sExtendedStackInfo) 'Catch CPP exceptions
			' As in every wrapper here, the error is logged and swallowed, so the result is
			' Nothing.
			modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sExtendedStackInfo, False)
		End Try
	End Function

End Module
