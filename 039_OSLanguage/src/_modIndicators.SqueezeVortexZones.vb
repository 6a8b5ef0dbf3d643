' Exposes plugin indicators as script-language functions, each marked with Editor.CProperty (short
' name, plugin class path, "Plugins" category, optional Longs/Shorts/Both tag) and
' COTLanguageFunctions. Nearly every function packs its arguments, in a fixed order, into a Single
' array and passes it with an indicator display name and a Boolean to PluginData, returning
' whatever series comes back. Functions that come in pairs share a display name and arguments and
' differ only in that Boolean and in their Longs/Shorts tag. MRS instead goes through PluginMRS,
' because its reference symbol is a string that a Single array cannot carry. PluginMRS builds the
' indicator itself and, when it fails, returns a zero-filled series with the VBA failure flag set.
' Each public function wraps its call in the same exception filter, which logs native exception
' details and then lets the function return Nothing.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports System.Diagnostics

Imports EldeLin
Imports OSIndi
Imports OSEditor

Partial Public Module _modIndicators

    ''' <summary>
    ''' Longs half of a pair with DSTrigger: both send "Double Stochastic" with the same two values,
    ''' and this one passes True. A parameter change here must be mirrored there.
    ''' </summary>
    <Editor.CProperty("DStoch", "OSUltimateIndicatorSuite.CIndicatorDoubleStochastic", "Plugins",,,, Editor.CProperty.enuLongsShorts.Longs)> _
    <Editor.COTLanguageFunctions()> _
    Function DStoch(ByVal nRangePeriods As Integer, _
                          ByVal nEMAPeriods As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            ' Meaning is carried by array position: nRangePeriods is slot 0 and nEMAPeriods is
            ' slot 1. Integers widen to Single and stay exact up to 16,777,216.
            rData = PluginData("Double Stochastic", True, New Single() {nRangePeriods, nEMAPeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            ' Reached only when FilterNativeException returned True; otherwise the exception
            ' propagates to the caller. The filter runs before the stack unwinds, so
            ' Marshal.GetExceptionPointers still describes the fault at that point. Err.Number and
            ' Err.Description are taken from ex when the Catch is entered. After logging, control
            ' falls through to End Function with no Return, so the caller receives Nothing.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Shorts half of the DStoch pair: same display name and same two slots, with the Boolean set
    ''' to False.
    ''' </summary>
    <Editor.CProperty("DSTrigger", "OSUltimateIndicatorSuite.CIndicatorDoubleStochastic", "Plugins",,,, Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Function DSTrigger(ByVal nRangePeriods As Integer, _
                          ByVal nEMAPeriods As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            ' Only the False flag differs from the call in DStoch.
            rData = PluginData("Double Stochastic", False, New Single() {nRangePeriods, nEMAPeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            ' Same handling as in DStoch: the error is logged and the function returns Nothing.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try
        
    End Function

    ''' <summary>
    ''' Tagged Both and has no False counterpart in this module; the single period count goes in
    ''' slot 0.
    ''' </summary>
    <Editor.CProperty("HullMA", "OSUltimateIndicatorSuite.CIndicatorHullMA", "Plugins",,,, Editor.CProperty.enuLongsShorts.Both)> _
    <Editor.COTLanguageFunctions()> _
    Function HullMA(ByVal nPeriods As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            ' A one-element array, so nPeriods is the only value the plugin receives.
            rData = PluginData("Hull Moving Average", True, New Single() {nPeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)

        End Try

    End Function

    ''' <summary>
    ''' Does not use PluginData, because sRefSymbol is a String and the Single parameter array only
    ''' holds numbers. PluginMRS reports ordinary failures by returning zeros rather than throwing,
    ''' so this Catch only handles exceptions that the filter accepts.
    ''' </summary>
    <Editor.CProperty("MRPS", "OSUltimateIndicatorSuite.CIndicatorMansfieldRelPerf", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function MRS(ByVal nPeriod As Integer, ByVal sRefSymbol As String) As Single()
        Dim rData() As Single
        Dim sError As String = String.Empty

        Try
            ' The display name must be a key in CLanguageLib.mcolIndicators, or PluginMRS takes
            ' its fallback path.
            rData = PluginMRS("Mansfield Relative Strength", nPeriod, sRefSymbol)
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                      "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)

        End Try
    End Function

    ''' <summary>
    ''' Builds and runs the indicator directly: it looks up the display name, creates the plottable,
    ''' sets the numeric and string parameters, loads it, then asks it for entry-filter data over
    ''' SymbolData. Every failure path sets the VBA failure flag and still returns an array as long
    ''' as SymbolData.
    ''' </summary>
    Private Function PluginMRS(ByVal sIndicatorName As String, _
                               ByVal nPeriod As Integer, _
                               ByVal sRefSymbol As String) As Single()
        ' Two numeric slots. Slot 1 is written as 0 in the loop below and then receives the symbol
        ' through ParameterValueString(1).
        Dim rParameters(1) As Single
        Dim idlOSIndi As EldeLin.CIndicatorBase
        Dim sIndi As String
        Dim dumdata1() As Single
        Dim dumdata2() As Single
        Dim dumres As Boolean


        rParameters(0) = nPeriod
        rParameters(1) = 0

        ' The collection maps a display name to the string that gdelCreatePlottable takes; an
        ' unknown name goes straight to the zero-filled fallback.
        If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
            sIndi = CLanguageLib.mcolIndicators.Item(sIndicatorName)
            idlOSIndi = modMain.gdelCreatePlottable(sIndi)
            Dim j As Integer
            ' The loop is bounded by the created indicator's NumParameters but reads rParameters,
            ' which only has indices 0 and 1. This holds as long as the indicator declares at most
            ' two numeric parameters.
            For j = 0 To idlOSIndi.NumParameters - 1
                idlOSIndi.ParameterValue(j) = rParameters(j)
            Next
            ' Set after the numeric loop, so the string assignment comes after slot 1 was given 0.
            idlOSIndi.ParameterValueString(1) = sRefSymbol
            ' The delegate returns the object to use from here on, so the variable is reassigned
            ' rather than kept.
            idlOSIndi = modMain.gdelLoadPlottableStrategyBlock(idlOSIndi)
            ' A new CIndicatorLib is built for each call. Only dumdata1 is used afterwards;
            ' dumdata2 and dumres are filled by the call and then ignored.
            If idlOSIndi.GetEntryFilterData(SymbolData, New CIndicatorLib, dumdata1, dumdata2, dumres) Then

                ' The series passes through CIndicatorLib.CleanData before it reaches the script.
                CIndicatorLib.CleanData(dumdata1)
                Return dumdata1
            Else
                ' The indicator ran but reported failure. The failure flag is raised and a zero
                ' series is returned so callers can still index bar by bar: NumRec 250 gives
                ' indices 0 to 249, all 0, and NumRec 0 gives an empty array.
                _SetVBAFailure(True)
                ReDim dumdata1(SymbolData.NumRec - 1)
                Return dumdata1
            End If
        Else
            ' Same fallback when the display name is not registered, so the indicator is never
            ' created.
            _SetVBAFailure(True)
            ReDim dumdata1(SymbolData.NumRec - 1)
            Return dumdata1
        End If

    End Function

    ''' <summary>
    ''' Four values in fixed order: the K period, the long K period, the streak period and the
    ''' percentile period, in slots 0 to 3.
    ''' </summary>
    <Editor.CProperty("CSTO", "OSVelroniaRSI.CVelroniaStoch", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function CSTO(ByVal nKPeriods As Integer, ByVal nKLongPeriods As Integer, ByVal nStreakPeriods As Integer, ByVal nPercentilePeriods As Integer) As Single()
        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            ' Slot order must match the parameter order the plugin expects; reordering the
            ' arguments here silently changes the results.
            rData = PluginData("Velronia Stochastics", True, New Single() {nKPeriods, nKLongPeriods, nStreakPeriods, nPercentilePeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)

        End Try
    End Function

    ''' <summary>
    ''' Three values, with the same streak and percentile slots that CSTO uses at positions 1 and 2.
    ''' </summary>
    <Editor.CProperty("CRSI", "OSVelroniaRSI.CVelroniaRSI", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function CRSI(ByVal nPeriods As Integer, ByVal nStreakPeriods As Integer, ByVal nPercentilePeriods As Integer) As Single()
        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("Velronia RSI", True, New Single() {nPeriods, nStreakPeriods, nPercentilePeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)

        End Try

    End Function

    ''' <summary>
    ''' Same three-slot layout as CRSI, sent under a different display name.
    ''' </summary>
    <Editor.CProperty("CWillR", "OSVelroniaRSI.CVelroniaWilliamsR", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function CWillR(ByVal nPeriods As Integer, ByVal nStreakPeriods As Integer, ByVal nPercentilePeriods As Integer) As Single()
        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("Velronia Williams % R", True, New Single() {nPeriods, nStreakPeriods, nPercentilePeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)

        End Try

    End Function

    ''' <summary>
    ''' fDeviations is already Single, so fractional values such as 2.5 reach slot 1 unchanged.
    ''' </summary>
    <Editor.CProperty("BBB", "OSSqueezeTrader.CBBBandwidth", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function BollingerBandwidth(ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            ' nPeriods is slot 0 and fDeviations is slot 1.
            rData = PluginData("BB Bandwidth", True, New Single() {nPeriods, fDeviations})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)

        End Try

    End Function

    ''' <summary>
    ''' One period count in slot 0; there is no paired False function.
    ''' </summary>
    <Editor.CProperty("HATrend", "OSSqueezeTrader.CHATrend", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function HATrend(ByVal nPeriods As Integer) As Single()
        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("HA Trend", True, New Single() {nPeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)

        End Try

    End Function

    ''' <summary>
    ''' Only two values come from the caller; the plugin receives seven.
    ''' </summary>
    <Editor.CProperty("KBSqueeze", "OSSqueezeTrader.CKBSqueeze", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function KBSqueeze(ByVal nMomentumPeriods As Integer, ByVal nMomentumSMA As Integer) As Single()
        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            ' Slots 0 to 4 are fixed constants, and nMomentumPeriods and nMomentumSMA fill slots 5
            ' and 6. Script users cannot change the first five, and editing them changes every
            ' KBSqueeze result.
            rData = PluginData("KB Squeeze", True, New Single() {20, 2, 20, 10, 2, nMomentumPeriods, nMomentumSMA})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)

        End Try

    End Function

    ''' <summary>
    ''' Longs half of a pair with iZD_Top: both send "iZones Demand" with the same five values, and
    ''' this one passes True.
    ''' </summary>
    <Editor.CProperty("iZD_Bottom", "OSiZones.CIndDemand", "Plugins",,,, Editor.CProperty.enuLongsShorts.Longs)> _
    <Editor.COTLanguageFunctions()> _
    Function iZD_Bottom(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nPivotTolerance As Integer, ByVal nProjection As Integer, ByVal nExcursionTolerance As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            ' fSensitivity is Single and sits first; the four integer arguments follow in slots 1
            ' to 4.
            rData = PluginData("iZones Demand", True, New Single() {fSensitivity, nATRPeriods, nPivotTolerance, nProjection, nExcursionTolerance})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Shorts half of the iZD pair, identical to iZD_Bottom apart from the False flag and the
    ''' Shorts tag.
    ''' </summary>
    <Editor.CProperty("iZD_Top", "OSiZones.CIndDemand", "Plugins",,,, Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Function iZD_Top(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nPivotTolerance As Integer, ByVal nProjection As Integer, ByVal nExcursionTolerance As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("iZones Demand", False, New Single() {fSensitivity, nATRPeriods, nPivotTolerance, nProjection, nExcursionTolerance})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Longs half of the "iZones Supply" pair, taking the same five arguments as the Demand
    ''' functions.
    ''' </summary>
    <Editor.CProperty("iZS_Top", "OSiZones.CIndSupply", "Plugins",,,, Editor.CProperty.enuLongsShorts.Longs)> _
    <Editor.COTLanguageFunctions()> _
    Function iZS_Top(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nPivotTolerance As Integer, ByVal nProjection As Integer, ByVal nExcursionTolerance As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            ' iZS_Bottom uses the same name and parameters with False. Here the True side is
            ' tagged Longs, as iZD_Bottom is.
            rData = PluginData("iZones Supply", True, New Single() {fSensitivity, nATRPeriods, nPivotTolerance, nProjection, nExcursionTolerance})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)

        End Try

    End Function

    ''' <summary>
    ''' Shorts half of the Supply pair; keep its arguments in step with iZS_Top.
    ''' </summary>
    <Editor.CProperty("iZS_Bottom", "OSiZones.CIndSupply", "Plugins",,,, Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Function iZS_Bottom(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nPivotTolerance As Integer, ByVal nProjection As Integer, ByVal nExcursionTolerance As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("iZones Supply", False, New Single() {fSensitivity, nATRPeriods, nPivotTolerance, nProjection, nExcursionTolerance})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Longs half of a pair with Vortex_Minus: both send "Vortex" with one period count, and this
    ''' one passes True.
    ''' </summary>
    <Editor.CProperty("Vortex_Plus", "OSVortex.CVortex", "Plugins",,,, Editor.CProperty.enuLongsShorts.Longs)> _
    <Editor.COTLanguageFunctions()> _
    Function Vortex_Plus(ByVal nPeriods As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("Vortex", True, New Single() {nPeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Shorts half of the Vortex pair, passing False with the same single period count.
    ''' </summary>
    <Editor.CProperty("Vortex_Minus", "OSVortex.CVortex", "Plugins",,,, Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Function Vortex_Minus(ByVal nPeriods As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("Vortex", False, New Single() {nPeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Uses a separate plugin class and the display name "VortexSpread", written without a space.
    ''' It has no Longs/Shorts tag and always passes True.
    ''' </summary>
    <Editor.CProperty("Vortex_Spread", "OSVortex.CVortexSpread", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function Vortex_Spread(ByVal nPeriods As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("VortexSpread", True, New Single() {nPeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Period count in slot 0 and smoothing length in slot 1.
    ''' </summary>
    <Editor.CProperty("SRelMomInd", "OS12Days.CIndSRelMom", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function SRelMomInd(ByVal nPeriods As Integer, ByVal nSmoothing As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("Smoothed Relative Momentum Indicator", True, New Single() {nPeriods, nSmoothing})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' nPeriods in slot 0 and nSumPeriods in slot 1.
    ''' </summary>
    <Editor.CProperty("SumRSIInd", "OS12Days.CIndSumRSI", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function SumRSIInd(ByVal nPeriods As Integer, ByVal nSumPeriods As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("Sum RSI Indicator", True, New Single() {nPeriods, nSumPeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' fDivisor is Single, so non-integer divisors pass through; nLookBack and nSmoothing fill
    ''' slots 0 and 2.
    ''' </summary>
    <Editor.CProperty("BasingInd", "OS12Days.CIndBasingInd", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function BasingInd(ByVal nLookBack As Integer, ByVal fDivisor As Single, ByVal nSmoothing As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("Basing Indicator", True, New Single() {nLookBack, fDivisor, nSmoothing})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' nLookBack is declared Single, so a script may pass a fractional value in slot 2; the other
    ''' two arguments are integers.
    ''' </summary>
    <Editor.CProperty("ETIInd", "OS12Days.CIndETIInd", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function ETIInd(ByVal nPeriods As Integer, ByVal nSmoothing As Integer, ByVal nLookBack As Single) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("ETI Indicator", True, New Single() {nPeriods, nSmoothing, nLookBack})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Four integers in order: short MA, long MA, trigger and depth in slots 0 to 3.
    ''' </summary>
    <Editor.CProperty("MACDTurnInd", "OS12Days.CIndMACDTurnInd", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function MACDTurnInd(ByVal nShortMA As Integer, ByVal nLongMA As Integer, ByVal nTrigger As Integer, ByVal nDepth As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("MACD Turn Indicator", True, New Single() {nShortMA, nLongMA, nTrigger, nDepth})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try

    End Function

    ''' <summary>
    ''' Two period counts in slots 0 and 1, passed with True.
    ''' </summary>
    <Editor.CProperty("TSIndex", "OSVATS.CIndicatorTSI", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function TSIndex(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()

        Dim rData() As Single
        Dim sError As String = String.Empty

        Try

            rData = PluginData("True Strength Index Indicator", True, New Single() {nPeriods1, nPeriods2})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)

        End Try

    End Function

    ''' <summary>
    ''' Same four-argument layout as Gap_Dir, with fValue the only Single. It goes to a different
    ''' plugin class under the display name "VBX4 Gap Direction".
    ''' </summary>
    <Editor.CProperty("VBX4_Gap_Dir", "OSVBX4.CVBX4GapDirection", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function VBX4_Gap_Dir(ByVal nPeriods As Integer, ByVal fValue As Single, ByVal nUnit As Integer, ByVal nATRPeriods As Integer) As Single()
        Dim rData() As Single
        Dim sError As String = String.Empty

        Try
            ' Slot order: nPeriods, fValue, nUnit, nATRPeriods.
            rData = PluginData("VBX4 Gap Direction", True, _
                                New Single() {nPeriods, fValue, nUnit, nATRPeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try
    End Function

    ''' <summary>
    ''' Same arguments and slot order as VBX4_Gap_Dir, sent under the display name "Gap Direction".
    ''' Changing one does not affect the other.
    ''' </summary>
    <Editor.CProperty("Gap_Dir", "OST21.CT21GapDirection", "Plugins")> _
    <Editor.COTLanguageFunctions()> _
    Function Gap_Dir(ByVal nPeriods As Integer, ByVal fValue As Single, ByVal nUnit As Integer, ByVal nATRPeriods As Integer) As Single()
        Dim rData() As Single
        Dim sError As String = String.Empty

        Try
            ' The error handling below matches the other wrappers, so on a filtered exception the
            ' caller gets Nothing.
            rData = PluginData("Gap Direction", True, _
                                New Single() {nPeriods, fValue, nUnit, nATRPeriods})
            Return rData

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError)
        End Try
    End Function

End Module
