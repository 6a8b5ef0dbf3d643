Imports System.Runtime.CompilerServices
Imports EldeLin
Imports OSUtility.CWindowAPI
Imports Editor
Imports Graphs
Imports EldeLin.modMain
Imports WidgetWindow
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Module _modIndicators

#Region "RSBoost"

    ''****************************************************************************************
    ''' <summary>Calculates the accumulation of the RS Boost indicator, which is 
    ''' the sum of the pos and negative correlation coefficients.</summary>
    ''' <param name="nLRPeriods">Number of bars used for the linear regression</param>
    ''' <param name="nAccPeriods">Number of bars used to combine the normalized data</param>
    ''' <param name="sRefSymbol">Symbol to use as the reference index</param>
    ''' <returns>A series</returns>
    ''' <remarks>
    ''' You can use this function to calculate the combined indicator of the RS Boost. 
    ''' The RS Boost is useful for measuring relative strength.
    ''' </remarks>
    ''' <category>RSBoost</category>
    <COTLanguageFunctions()> <CProperty("RSB_Acc", "OSATMRSBoost" & "." & "CRSBoostAcc", "Plugins", "", "", "", CProperty.enuLongsShorts.both)> _
    Public Function RSB_Acc_Acc(ByVal nLRPeriods As Integer, ByVal nAccPeriods As Integer, _
                              ByVal sRefSymbol As String) As Single()
        ' sErr is handed to the exception filter and then appended to the logged stack trace under
        ' the native exception heading.
        Dim sErr As String = String.Empty

        ' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers still
        ' describes the exception being filtered. Only exceptions for which FilterNativeException
        ' returns True are caught and logged here; any other passes on to the caller.
        Try

            ' RSB_Acc_Acc always asks for both, so the result is the per-bar sum of the long and
            ' short outputs of "RS Boost Accumulation".
            Return PluginDataRSBAcc("RS Boost Accumulation", nLRPeriods, nAccPeriods, sRefSymbol, CProperty.enuLongsShorts.both)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds the RS Boost series from the registered plugin indicator. It sets the numeric
    ''' parameters from afData and one string parameter, then returns the long output, the short
    ''' output or the two added together.
    ''' </summary>
    Private Function PluginDataRSBAcc(ByVal sIndicatorName As String, ByVal nLRPeriods As Integer, _
                                ByVal nAccPeriods As Integer, ByVal sRefSymbol As String, _
                                ByVal nWhich As CProperty.enuLongsShorts) As Single()
        Dim LongPartialData(), ShortPartialData() As Single, bRefreshAlways As Boolean
        ' The slot order follows the indicator's parameter order: linear regression bars,
        ' accumulation bars, then a numeric placeholder for the reference symbol, whose string is
        ' set below. The Integer counts widen to Single, which holds them exactly up to
        ' 16,777,216.
        Dim afData() As Single = {nLRPeriods, nAccPeriods, 0}
        ' mcolIndicators maps the display name to the version name that gdelCreatePlottable takes.
        ' An unregistered name goes straight to the fallback.
        If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
            Dim sVersionName As String = CStr(CLanguageLib.mcolIndicators.Item(sIndicatorName))
            Dim RSBoost As EldeLin.CIndicatorBase = CType(gdelCreatePlottable(sVersionName), EldeLin.CIndicatorBase)

            ' The loop copies afData by index, so the indicator must declare no more than three
            ' parameters. A fourth would read past the end of afData and throw.
            For nParam As Integer = 0 To RSBoost.NumParameters - 1
                RSBoost.ParameterValue(nParam) = afData(nParam)
            Next

            ' Parameter 2 is the reference symbol. Its string is set after the loop, which has
            ' already written 0 into the numeric value of the same slot.
            RSBoost.ParameterValueString(2) = sRefSymbol

            ' A False result leaves both partial arrays unused and falls through to the fallback.
            If RSBoost.GetEntryFilterData(SymbolData, New OSIndi.CIndicatorLib, LongPartialData, ShortPartialData, bRefreshAlways) Then
                ' nWhich picks the long series, the short series, or their per-bar sum.
                Select Case nWhich
                    Case CProperty.enuLongsShorts.Longs
                        OSIndi.CIndicatorLib.CleanData(LongPartialData)
                        Return LongPartialData
                    Case CProperty.enuLongsShorts.Shorts
                        OSIndi.CIndicatorLib.CleanData(ShortPartialData)
                        Return ShortPartialData
                    Case CProperty.enuLongsShorts.both
                        ' The total is sized from the long series, so the short series must be at
                        ' least as long. Each bar is long plus short, for example 0.75 + -0.25 =
                        ' 0.5.
                        Dim afTotal(LongPartialData.Length - 1) As Single
                        For nInstance As Integer = 0 To LongPartialData.Length - 1
                            afTotal(nInstance) = LongPartialData(nInstance) + ShortPartialData(nInstance)
                        Next
                        ' CleanData runs once on the sum rather than on each part before adding.
                        OSIndi.CIndicatorLib.CleanData(afTotal)
                        Return afTotal
                End Select
            End If
        End If

        ' This is reached when the indicator name is not registered, when GetEntryFilterData
        ' returns False, or when nWhich matches none of the three cases. The failure flag is set
        ' before the fallback series is returned.
        _SetVBAFailure(True)

        ' The fallback holds one element per record of SymbolData, all 0, so a caller reading by
        ' bar index gets zeros instead of an index error. LongPartialData is only reused here as
        ' the buffer.
        LongPartialData = New Single(SymbolData.NumRec - 1) {}
        Return LongPartialData
    End Function

#End Region

#Region "OS Options"

    ''****************************************************************************************
    ''' <summary>Calculates the Call Value (OSOptionSupportTwo plugin)</summary>
    ''' <returns>A series</returns>
    ''' <seealso>PutValue, CallOpenInterest, PutOpenInterest</seealso>
    ''' <category>OSOptionSupportTwo</category>
    <COTLanguageFunctions()> <CProperty("CALLVAL", "OSOptionSupportTwo" & "." _
        & "CCallValue", "Plugins", "", "Call Value", "", CProperty.enuLongsShorts.both)>
    Public Function CallValue(ByVal bInTheMoney As Boolean, ByVal nStrike As Integer, _
                                ByVal nExpiration As Integer, ByVal nRoll As Integer) As Single()
        Dim sErr As String = String.Empty
        Try
            ' In Visual Basic CSng(True) is -1 and CSng(False) is 0, so the plugin receives -1 for
            ' in the money. The order in-the-money, strike, expiration, roll must match the
            ' plugin's parameter order.
            Return PluginData("Call Value", True, New Single() {CSng(bInTheMoney), nStrike, nExpiration, nRoll})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Calculates the Theoretical Put value (OSOptionSupportTwo plugin)</summary>
    ''' <returns>A series</returns>
    ''' <seealso>TheoreticalCall, ImpliedVolatility, HistoricalVolatility</seealso>
    ''' <category>OSOptionSupportTwo</category>
    <COTLanguageFunctions()> <CProperty("PUTTH", "OSOptionSupportTwo" & "." & "CTheoreticalPut", "Plugins", "", "Theoretical Put", "", CProperty.enuLongsShorts.both)> _
    Public Function TheoreticalPut(ByVal nDaysToExpiration As Integer) As Single()
        Dim sErr As String = String.Empty
        Try
            ' Days to expiration is the only parameter. TheoreticalCall passes the same value to
            ' "Theoretical Call".
            Return PluginData("Theoretical Put", True, New Single() {nDaysToExpiration})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Calculates the Theoretical Call value (OSOptionSupportTwo plugin)</summary>
    ''' <returns>A series</returns>
    ''' <seealso>TheoreticalPut, ImpliedVolatility, HistoricalVolatility</seealso>
    ''' <category>OSOptionSupportTwo</category>
    <COTLanguageFunctions()> <CProperty("CALLTH", "OSOptionSupportTwo" & "." & "CTheoreticalCall", "Plugins", "", "Theoretical Call", "", CProperty.enuLongsShorts.both)> _
    Public Function TheoreticalCall(ByVal nDaysToExpiration As Integer) As Single()
        Dim sErr As String = String.Empty
        Try
            ' This mirrors TheoreticalPut, with the call indicator name.
            Return PluginData("Theoretical Call", True, New Single() {nDaysToExpiration})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Calculates the Put Value (OSOptionSupportTwo plugin)</summary>
    ''' <returns>A series</returns>
    ''' <seealso>CallValue, CallOpenInterest, PutOpenInterest</seealso>
    ''' <category>OSOptionSupportTwo</category>
    <COTLanguageFunctions()> <CProperty("PUTVAL", "OSOptionSupportTwo" & "." & "CPutValue", "Plugins", "", "Put Value", "", CProperty.enuLongsShorts.both)> _
    Public Function PutValue(ByVal bInTheMoney As Boolean, ByVal nStrike As Integer, _
                            ByVal nExpiration As Integer, ByVal nRoll As Integer) As Single()
        Dim sErr As String = String.Empty
        Try
            ' This sends the same four values in the same order as CallValue; only the indicator
            ' name differs.
            Return PluginData("Put Value", True, New Single() {CSng(bInTheMoney), nStrike, nExpiration, nRoll})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Calculates the Implied Volatility (OSOptionSupportTwo plugin)</summary>
    ''' <returns>A series</returns>
    ''' <seealso>TheoreticalCall, HistoricalVolatility</seealso>
    ''' <category>OSOptionSupportTwo</category>
    <COTLanguageFunctions()> <CProperty("IMPVOL", "OSOptionSupportTwo" & "." & "CImpliedVolatility", "Plugins", "", "Implied Volatility", "", CProperty.enuLongsShorts.both)> _
    Public Function ImpliedVolatility() As Single()
        Dim sErr As String = String.Empty
        Try
            ' No parameters are passed. The same holds for the other option series here that take
            ' no arguments.
            Return PluginData("Implied Volatility", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Calculates the Historical Volatility (OSOptionSupportTwo plugin)</summary>
    ''' <returns>A series</returns>
    ''' <seealso>ImpliedVolatility, TheoreticalCall</seealso>
    ''' <category>OSOptionSupportTwo</category>
    <COTLanguageFunctions()> <CProperty("HISTVOL", "OSOptionSupportTwo" & "." & _
        "CHistoricalVolatility", "Plugins", "", "Historical Volatility", "", _
        CProperty.enuLongsShorts.both)> _
    Public Function HistoricalVolatility() As Single()
        Dim sErr As String = String.Empty
        Try
            Return PluginData("Historical Volatility", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Provides the number of Call contracts traded for the period (OSOptionSupportTwo plugin)</summary>
    ''' <returns>A series</returns>
    ''' <seealso>PutVolume, CallOpenInterest, PutOpenInterest</seealso>
    ''' <category>OSOptionSupportTwo</category>
    <COTLanguageFunctions()> <CProperty("CALLV", "OSOptionSupportTwo" & "." & "CCallVolume", "Plugins", "", "Call Volume", "", CProperty.enuLongsShorts.both)> _
    Public Function CallVolume() As Single()
        Dim sErr As String = String.Empty
        Try
            Return PluginData("Call Volume", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Provides the number of Put contracts traded for the period (OSOptionSupportTwo plugin)</summary>
    ''' <returns>A series</returns>
    ''' <seealso>CallVolume, CallOpenInterest, PutOpenInterest</seealso>
    ''' <category>OSOptionSupportTwo</category>
    <COTLanguageFunctions()> <CProperty("PUTV", "OSOptionSupportTwo" & "." & "CPutVolume", "Plugins", "", "Put Volume", "", CProperty.enuLongsShorts.both)> _
    Public Function PutVolume() As Single()
        Dim sErr As String = String.Empty
        Try
            Return PluginData("Put Volume", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Provides the Open Interest of Call contracts (OSOptionSupportTwo plugin)</summary>
    ''' <returns>A series</returns>
    ''' <seealso>PutOpenInterest, CallValue, PutValue</seealso>
    ''' <category>OSOptionSupportTwo</category>
    <COTLanguageFunctions()> <CProperty("CALLOI", "OSOptionSupportTwo" & "." & "CCallOI", "Plugins", "", "Call Open Interest", "", CProperty.enuLongsShorts.both)> _
    Public Function CallOpenInterest() As Single()
        Dim sErr As String = String.Empty
        Try
            Return PluginData("Call Open Interest", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Provides the Open Interest of Put contracts (OSOptionSupportTwo plugin)</summary>
    ''' <returns>A series</returns>
    ''' <seealso>CallOpenInterest, CallValue, PutValue</seealso>
    ''' <category>OSOptionSupportTwo</category>
    <COTLanguageFunctions()> <CProperty("PUTOI", "OSOptionSupportTwo" & "." & "CPutOI", "Plugins", "", "Put Open Interest", "", CProperty.enuLongsShorts.both)> _
    Public Function PutOpenInterest() As Single()
        Dim sErr As String = String.Empty
        Try
            Return PluginData("Put Open Interest", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Calculates the Put/Call Ratio (OSOptionSupportTwo plugin)</summary>
    ''' <returns>A series</returns>
    ''' <remarks>This function computes the put call ratio</remarks>
    ''' <seealso>CallVolume, PutVolume</seealso>
    ''' <category>OSOptionSupportTwo</category>
    <COTLanguageFunctions()> <CProperty("PCRATIO", "OSOptionSupportTwo" & "." & _
        "CPutCallRatio", "Plugins", "", "Put Call Ratio", "", CProperty.enuLongsShorts.both)> _
    Public Function PutCallRatio() As Single()
        Dim sErr As String = String.Empty
        Try
            ' The ratio is taken from the plugin as its own series; nothing here divides PutVolume
            ' by CallVolume.
            Return PluginData("Put Call Ratio", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function

#End Region

#Region "OS Advanced Cycle Trader"

    ''*******************************************************************************
    ''' <summary>Calculates the Adaptive Average Directional Index</summary>
    ''' <param name="nMinPeriods">Minimum number of cycle periods to use</param>
    ''' <param name="nMaxPeriods">Maximum number of cycle periods to use</param>
    ''' <returns>A series</returns>
    ''' <seealso>MMI</seealso>
    ''' <category>OS Adaptive Cycle Trader</category>
    <COTLanguageFunctions()> <CProperty("AADX", "OSAdvancedCycleTrader" & "." & "CAdaptADX", "Plugins", "", "", "", CProperty.enuLongsShorts.both)> _
    Public Function AADX(ByVal nMinPeriods As Integer, _
                             ByVal nMaxPeriods As Integer) As Single()
        Dim sErr As String = String.Empty
        Try
            ' The values go minimum then maximum cycle periods, the order also used by ACCI, ARSI,
            ' both ABOL functions and MMI.
            Return PluginData("Adaptive ADX", True, New Single() {nMinPeriods, nMaxPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function

    ''****************************************************************************************
    ''' <summary>Calculates the upper value of an adaptive Bollinger band.</summary>
    ''' <param name="nMinPeriods">Minimum number of cycle periods to use</param>
    ''' <param name="nMaxPeriods">Maximum number of cycle periods to use</param>
    ''' <param name="fDeviation">Deviation</param>
    ''' <returns>A series</returns>
    ''' <seealso>ABOL_Lower, ACCI, ARSI</seealso>
    ''' <category>OS Adaptive Cycle Trader indicators</category>
    <COTLanguageFunctions()> <CProperty("ABOL_Upper", "OSAdvancedCycleTrader" & "." & _
        "CAdaptBollingerBands", "Plugins", "", "", "", CProperty.enuLongsShorts.Longs)> _
    Public Function ABOL_Upper(ByVal nMinPeriods As Integer, _
                            ByVal nMaxPeriods As Integer, _
                            ByVal fDeviation As Single) As Single()
        Dim sErr As String = String.Empty
        Try
            ' ABOL_Upper and ABOL_Lower send the same indicator name and parameters and differ
            ' only in this flag, True here and False in ABOL_Lower. Their attributes likewise mark
            ' them as longs and shorts.
            Return PluginData("Adaptive Bollinger Bands", True, New Single() _
            {nMinPeriods, nMaxPeriods, fDeviation})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Calculates the lower value of an adaptive Bollinger band</summary>
    ''' <param name="nMinPeriods">Minimum number of Cycle Periods to use</param>
    ''' <param name="nMaxPeriods">Maximum number of Cycle Periods to use</param>
    ''' <param name="fDeviation">Deviation</param>
    ''' <returns>A series</returns>
    ''' <seealso>ABOL_Upper, ACCI, ARSI</seealso>
    ''' <category>OS Adaptive Cycle Trader indicators</category>
    <COTLanguageFunctions()> <CProperty("ABOL_Lower", "OSAdvancedCycleTrader" & "." & _
        "CAdaptBollingerBands", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function ABOL_Lower(ByVal nMinPeriods As Integer, _
                            ByVal nMaxPeriods As Integer, _
                            ByVal fDeviation As Single) As Single()
        Dim sErr As String = String.Empty
        Try
            ' False here, against True in ABOL_Upper, is the only difference in the request for
            ' "Adaptive Bollinger Bands".
            Return PluginData("Adaptive Bollinger Bands", False, _
                New Single() {nMinPeriods, nMaxPeriods, fDeviation})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Calculates the adaptive Commodity Channel Index</summary>
    ''' <param name="nMinPeriods">Minimum number of cycle periods to use</param>
    ''' <param name="nMaxPeriods">Maximum number of cycle periods to use</param>
    ''' <returns>A series</returns>
    ''' <seealso>ABOL_Upper, ABOL_Lower, ARSI</seealso>
    ''' <category>OS Adaptive Cycle Trader indicators</category>
    <COTLanguageFunctions()> <CProperty("ACCI", "OSAdvancedCycleTrader" & "." & _
        "CAdaptCCI", "Plugins", "", "", "", CProperty.enuLongsShorts.both)> _
    Public Function ACCI(ByVal nMinPeriods As Integer, _
                            ByVal nMaxPeriods As Integer) As Single()
        Dim sErr As String = String.Empty
        Try
            Return PluginData("Adaptive CCI", True, New Single() {nMinPeriods, nMaxPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function

    ''****************************************************************************************
    ''' <summary>Calculates the adaptive Relative Strength Index</summary>
    ''' <param name="nMinPeriods">Minimum number of cycle periods to use</param>
    ''' <param name="nMaxPeriods">Maximum number of cycle periods to use</param>
    ''' <returns>A series</returns>
    ''' <seealso>AADX, ACCI, MMI</seealso>
    ''' <category>OS Adaptive Cycle Trader indicators</category>
    <COTLanguageFunctions()> <CProperty("ARSI", "OSAdvancedCycleTrader" & "." & _
        "CAdaptRelStrengthIndex", "Plugins", "", "", "", CProperty.enuLongsShorts.both)> _
    Public Function ARSI(ByVal nMinPeriods As Integer, _
                         ByVal nMaxPeriods As Integer) As Single()
        Dim sErr As String = String.Empty
        Try
            Return PluginData("Adaptive RSI", True, New Single() {nMinPeriods, nMaxPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>Calculates the Market Mode (index)</summary>
    ''' <param name="nMinPeriods">Minimum number of cycle periods to use</param>
    ''' <param name="nMaxPeriods">Maximum number of cycle periods to use</param>
    ''' <param name="fTrendLevel">Trend Level</param>
    ''' <param name="nSmoothing">The number of bars used for smoothing</param>
    ''' <returns>A series</returns>
    ''' <seealso>AADX</seealso>
    ''' <category>OS Adaptive Cycle Trader indicators</category>
    <COTLanguageFunctions()> <CProperty("MMI", "OSAdvancedCycleTrader" & "." & _
        "CMarketMode", "Plugins", "", "", "", CProperty.enuLongsShorts.both)> _
    Public Function MMI(ByVal nMinPeriods As Integer, _
                         ByVal nMaxPeriods As Integer, _
                         ByVal fTrendLevel As Single, _
                         ByVal nSmoothing As Integer) As Single()
        Dim sErr As String = String.Empty
        Try
            ' The four values go min periods, max periods, trend level, smoothing. The Integer
            ' smoothing count widens to Single.
            Return PluginData("Market Mode", True, New Single() {nMinPeriods, _
                nMaxPeriods, fTrendLevel, nSmoothing})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function

    ''****************************************************************************************
    ''' <summary>Spectrum Indicator (OS advanced cycle trader library)</summary>
    ''' <param name="nPeriods">The number of bars used for the calculation</param>
    ''' <param name="nMaxCycles">The maximum number of cycles</param>
    ''' <returns>A series</returns>
    ''' <category>Other Indicators</category>
    <COTLanguageFunctions()> <CProperty("SPECTRUM", "OSAdvancedCycleTrader" & "." & _
    "CSpectrumIndicator", "Plugins", "", "", "", CProperty.enuLongsShorts.both)> _
    Public Function SPECTRUM(ByVal nPeriods As Integer, ByVal nMaxCycles As Integer) As Single()
        Dim sErr As String = String.Empty
        Try
            ' The values go bar count, then maximum cycles.
            Return PluginData("Spectrum", True, New Single() {nPeriods, nMaxCycles})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function

#End Region

#Region "OS Top Gun Training"

    ''****************************************************************************************
    ''' <summary>MFLO indicator (OS Top Gun Training library)</summary>
    ''' <param name="nPeriods">The number of bars used for the calculation</param>
    ''' <returns>A series</returns>
    ''' <category>OS Top Gun Training Indicators</category>
    <COTLanguageFunctions()> <CProperty("MFLO", "BradaTor" & "." & "CMFLO", "Plugins", "", "", "", CProperty.enuLongsShorts.both)> _
    Public Function MFLO(ByVal nPeriods As Integer) As Single()
        Dim sErr As String = String.Empty
        Try
            Return PluginData("MFLO", True, New Single() {nPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function

#End Region

#Region "OTU Patterns 101"

    ''****************************************************************************************
    ''' <summary>Support Reversal Breakouts 
    ''' (OTU Patterns 101 Library)</summary>
    ''' <param name="nPeriods">The number of bars used to plot the previous support.</param>
    ''' <param name="fDivisor">The support level divisor used to scout breakouts.</param>
    ''' <returns>Price Series</returns>
    ''' <category>OTU Patterns 101</category>
    <COTLanguageFunctions()> <CProperty("SRBreak", "OSOTUPatterns101" & "." & "COTUSRBreak", "Plugins", "", "", "", CProperty.enuLongsShorts.both)> _
    Public Function SRBreak(ByVal nPeriods As Integer, ByVal fDivisor As Single) As Single()
        Dim sErr As String = String.Empty
        Try
            ' The values go bar count, then divisor, the same order the one-argument overload
            ' uses.
            Return PluginData("SRBreak", True, New Single() {nPeriods, fDivisor})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''' <summary>
    ''' Both overloads carry the same attribute and script name and differ only in whether the
    ''' divisor is supplied.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("SRBreak", "OSOTUPatterns101" & "." & "COTUSRBreak", "Plugins", "", "", "", CProperty.enuLongsShorts.both)> _
    Public Function SRBreak(ByVal nPeriods As Integer) As Single()
        Dim sErr As String = String.Empty
        Try
            ' This overload fixes the divisor at 4, so SRBreak(n) returns the same series as
            ' SRBreak(n, 4).
            Return PluginData("SRBreak", True, New Single() {nPeriods, 4})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function

#End Region

#Region "OS Gap Trader Plugins"

    ''****************************************************************************************
    ''' <summary>OTU Gap Distance Plugin</summary>
    ''' <returns>A series</returns>
    ''' <seealso>GapSize</seealso>
    ''' <category>OS Gap Trader Plugin Series</category>
    <COTLanguageFunctions()> <CProperty("GAP_DIST", "OSGapTrader" & "." & "CIndicatorGapDistance", _
        "Plugins", "", "", "", CProperty.enuLongsShorts.both)> _
    Public Function GapDistance() As Single()
        Dim sErr As String = String.Empty
        Try
            ' The gap series pass False, where the option and cycle wrappers pass True.
            Return PluginData("Gap Distance", False, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>OTU Gap Size Plugin</summary>
    ''' <returns>A series</returns>
    ''' <seealso>GapDistance</seealso>
    ''' <category>OS Gap Trader Plugin Series</category>
    <COTLanguageFunctions()> <CProperty("GAP_SIZE", "OSGapTrader" & "." & "CIndicatorGapSize", _
        "Plugins", "", "", "", CProperty.enuLongsShorts.both)> _
    Public Function GapSize() As Single()
        Dim sErr As String = String.Empty
        Try
            ' Like GapDistance, this sends an empty parameter array with the False flag.
            Return PluginData("Gap Size", False, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function
    ''****************************************************************************************
    ''' <summary>OTU Gap Fill Level Plugin</summary>
    ''' <param name="fPartialPercentage">Partial percentage</param>
    ''' <returns>A series</returns>
    ''' <seealso>GapDistance, GapSize</seealso>
    ''' <category>OS Gap Trader Plugin Series</category>
    <COTLanguageFunctions()> <CProperty("GAP_FL", "OSGapTrader" & "." & "CIndicatorGapFillLevel", _
        "Plugins", "", "", "", CProperty.enuLongsShorts.both)> _
    Public Function GapFillLevel(ByVal fPartialPercentage As Single) As Single()
        Dim sErr As String = String.Empty
        Try
            ' The partial percentage is the only parameter; GapDistance and GapSize pass none.
            Return PluginData("Gap Fill Level", False, New Single() {fPartialPercentage})
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErr)
            'Log error
            modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErr, False)
        End Try
    End Function

#End Region


End Module
