' Exposes indicator plugins as functions that the strategy language can call. Each public wrapper
' packs its arguments into a Single array by position. It passes that array, with a plugin display
' name and a Boolean side flag, to PluginData. The score-based plugins go to PluginAIScore or
' PluginGAValue instead. Those two helpers look up the plugin class by display name in
' CLanguageLib.mcolIndicators, build it through gdelCreatePlottable, load its numeric parameters
' and strategy name, load its strategy block, then read per-bar long and short series for the
' current SymbolData. Every wrapper shares the same exception filter, which logs the exceptions it
' accepts and swallows them. Overloads with fewer arguments send fixed values for the slots they
' omit, so slot positions stay the same across overloads.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modMain
Imports EldeLin.modOTError
Imports OSIndi.CIndicatorLib
Imports EldeLin.CPlottableBase

Partial Public Module _modIndicators

    '----------------------------------------------------------------------------------------------------------------
    '
    ' OSProfitBands.dll
    '
    '----------------------------------------------------------------------------------------------------------------
    <Editor.COTLanguageFunctions,
    Editor.CProperty("VWAPLowPivot", "OSProfitBands.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function VWAPLowPivot( _
    ByVal nBoundary As Integer, _
    ByVal nBoundaryPeriods As Integer, _
    ByVal nMethod As Integer, _
    ByVal nPeriods As Integer, _
    ByVal fDeviationFactor As Single) _
    As Single()

        ' The string starts empty so the log text below is still well formed when the filter adds
        ' no native details. It is handed to FilterNativeException inside the When clause and is
        ' later appended to the logged stack trace.
        Dim sNativeInfo As String = String.Empty
        Try
            ' Slots are read by position, not by name: boundary, boundary periods, method,
            ' periods, deviation factor, then the constants 2 and 5, which the caller cannot
            ' change. Integer arguments widen to Single here, so values above 16777216 lose
            ' precision; 16777217, for example, is stored as 16777216.
            Return PluginData("VWAP Pivots", True, _
            New Single() {nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, 2, 5})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' The When filter runs before the stack unwinds, which is why
            ' Marshal.GetExceptionPointers can still describe the fault at that point. If the
            ' filter returns False, the exception passes on to the caller. When it is caught, Err
            ' is filled from the exception and the error is logged. The function then runs off its
            ' end, so the caller receives Nothing rather than an array.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Short overload of the low band. It leaves out boundary periods and deviation factor and
    ''' sends 1 for both. So VWAPLowBand(2, 0, 20, 1) sends {2, 1, 0, 20, 1, 1}, the same array the
    ''' long overload sends when those two arguments are 1.
    ''' </summary>
    <Editor.COTLanguageFunctions,
    Editor.CProperty("VWAPLowBand", "OSProfitBands.CVWAPBandsIndicator", "Plugins", "", "VWAP Bands Indicator", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function VWAPLowBand( _
    ByVal nBoundary As Integer, _
    ByVal nMethod As Integer, _
    ByVal nPeriods As Integer, _
    ByVal nBand As Integer) _
    As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            ' The True flag is the only difference from the matching VWAPHighBand overload, which
            ' sends an identical array with False.
            Return PluginData("VWAP Bands", True, _
            New Single() {nBoundary, 1, nMethod, nPeriods, 1, nBand})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Full overload: every slot of the six-slot VWAP Bands array comes from the caller, in the
    ''' same positions that the short overload fills with fixed values.
    ''' </summary>
    <Editor.COTLanguageFunctions,
    Editor.CProperty("VWAPLowBand", "OSProfitBands.CVWAPBandsIndicator", "Plugins", "", "VWAP Bands Indicator", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function VWAPLowBand( _
    ByVal nBoundary As Integer, _
    ByVal nBoundaryPeriods As Integer, _
    ByVal nMethod As Integer, _
    ByVal nPeriods As Integer, _
    ByVal fDeviationFactor As Single, _
    ByVal nBand As Integer) _
    As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Return PluginData("VWAP Bands", True, _
            New Single() {nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, nBand})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Mirror of the short VWAPLowBand overload with the side flag set to False. Boundary periods
    ''' and deviation factor again default to 1.
    ''' </summary>
    <Editor.COTLanguageFunctions,
    Editor.CProperty("VWAPHighBand", "OSProfitBands.CVWAPBandsIndicator", "Plugins", "", "VWAP Bands Indicator", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function VWAPHighBand( _
    ByVal nBoundary As Integer, _
    ByVal nMethod As Integer, _
    ByVal nPeriods As Integer, _
    ByVal nBand As Integer) _
    As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Return PluginData("VWAP Bands", False, _
            New Single() {nBoundary, 1, nMethod, nPeriods, 1, nBand})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Full high-band overload. Apart from the False flag, its array is built exactly like the full
    ''' VWAPLowBand array, so any change to slot order must be made in all four band functions
    ''' together.
    ''' </summary>
    <Editor.COTLanguageFunctions,
    Editor.CProperty("VWAPHighBand", "OSProfitBands.CVWAPBandsIndicator", "Plugins", "", "VWAP Bands Indicator", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function VWAPHighBand( _
    ByVal nBoundary As Integer, _
    ByVal nBoundaryPeriods As Integer, _
    ByVal nMethod As Integer, _
    ByVal nPeriods As Integer, _
    ByVal fDeviationFactor As Single, _
    ByVal nBand As Integer) _
    As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Return PluginData("VWAP Bands", False, _
            New Single() {nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, nBand})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------------------------


    '----------------------------------------------------------------------------------------------------------------
    '
    ' OSHurstCycleTrader.dll
    '
    '----------------------------------------------------------------------------------------------------------------
    <Editor.COTLanguageFunctions, _
    Editor.CProperty("HSMA_Upper", "OSHurstCycleTrader.CShiftedMA", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function HurstShiftedMA_Upper( _
    ByVal nPeriods As Integer, _
    ByVal fShift As Single, _
    ByVal fOffset As Single, _
    ByVal nInterpolationBars As Integer, _
    ByVal nType As Integer) _
    As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' This overload has no nShowProjection argument and sends -1 in the last slot. A
            ' caller of the six-argument overload gets the same result by passing -1 there.
            Return PluginData("Shifted Moving Average Envelope", True, _
            New Single() {nPeriods, fShift, fOffset, nInterpolationBars, nType, -1})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Lower counterpart of the five-argument HurstShiftedMA_Upper: same plugin name and parameter
    ''' array, flag False, and an attribute marked for shorts instead of longs.
    ''' </summary>
    <Editor.COTLanguageFunctions, _
    Editor.CProperty("HSMA_Lower", "OSHurstCycleTrader.CShiftedMA", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function HurstShiftedMA_Lower( _
    ByVal nPeriods As Integer, _
    ByVal fShift As Single, _
    ByVal fOffset As Single, _
    ByVal nInterpolationBars As Integer, _
    ByVal nType As Integer) _
    As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return PluginData("Shifted Moving Average Envelope", False, _
            New Single() {nPeriods, fShift, fOffset, nInterpolationBars, nType, -1})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Six-argument overload that lets the caller set the final slot, which the five-argument form
    ''' fixes at -1.
    ''' </summary>
    <Editor.COTLanguageFunctions, _
    Editor.CProperty("HSMA_Upper", "OSHurstCycleTrader.CShiftedMA", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function HurstShiftedMA_Upper( _
    ByVal nPeriods As Integer, _
    ByVal fShift As Single, _
    ByVal fOffset As Single, _
    ByVal nInterpolationBars As Integer, _
    ByVal nType As Integer, _
    ByVal nShowProjection As Integer) _
    As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return PluginData("Shifted Moving Average Envelope", True, _
            New Single() {nPeriods, fShift, fOffset, nInterpolationBars, nType, nShowProjection})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Lower envelope with a caller-supplied last slot. Its array must stay identical to the upper
    ''' overload's, apart from the False flag.
    ''' </summary>
    <Editor.COTLanguageFunctions, _
    Editor.CProperty("HSMA_Lower", "OSHurstCycleTrader.CShiftedMA", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function HurstShiftedMA_Lower( _
    ByVal nPeriods As Integer, _
    ByVal fShift As Single, _
    ByVal fOffset As Single, _
    ByVal nInterpolationBars As Integer, _
    ByVal nType As Integer, _
    ByVal nShowProjection As Integer) _
    As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return PluginData("Shifted Moving Average Envelope", False, _
            New Single() {nPeriods, fShift, fOffset, nInterpolationBars, nType, nShowProjection})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------------------------

    '----------------------------------------------------------------------------------------------------------------
    '
    ' OSARMSupport.dll
    '
    '----------------------------------------------------------------------------------------------------------------
    <Editor.COTLanguageFunctions, _
    Editor.CProperty("BB", "OSARMSupport.CBadBar", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function BadBar( _
    ByVal fMultiplier As Single, _
    ByVal nATRPeriods As Integer _
    ) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            ' Only two slots are sent: the multiplier, then the ATR period count widened to
            ' Single.
            Return PluginData("Bad Bar", True, _
            New Single() {fMultiplier, nATRPeriods})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions, _
    Editor.CProperty("MTI", "OSARMSupport.CMarketIndicator", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function MarketTimingIndicator( _
    ) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            ' This plugin takes no arguments, so Nothing goes where the other PluginData calls
            ' here pass a parameter array.
            Return PluginData("Market Timing Indicator", True, _
            Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Long side of the Higher Low Indicator. HigherLow_Short sends the same five slots with the
    ''' flag set to False, so both read the plugin with identical settings.
    ''' </summary>
    <Editor.COTLanguageFunctions, _
    Editor.CProperty("HLLH_Long", "OSARMSupport.CHigherLow", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function HigherLow_Long( _
    ByVal fSensitivity As Single, _
    ByVal nATRPeriods As Integer, _
    ByVal fAnchor As Single, _
    ByVal nLookback As Integer, _
    ByVal fMinimumHump As Single _
    ) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Return PluginData("Higher Low Indicator", True, _
            New Single() {fSensitivity, nATRPeriods, fAnchor, nLookback, fMinimumHump})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Short side: same array as HigherLow_Long, and only the flag differs.
    ''' </summary>
    <Editor.COTLanguageFunctions, _
    Editor.CProperty("HLLH_Short", "OSARMSupport.CHigherLow", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function HigherLow_Short( _
    ByVal fSensitivity As Single, _
    ByVal nATRPeriods As Integer, _
    ByVal fAnchor As Single, _
    ByVal nLookback As Integer, _
    ByVal fMinimumHump As Single _
    ) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Return PluginData("Higher Low Indicator", False, _
            New Single() {fSensitivity, nATRPeriods, fAnchor, nLookback, fMinimumHump})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions, _
    Editor.CProperty("R2VRatio", "OSARMSupport.CR2VRatio", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function R2V( _
    ByVal nPeriods As Integer _
    ) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            ' A single slot, the period count, is sent with the flag set to False.
            Return PluginData("R2V Ratio", False, _
            New Single() {nPeriods})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function


    '----------------------------------------------------------------------------------------------------------------
    '
    ' OSARMSupport.dll
    '
    '----------------------------------------------------------------------------------------------------------------
    <Editor.COTLanguageFunctions, _
    Editor.CProperty("NNS_Long", "OSARMSupport.CIndicatorNNScore", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function NNS_Long( _
    ByVal nNNScoreID As Integer, _
    ByVal sStrategy As String _
    ) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' The score wrappers do not use PluginData. The numeric ID and the strategy name go to
            ' PluginAIScore, and the final True makes it return the long series.
            Return PluginAIScore("NN Score", _
            nNNScoreID, _
            sStrategy, _
            True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
    <Editor.COTLanguageFunctions, _
    Editor.CProperty("NNS_Short", "OSARMSupport.CIndicatorNNScore", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function NNS_Short( _
    ByVal nNNScoreID As Integer, _
    ByVal sStrategy As String _
    ) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Same plugin, ID and strategy as NNS_Long; False makes PluginAIScore return the short
            ' series instead.
            Return PluginAIScore("NN Score", _
            nNNScoreID, _
            sStrategy, _
            False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions, _
    Editor.CProperty("CBS_Long", "OSARMSupport.CIndicatorCBScore", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function CBS_Long( _
    ByVal nConsensusID As Integer, _
    ByVal sStrategy As String _
    ) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' The consensus ID goes into the same first numeric slot that NNS_Long uses for its
            ' score ID. Only the plugin name differs.
            Return PluginAIScore("CB Score", _
            nConsensusID, _
            sStrategy, _
            True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
    <Editor.COTLanguageFunctions, _
    Editor.CProperty("CBS_Short", "OSARMSupport.CIndicatorCBScore", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function CBS_Short( _
    ByVal nConsensusID As Integer, _
    ByVal sStrategy As String _
    ) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Short side of CB Score; it differs from CBS_Long only in the False flag.
            Return PluginAIScore("CB Score", _
            nConsensusID, _
            sStrategy, _
            False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions, _
    Editor.CProperty("GAR_Long", "OSARMSupport.CIndicatorGARules", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function GAR_Long( _
    ByVal nGASignalsID As Integer, _
    ByVal sStrategy As String _
    ) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' GA Rules uses the same two-slot layout, with the signals ID in numeric slot 0 and
            ' the strategy name in string slot 1.
            Return PluginAIScore("GA Rules", _
            nGASignalsID, _
            sStrategy, _
            True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
    <Editor.COTLanguageFunctions, _
    Editor.CProperty("GAR_Short", "OSARMSupport.CIndicatorGARules", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function GAR_Short( _
    ByVal nGASignalsID As Integer, _
    ByVal sStrategy As String _
    ) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Short side of GA Rules; it differs from GAR_Long only in the False flag.
            Return PluginAIScore("GA Rules", _
            nGASignalsID, _
            sStrategy, _
            False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions, _
    Editor.CProperty("GAV_Long", "OSARMSupport.CIndicatorGAValue", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function GAV_Long( _
    ByVal nStat As Integer, _
    ByVal nRule As Integer, _
    ByVal nGASignalsID As Integer, _
    ByVal sStrategy As String _
    ) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' GA Value needs four numeric slots, so it goes through PluginGAValue. That helper
            ' places stat, rule and signals ID ahead of the strategy slot.
            Return PluginGAValue("GA Value", _
            nStat, _
            nRule, _
            nGASignalsID, _
            sStrategy, _
            True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
    <Editor.COTLanguageFunctions, _
    Editor.CProperty("GAV_Short", "OSARMSupport.CIndicatorGAValue", "Plugins", "", _
    "", "", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function GAV_Short( _
    ByVal nStat As Integer, _
    ByVal nRule As Integer, _
    ByVal nGASignalsID As Integer, _
    ByVal sStrategy As String _
    ) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Short counterpart of GAV_Long; the same four values go through with False.
            Return PluginGAValue("GA Value", _
            nStat, _
            nRule, _
            nGASignalsID, _
            sStrategy, _
            False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------------------------

    Private Function PluginAIScore( _
    ByVal sIndicatorName As String, _
    ByVal nScoreID As Integer, _
    ByVal sStrategy As String, _
    ByVal bLong As Boolean _
    ) As Single()
        ' Builds a score plugin by display name, loads its numeric ID and strategy name, and runs
        ' it over the current SymbolData. It returns either the long or the short per-bar series.
        ' If the lookup or the data call fails, it sets the VBA failure flag and returns an
        ' all-zero array with one element per bar.
        Dim urLongs As Single()
        Dim urShorts As Single()
        Dim bActual As Boolean

        ' Two numeric slots: the score ID, then a zero placeholder at index 1. Index 1 is also the
        ' string slot that receives the strategy name below.
        Dim avParams(0 To 1) As Single
        Dim tiMain As CIndicatorBase
        Dim sClass As String

        avParams(0) = nScoreID
        avParams(1) = 0 'Reserving

        ' Only indicators registered under this display name can be built. An unknown name goes
        ' straight to the failure path.
        If (CLanguageLib.mcolIndicators.Contains(sIndicatorName)) Then

            sClass = CStr(CLanguageLib.mcolIndicators(sIndicatorName))
            ' DirectCast throws InvalidCastException if the created plottable is not a
            ' CIndicatorBase. That exception is not caught here; it reaches the calling wrapper's
            ' filter.
            tiMain = DirectCast(gdelCreatePlottable(sClass), CIndicatorBase)

            '
            ' Set the indicator params into the CIndicatorBase object.
            '
            For nIdx As Integer = 0 To tiMain.NumParameters - 1
                ' The loop is bounded by the plugin's NumParameters, not by the size of avParams.
                ' It therefore relies on the plugin declaring at most two parameters.
                tiMain.ParameterValue(nIdx) = CSng(avParams(nIdx))
            Next nIdx

            ' The strategy name goes into string slot 1, the same slot the numeric loop filled
            ' with the reserved zero.
            tiMain.ParameterValueString(1) = sStrategy

            ' Loading the strategy block returns an object, which may differ from the one passed
            ' in. tiMain is reassigned so that the data call below uses the returned instance.
            tiMain = DirectCast(gdelLoadPlottableStrategyBlock(tiMain), CIndicatorBase)

            ' A single GetEntryFilterData call fills both series for the current SymbolData, using
            ' a new CIndicatorLib. Its Boolean result alone decides between returning data and the
            ' failure path.
            If (tiMain.GetEntryFilterData(SymbolData, New OSIndi.CIndicatorLib, urLongs, urShorts, bActual)) Then

                ' Only the requested side is passed through CleanData and returned; the other
                ' series is dropped.
                If (bLong) Then
                    CleanData(urLongs)
                    Return urLongs
                Else
                    CleanData(urShorts)
                    Return urShorts
                End If

            End If
        End If

        ' Reached when the name is not registered or GetEntryFilterData returns False.
        _SetVBAFailure(True)
        If (bLong) Then
            ' ReDim creates a zero-filled Single array sized to the bar count. With NumRec = 500
            ' the caller gets indices 0 to 499, all 0. With NumRec = 0 the bounds 0 To -1 give an
            ' empty array.
            ReDim urLongs(0 To SymbolData.NumRec - 1)
            Return urLongs
        Else
            ReDim urShorts(0 To SymbolData.NumRec - 1)
            Return urShorts
        End If

    End Function
    Private Function PluginGAValue( _
    ByVal sIndicatorName As String, _
    ByVal nStat As Integer, _
    ByVal nRule As Integer, _
    ByVal nScoreID As Integer, _
    ByVal sStrategy As String, _
    ByVal bLong As Boolean _
    ) As Single()
        ' Same build-and-read sequence as PluginAIScore, but with four numeric slots so that a
        ' stat selector and a rule selector come before the signals ID.
        Dim urLongs As Single()
        Dim urShorts As Single()
        Dim bActual As Boolean

        Dim avParams(0 To 3) As Single
        Dim tiMain As CIndicatorBase
        Dim sClass As String

        ' Slots are stat, rule and signals ID, followed by a zero placeholder at index 3.
        avParams(0) = nStat
        avParams(1) = nRule
        avParams(2) = nScoreID
        avParams(3) = 0 'Reserving

        If (CLanguageLib.mcolIndicators.Contains(sIndicatorName)) Then

            sClass = CStr(CLanguageLib.mcolIndicators(sIndicatorName))
            tiMain = DirectCast(gdelCreatePlottable(sClass), CIndicatorBase)

            '
            ' Set the indicator params into the CIndicatorBase object.
            '
            For nIdx As Integer = 0 To tiMain.NumParameters - 1
                ' As in PluginAIScore, the loop runs to the plugin's NumParameters. It relies on
                ' the plugin declaring no more than four parameters, the length of avParams.
                tiMain.ParameterValue(nIdx) = CSng(avParams(nIdx))
            Next nIdx

            ' The strategy string goes into slot 3, matching the reserved zero. That is two
            ' positions later than in PluginAIScore, because of the two extra selectors.
            tiMain.ParameterValueString(3) = sStrategy

            ' The returned block replaces tiMain, as in PluginAIScore.
            tiMain = DirectCast(gdelLoadPlottableStrategyBlock(tiMain), CIndicatorBase)

            If (tiMain.GetEntryFilterData(SymbolData, New OSIndi.CIndicatorLib, urLongs, urShorts, bActual)) Then

                If (bLong) Then
                    CleanData(urLongs)
                    Return urLongs
                Else
                    CleanData(urShorts)
                    Return urShorts
                End If

            End If
        End If

        ' The failure path matches PluginAIScore: the VBA failure flag is set, and the requested
        ' side gets a zeroed array sized to SymbolData.NumRec.
        _SetVBAFailure(True)
        If (bLong) Then
            ReDim urLongs(0 To SymbolData.NumRec - 1)
            Return urLongs
        Else
            ReDim urShorts(0 To SymbolData.NumRec - 1)
            Return urShorts
        End If

    End Function

    '----------------------------------------------------------------------------------------------------------------

End Module
