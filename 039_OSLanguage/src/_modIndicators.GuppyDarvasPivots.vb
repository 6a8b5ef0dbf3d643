' Exposes script-callable indicator functions, each a thin wrapper that forwards its arguments to
' PluginData under a fixed plugin name, or to IndicatorData under a fixed class name for the floor
' pivots, and returns the resulting Single array as is. Several functions share one plugin name
' and differ only in the Boolean they pass, a trailing constant or a CProperty value. Every
' function has the same error shape: an exception is handled only when FilterNativeException
' accepts it in the Catch filter, and then it is logged with managed and native stack text and the
' function returns Nothing, because fData is never assigned. Exceptions the filter rejects are not
' handled here and reach the caller.
Imports System
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

Imports ELDELIN
Imports OSINDI
Imports OSUTILITY
Imports Editor

Partial Public Module _modIndicators

    ''' <summary>
    ''' Passes the four ROC periods and then the two SMA periods to PluginData by position, so
    ''' reordering these parameters or the call arguments changes which value the plugin reads as
    ''' which period.
    ''' </summary>
    <CProperty("KST", "OSWelvovex.CIndKnowSureThing", "Plugins")> _
    <COTLanguageFunctions()> Public Function KnowSureThing(ByVal nROCPeriod1 As Integer, ByVal nROCPeriod2 As Integer, ByVal nROCPeriod3 As Integer, ByVal nROCPeriod4 As Integer, _
                                                           ByVal nSMAPeriod1 As Integer, ByVal nSMAPeriod2 As Integer) As Single()

        ' Stays Nothing unless PluginData returns, so a handled exception makes the function
        ' return Nothing rather than an empty array; callers that index the result must allow for
        ' that.
        Dim fData() As Single
        ' Starts empty and is handed to FilterNativeException inside the Catch filter; whatever it
        ' holds when LogError runs is appended under the native stack heading.
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("Know Sure Thing", True, nROCPeriod1, nROCPeriod2, nROCPeriod3, nROCPeriod4, nSMAPeriod1, nSMAPeriod2)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            ' The When filter runs before the stack unwinds, where Marshal.GetExceptionPointers
            ' still refers to the current exception; if the filter returns False this block is
            ' skipped. VB fills the Err object from the caught exception on entering the Catch
            ' block, so Err.Number and Err.Description describe ex.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        ' Returns the same array reference PluginData produced, with no length or Nothing check in
        ' between.
        Return fData

    End Function

    ''' <summary>
    ''' Takes KnowSureThing's six periods in the same order and appends the two histogram periods
    ''' last, under its own plugin name; keep the first six aligned with KnowSureThing when changing
    ''' either.
    ''' </summary>
    <CProperty("KSTH", "OSWelvovex.CIndKnowSureThingHistogram", "Plugins")> _
    <COTLanguageFunctions()> Public Function KnowSureThingHistogram(ByVal nROCPeriod1 As Integer, ByVal nROCPeriod2 As Integer, ByVal nROCPeriod3 As Integer, ByVal nROCPeriod4 As Integer, _
                                                           ByVal nSMAPeriod1 As Integer, ByVal nSMAPeriod2 As Integer, ByVal nHistPeriod1 As Integer, ByVal nHistPeriod2 As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("Know Sure Thing Histogram", True, nROCPeriod1, nROCPeriod2, nROCPeriod3, nROCPeriod4, nSMAPeriod1, nSMAPeriod2, nHistPeriod1, nHistPeriod2)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Only the plugin name and True are passed, so nothing from the script call sets any period
    ''' for this calculation.
    ''' </summary>
    <CProperty("GAMSOsc", "OSGMMA.CGAMSOInd", "Plugins")> <COTLanguageFunctions()> Public Function GAMSOscillator() As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("GAMS Oscillator", True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' The three periods go to the plugin in declared order after the name and True.
    ''' </summary>
    <CProperty("GASep", "OSGMMA.CGASepInd", "Plugins")> <COTLanguageFunctions()> Public Function GASeparation(ByVal nPeriod1 As Integer, ByVal nPeriod2 As Integer, ByVal nPeriod3 As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("GA Separation", True, nPeriod1, nPeriod2, nPeriod3)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' GMMADivergence_Upper and GMMADivergence_Lower request the same plugin name; Upper passes
    ''' True and ends its CProperty with 0, while Lower passes False and ends with 1, and these are
    ''' the only differences between the two.
    ''' </summary>
    <CProperty("GMMAD_Upper", "OSGMMA.CGMMADInd", "Plugins", , , , 0)> <COTLanguageFunctions()> Public Function GMMADivergence_Upper() As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("GMMAD Indicator", True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Mirror of GMMADivergence_Upper; changing either the Boolean or the final CProperty value
    ''' here would make the two functions request the same thing.
    ''' </summary>
    <CProperty("GMMAD_Lower", "OSGMMA.CGMMADInd", "Plugins", , , , 1)> <COTLanguageFunctions()> Public Function GMMADivergence_Lower() As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("GMMAD Indicator", False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' The single period is forwarded unvalidated after the name and True.
    ''' </summary>
    <CProperty("GMMAOsc", "OSGMMA.CGMMAOscilattor", "Plugins")> <COTLanguageFunctions()> Public Function GMMAOscillator(ByVal nPeriod As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("GMMA Oscillator", True, nPeriod)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Its CProperty has only a key and a type name, without the Plugins category argument the
    ''' wrappers above use, yet the call still goes through PluginData.
    ''' </summary>
    <CProperty("GMMA", "OSGMMA.CGMMAInd")> <COTLanguageFunctions()> Public Function GMMA() As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("GMMA", True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' DarvasDalriza and DarvasClassic take the same Single warning-line percentage and pass True;
    ''' they differ only in plugin name and CProperty.
    ''' </summary>
    <CProperty("DarvasDalriza", "OSDBox.CDANInd")> <COTLanguageFunctions()> Public Function DarvasDalriza(ByVal fWarningLinePercent As Single) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("Darvas Box Dalriza", True, fWarningLinePercent)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Same shape as DarvasDalriza, with its own plugin name.
    ''' </summary>
    <CProperty("DarvasClassic", "OSDBox.CDARInd")> <COTLanguageFunctions()> Public Function DarvasClassic(ByVal fWarningLinePercent As Single) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("Darvas Box Classic", True, fWarningLinePercent)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' The plugin name holds a literal backslash, since VB string literals have no escape
    ''' sequences, and PluginData receives it exactly as written; this combined wrapper passes True.
    ''' </summary>
    <CProperty("DBCSR", "OSDBox.CDSRInd")> <COTLanguageFunctions()> Public Function DarvasClassicSR(ByVal fWarningLinePercent As Single) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("Darvas Box Classic Support\Resistance", True, fWarningLinePercent)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Resistance has its own plugin name and passes False, unlike the combined DarvasClassicSR
    ''' which passes True.
    ''' </summary>
    <CProperty("DBCR", "OSDBox.CDSRIndResistance", "Plugins")> <COTLanguageFunctions()> Public Function DarvasBoxClassicResistance(ByVal fWarningLinePercent As Single) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("Darvas Box Classic Resistance", False, fWarningLinePercent)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Support follows the resistance wrapper: own plugin name, False, and the same warning-line
    ''' percentage.
    ''' </summary>
    <CProperty("DBCS", "OSDBox.CDSRIndSupport", "Plugins")> <COTLanguageFunctions()> Public Function DarvasBoxClassicSupport(ByVal fWarningLinePercent As Single) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("Darvas Box Classic Support", False, fWarningLinePercent)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Passes False with one period count, unlike the oscillators above that pass True.
    ''' </summary>
    <CProperty("FVEO", "OSFVE.CFVEOscillator", "Plugins")> <COTLanguageFunctions()> Public Function FVEOscillator(ByVal nPeriods As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("FVE Oscillator", False, nPeriods)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' The four period counts go to the plugin in the order CCI, trend, LSMA, TCCI; it reads them
    ''' by position.
    ''' </summary>
    <CProperty("SelretiaCCI", "OSSelretiaCCI.CSelretiaCCI", "Plugins")> <COTLanguageFunctions()> Public Function SelretiaCCI(ByVal nCCIPeriods As Integer, ByVal nTrendPeriods As Integer, ByVal nLSMAPeriods As Integer, ByVal nTCCIPeriods As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("Selretia CCI", False, nCCIPeriods, nTrendPeriods, nLSMAPeriods, nTCCIPeriods)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Goes to IndicatorData rather than PluginData; the CProperty type-name argument is empty, and
    ''' the class name is written in the call instead.
    ''' </summary>
    <CProperty("FLOOR_PIV", "", "Indicator", "0")> <COTLanguageFunctions()> Public Function FloorPivot(ByVal nLevel As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            ' Level 6 is remapped to 0 before the call, so FloorPivot(6) and FloorPivot(0) request
            ' identical data; every other value, negatives included, passes through unchanged.
            If nLevel = 6 Then
                nLevel = 0
            End If

            ' The -1 after the level is a fixed argument that no script call can change.
            fData = IndicatorData("OSIndi.CFloorPivot", False, nLevel, -1)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Equivalent to the two-argument overload with a timeframe of 0: FloorPivotDaily(6) sends
    ''' level 0, then -1, then 0 to the same class.
    ''' </summary>
    <CProperty("FLOOR_PIVD", "", "Indicator", "0")> <COTLanguageFunctions()> Public Function FloorPivotDaily(ByVal nLevel As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            If nLevel = 6 Then
                nLevel = 0
            End If

            ' The trailing 0 is the timeframe the two-argument overload would otherwise take from
            ' its caller.
            fData = IndicatorData("OSIndi.CFloorPivotDaily", False, nLevel, -1, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Shares the FLOOR_PIVD key with the one-argument overload; VB overload resolution on argument
    ''' count decides which one a call reaches.
    ''' </summary>
    <CProperty("FLOOR_PIVD", "", "Indicator", "0")> <COTLanguageFunctions()> Public Function FloorPivotDaily(ByVal nLevel As Integer, ByVal nTimeframe As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            If nLevel = 6 Then
                nLevel = 0
            End If

            ' nTimeframe is forwarded unvalidated as the last argument, after the remapped level
            ' and the fixed -1.
            fData = IndicatorData("OSIndi.CFloorPivotDaily", False, nLevel, -1, nTimeframe)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Delegates to the three-argument overload with both display flags False, so CamPivot(n)
    ''' returns the same as CamPivot(n, False, False).
    ''' </summary>
    <CProperty("CamPivot", "OSCamPivot.CindCamPivot", "Plugins")> <COTLanguageFunctions()> Public Function CamPivot(ByVal nLevel As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            ' The inner overload has its own filtered handler, so a handled fault is logged once
            ' there and Nothing comes back to this assignment; only exceptions the inner filter
            ' rejects reach this outer filter, where FilterNativeException is evaluated again.
            fData = CamPivot(nLevel, False, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    <CProperty("CamPivot", "OSCamPivot.CindCamPivot", "Plugins")> <COTLanguageFunctions()> Public Function CamPivot(ByVal nLevel As Integer, ByVal bShowCurrent As Boolean, ByVal bShowFirstSecond As Boolean) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            ' Passes False as the fixed Boolean, then the level and the two flags in declared
            ' order.
            fData = PluginData("CamPivot", False, nLevel, bShowCurrent, bShowFirstSecond)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' The long and short turtle wrappers take identical parameters and differ only in plugin name;
    ''' fStopLevel sits between the integer periods, and the plugin reads all four by position.
    ''' </summary>
    <CProperty("TTLong", "OSTurtle.CLongTurtleInd", "Plugins", , "Turtle Trade Long Indicator")> _
    <COTLanguageFunctions()> Public Function LongTurtleProfit(ByVal nEntryPeriods As Integer, ByVal nExitPeriods As Integer, ByVal fStopLevel As Single, ByVal nATRPeriods As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("Turtle Trade Long Indicator", False, nEntryPeriods, nExitPeriods, fStopLevel, nATRPeriods)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Same arguments as LongTurtleProfit, sent under the short plugin name.
    ''' </summary>
    <CProperty("TTShort", "OSTurtle.CShortTurtleInd", "Plugins", , "Turtle Trade Short Indicator")> _
    <COTLanguageFunctions()> Public Function ShortTurtleProfit(ByVal nEntryPeriods As Integer, ByVal nExitPeriods As Integer, ByVal fStopLevel As Single, ByVal nATRPeriods As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("Turtle Trade Short Indicator", False, nEntryPeriods, nExitPeriods, fStopLevel, nATRPeriods)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' nUnit is forwarded as the ELDELIN.enuMoneyZoneUnit value it arrives as, followed by the
    ''' end-of-day and then real-time lookbacks.
    ''' </summary>
    <CProperty("DVL", "BrisaNex.CDevelopingValueLine", "Plugins", , "Developing Value Line Indicator")> _
    <COTLanguageFunctions()> Public Function DevelopingValueLine(ByVal fSize As Single, ByVal nUnit As ELDELIN.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            ' Passes True, then size, unit and both lookbacks in declared order.
            fData = PluginData("Developing Value Line", True, fSize, nUnit, nLookbackEOD, nLookbackRT)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Takes the same four parameters as DevelopingValueLine but calls a different plugin name.
    ''' </summary>
    <CProperty("VL", "BrisaNex.CValueLine", "Plugins", , "Value Line")> _
    <COTLanguageFunctions()> Public Function ValueLine(ByVal fSize As Single, ByVal nUnit As ELDELIN.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            ' Appends a constant 1 after the lookbacks that the script cannot change;
            ' DevelopingValueLine sends no such fifth value.
            fData = PluginData("Value Line", True, fSize, nUnit, nLookbackEOD, nLookbackRT, 1)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' The Upper and Lower money-zone wrappers use the same plugin name and parameters; Upper
    ''' passes True and tags its CProperty with enuLongsShorts.Longs, while Lower passes False and
    ''' tags it with Shorts.
    ''' </summary>
    <CProperty("DMZ_Upper", "BrisaNex.CDevelopingMoneyZone", "Plugins", , "Developing Money Zone", , _
               CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> Public Function DevelopingMoneyZone_Upper(ByVal fSize As Single, ByVal nUnit As ELDELIN.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            fData = PluginData("Developing Money Zone", True, fSize, nUnit, nLookbackEOD, nLookbackRT)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

    ''' <summary>
    ''' Mirror of DevelopingMoneyZone_Upper; the Boolean and the Longs or Shorts tag are what tell
    ''' the two apart.
    ''' </summary>
    <CProperty("DMZ_Lower", "BrisaNex.CDevelopingMoneyZone", "Plugins", , "Developing Money Zone", , _
               CProperty.enuLongsShorts.Shorts)> _
    <COTLanguageFunctions()> Public Function DevelopingMoneyZone_Lower(ByVal fSize As Single, ByVal nUnit As ELDELIN.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

        Dim fData() As Single
        Dim strNativeStack As String = String.Empty

        Try
            ' Same arguments as the Upper call except the Boolean, which is False here.
            fData = PluginData("Developing Money Zone", False, fSize, nUnit, nLookbackEOD, nLookbackRT)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)

        End Try

        Return fData

    End Function

End Module
