' Exposes indicator and vector functions to the scripting language, each returning a Single array
' with one value per bar. Most functions come in pairs: an overload taking only parameters reads
' the current symbol's arrays from SymbolData and hands them to an overload taking explicit
' arrays. That overload calls moIndicators over the whole input, from index 0 to its length, and
' checks the result. Where a result is checked and fails, the function calls _SetVBAFailure(True)
' and returns a zero-filled array sized to the bar count, so the caller still gets a series of the
' expected length. The futures-only functions go through module-level seasonality and COT objects,
' and the market breadth functions pad the result to SymbolData.NumRec.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Runtime.InteropServices

Imports EldeLin
Imports EldeLin.CPlottableBase
Imports EldeLin.CIndicatorLibBase
Imports EldeLin.modGlobal
Imports Editor
Imports OSIndi
Imports OSUtility.COLORREF
Imports OSUtility.CUtility

Partial Public Module _modIndicators

#Region "Member Variables"

#End Region


#Region "Properties"


    ''' <summary>
    ''' Overload for the current symbol: takes only the period and supplies the close and volume
    ''' series itself. The array overload below carries the same attribute.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("VPTR", "OSIndi.CVolPriceTrend", "Indicator", "", "", "C,V", CProperty.enuLongsShorts.Both)> _
    Public Function VolumePriceTrend(ByVal nPeriods As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.VolumePriceTrend"
        ' Passed to the exception filter; its value is appended to the logged text under the
        ' native exception heading.
        Dim sUserData As String = String.Empty
        
        Try
                    
            ' All the work, including the failure flag and the zero-filled fallback, happens in
            ' the array overload, so this wrapper adds only its own exception logging.
            Return VolumePriceTrend(SymbolData.ArrClose, SymbolData.ArrVolume, nPeriods)
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ' The When filter runs before the stack unwinds, which is why
            ' Marshal.GetExceptionPointers can still describe the native exception. If the filter
            ' returns False, the exception is not caught here and reaches the caller. After
            ' logging, control falls off the end of the function, so the caller gets Nothing
            ' rather than an array.
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Computes the volume price trend over every bar of afClose and afVolume through
    ''' moIndicators.indVolumePriceTrend. afRetVal is declared empty and only gets its contents from
    ''' that call.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("VPTR", "OSIndi.CVolPriceTrend", "Indicator", "", "", "C,V", CProperty.enuLongsShorts.Both)> _
    Public Function VolumePriceTrend(ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.VolumePriceTrend"
        Dim sUserData As String = String.Empty
        
        Try
            ' A start of 0 and a stop equal to the element count, not the last index, ask for the
            ' whole series.
            Dim nStartPeriod As Integer = 0
            ' afClose alone sets the range end, and it also sets the fallback length below;
            ' afVolume is passed as is.
            Dim nStopPeriod As Integer = afClose.Length
            
            Dim afRetVal() As Single
            ' A True return means the computation ran. The result still goes through
            ' CIndicatorLib.CleanData, and a False from that also raises the failure flag, while
            ' the computed array is returned anyway.
            If moIndicators.indVolumePriceTrend(nStartPeriod, nStopPeriod, afClose, afVolume, nPeriods, afRetVal) Then
                If (Not CIndicatorLib.CleanData(afRetVal)) Then _SetVBAFailure(True)
        
            Else
                _SetVBAFailure(True)
                
                ' ReDim on a Single array yields zeros, so with 250 closes the caller gets 250
                ' zeros (indexes 0 to 249) instead of Nothing. This keeps the output aligned bar
                ' for bar with the input.
                ReDim afRetVal(afClose.Length - 1)
            End If
            
            Return afRetVal
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
 
    
    ''' <summary>
    ''' Parameterless form for the current symbol, built from its high, low and close series.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("WCLOSE", "OSIndi.CWeightedClose", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> _
    Public Function WeightedClose() As Single()
    
        Const ksMODULENAME As String = "_modIndicators.WeightedClose"
        Dim sUserData As String = String.Empty
        
        Try
  
            Return WeightedClose(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose)

        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Same flow as VolumePriceTrend, but with three price inputs and no period.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("WCLOSE", "OSIndi.CWeightedClose", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> _
    Public Function WeightedClose(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.WeightedClose"
        Dim sUserData As String = String.Empty
        
        Try
            Dim nStartPeriod As Integer = 0
            ' afHigh alone sets both the range end and the fallback length; afLow and afClose are
            ' passed through untouched.
            Dim nStopPeriod As Integer = afHigh.Length
            
            Dim afRetVal() As Single
            ' On success the filled afRetVal is checked by CleanData. A False from CleanData flags
            ' failure but keeps the computed values.
            If moIndicators.indWeightedClose(nStartPeriod, nStopPeriod, afHigh, afLow, afClose, afRetVal) Then
                If (Not CIndicatorLib.CleanData(afRetVal)) Then _SetVBAFailure(True)
                
            Else
                _SetVBAFailure(True)
                
                ' With 120 highs this yields 120 zeros, so a failed weighted close still lines up
                ' with the price bars.
                ReDim afRetVal(afHigh.Length - 1)
            End If
            
            Return afRetVal
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Current-symbol form: reads high, low and close from SymbolData and passes nPeriods through
    ''' unchanged.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("ATR", "OSIndi.CWildersVolatility", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> _
    Public Function WildersVolatility(ByVal nPeriods As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.WildersVolatility"
        Dim sUserData As String = String.Empty
        
        Try
  
            ' Any exception inside the array overload is handled there first. This catch sees only
            ' exceptions raised while reading SymbolData or making the call.
            Return WildersVolatility(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)
       
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Runs indWildersVolatility over the full length of afHigh with nPeriods and returns one value
    ''' per high.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("ATR", "OSIndi.CWildersVolatility", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> _
    Public Function WildersVolatility(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.WildersVolatility"
        Dim sUserData As String = String.Empty
        
        Try
            Dim nStartPeriod As Integer = 0
            Dim nStopPeriod As Integer = afHigh.Length
            
            Dim afRetVal() As Single
            ' Success and failure are told apart only by the Boolean result. The array in afRetVal
            ' is trusted to exist whenever it is True, since CleanData receives it directly.
            If moIndicators.indWildersVolatility(nStartPeriod, nStopPeriod, afHigh, afLow, afClose, nPeriods, afRetVal) Then
                If (Not CIndicatorLib.CleanData(afRetVal)) Then _SetVBAFailure(True)
                
            Else
                _SetVBAFailure(True)
                
                ' Fallback for a False result: zeros sized to afHigh, plus the failure flag
                ' already set on the line above.
                ReDim afRetVal(afHigh.Length - 1)
            End If
            
            Return afRetVal
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Current-symbol form of the percent R calculation, using the high, low and close series with
    ''' the given period.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("WILR", "OSIndi.CWILLR", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> _
    Public Function WilliamsPercentR(ByVal nPeriods As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.WilliamsPercentR"
        Dim sUserData As String = String.Empty
        
        Try
 
            Return WilliamsPercentR(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Computes the series through moIndicators.indWillR over all bars of afHigh.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("WILR", "OSIndi.CWILLR", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> _
    Public Function WilliamsPercentR(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.WilliamsPercentR"
        Dim sUserData As String = String.Empty
        
        Try
            Dim nStartPeriod As Integer = 0
            Dim nStopPeriod As Integer = afHigh.Length
            
            Dim afRetVal() As Single
            ' The period is passed after the three price arrays, matching the order indWillR takes
            ' them in.
            If moIndicators.indWillR(nStartPeriod, nStopPeriod, afHigh, afLow, afClose, nPeriods, afRetVal) Then
                If (Not CIndicatorLib.CleanData(afRetVal)) Then _SetVBAFailure(True)
                
            Else
                _SetVBAFailure(True)
                
                ' Zero-filled result sized to afHigh, so a failed run with 60 bars returns 60
                ' zeros rather than an empty or missing array.
                ReDim afRetVal(afHigh.Length - 1)
            End If
            
            Return afRetVal
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
#End Region


#Region "Vector functions"
    
    
    ''' <summary>
    ''' Moving maximum over the current symbol's highs, looking back nDaysBack bars.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("MAX", "", "Indicator", "250", "", "H", CProperty.enuLongsShorts.Both)> _
    Public Function Maximum(ByVal nDaysBack As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.Maximum"
        Dim sUserData As String = String.Empty
        
        Try
                    
            ' Only the high series is used; for a maximum of another series, call the array
            ' overload directly.
            Return Maximum(SymbolData.ArrHigh, nDaysBack)
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Unlike the indicator wrappers above, indMovingMaximum returns the array itself, and Nothing
    ''' is the failure signal instead of a False return.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("MAX", "", "Indicator", "250", "", "H", CProperty.enuLongsShorts.Both)> _
    Public Function Maximum(ByVal afData() As Single, ByVal nDaysBack As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.Maximum"
        Dim sUserData As String = String.Empty
        
        Try
            Dim afReturn() As Single
            
            Dim nStartPeriod As Integer = 0
            Dim nStopPeriod As Integer = afData.Length
            
            ' The look-back comes before the data array in this call, the reverse of the order in
            ' the wrapper's own parameter list.
            afReturn = moIndicators.indMovingMaximum(nStartPeriod, nStopPeriod, nDaysBack, afData)
            
            ' Nothing means no result was produced: the function builds the zero-filled fallback
            ' and raises the failure flag.
            If (afReturn Is Nothing) Then
                ' For afData of length 40 this gives indexes 0 to 39, all zero.
                ReDim afReturn(afData.Length - 1)
                _SetVBAFailure(True)
            Else
                ' A non-Nothing result is still passed through CleanData, and a False there flags
                ' failure without discarding the values.
                If (Not CIndicatorLib.CleanData(afReturn)) Then _SetVBAFailure(True)
            End If
                
            Return afReturn
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Moving minimum over the current symbol's lows, looking back nDaysBack bars.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("MIN", "", "Indicator", "250", "", "L", CProperty.enuLongsShorts.Both)> _
    Public Function Minimum(ByVal nDaysBack As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.Minimum"
        Dim sUserData As String = String.Empty
        
        Try
  
            ' Only the low series is used here; other series go through the array overload.
            Return Minimum(SymbolData.ArrLow, nDaysBack)
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Mirror of Maximum using indMovingMinimum, with Nothing again marking failure.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("MIN", "", "Indicator", "250", "", "L", CProperty.enuLongsShorts.Both)> _
    Public Function Minimum(ByVal afData() As Single, ByVal nDaysBack As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.Minimum"
        Dim sUserData As String = String.Empty
        
        Try
            Dim afReturn() As Single
            
            Dim nStartPeriod As Integer = 0
            Dim nStopPeriod As Integer = afData.Length
            
            ' Covers the full range from 0 to the element count of afData.
            afReturn = moIndicators.indMovingMinimum(nStartPeriod, nStopPeriod, nDaysBack, afData)
            
            If (afReturn Is Nothing) Then
                ' The flag is set before the fallback is built; the two steps are independent, so
                ' their order has no effect.
                _SetVBAFailure(True)
                
                ReDim afReturn(afData.Length - 1)
            Else
                
                ' Same post-check as Maximum: a False from CleanData flags failure but the
                ' computed minima are returned.
                If (Not CIndicatorLib.CleanData(afReturn)) Then _SetVBAFailure(True)
            End If
            
            Return afReturn
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Simple moving average of the current symbol's closes. Unlike the other pairs in this module,
    ''' this pair is tagged with enuLongsShorts.NONE rather than Both.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("AVG", "OSIndi.CSimpleMovAvg", "Indicator", "", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function Average(ByVal nDaysBack As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.Average"
        Dim sUserData As String = String.Empty
        
        Try
      
            ' Close series only; averages of other series go through the array overload.
            Return Average(SymbolData.ArrClose, nDaysBack)
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    <COTLanguageFunctions(), CProperty("AVG", "OSIndi.CSimpleMovAvg", "Indicator", "", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function Average(ByVal afData() As Single, ByVal nDaysBack As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.Average"
        Dim sUserData As String = String.Empty
        
        Try
            ' This overload adds no failure flag and no zero-filled fallback of its own. Whatever
            ' MovingAverageSimple returns goes straight back to the caller.
            Return MovingAverageSimple(afData, nDaysBack)
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Returns the seasonal average series for the current symbol from the module-level
    ''' moSeasonality object. It takes no parameters and has no array overload.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("SEAFUT", "OSIndi.CSeasonalityIndicator", "Indicator", "", "", "", CProperty.enuLongsShorts.Both)> _
    Public Function SeasonalityFutures() As Single()
    
        Const ksMODULENAME As String = "_modIndicators.SeasonalityFutures"
        Dim sUserData As String = String.Empty
        
        Try
            ' Only this array is returned. The standard deviation array and bTargetIsFastest are
            ' filled only because GetEntryFilterData takes them, and are not read afterwards.
            Dim afSeasonalityAvg() As Single
            Dim afSeasonalityStdDev() As Single
            Dim bTargetIsFastest As Boolean

            ' OrElse short-circuits, so for a symbol that is not a future, GetEntryFilterData is
            ' never called and the function goes straight to the failure branch.
            If (SymbolData.SymbolType <> enuSymbolType.enuSymbolTypeFuture OrElse _
                        Not moSeasonality.GetEntryFilterData(SymbolData, moIndicators, afSeasonalityAvg, afSeasonalityStdDev, bTargetIsFastest)) _
            Then
                _SetVBAFailure(True)
                
                ' The fallback is sized from SymbolData.ArrHigh, so a non-future with 300 bars
                ' gets 300 zeros.
                ReDim afSeasonalityAvg(SymbolData.ArrHigh.Length - 1)
            Else
                ' CleanData's Boolean result is ignored here, so unlike the indicator wrappers,
                ' its outcome never sets the failure flag.
                CIndicatorLib.CleanData(afSeasonalityAvg)
            End If
            
            Return afSeasonalityAvg
          
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
#End Region
#Region "CFTC"
    
    
    ''' <summary>
    ''' COT index for the current futures symbol, computed by the module-level moCOTIndex object
    ''' with a caller-chosen period.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("COT_INDEX", "OSIndi.CCOTIndex", "Indicator", "", "", "", CProperty.enuLongsShorts.Both)> _
    Public Function COTIndex(ByVal nPeriods As Integer) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.COTIndex"
        Dim sUserData As String = String.Empty
        
        Try
            
            ' The period is written into the shared moCOTIndex before any data is requested, so
            ' this call computes with nPeriods. The value stays on the object for any later use of
            ' moCOTIndex.
            moCOTIndex.ParameterValue(0) = nPeriods
            
            Dim afCOTIndex() As Single
            ' Filled by GetEntryFilterData alongside the index but not used afterwards; the name
            ' is shared with the seasonality function even though the data here comes from
            ' moCOTIndex.
            Dim afSeasonalityStdDev() As Single
            Dim bTargetIsFastest As Boolean

            ' Non-futures skip the data request entirely because of OrElse and fall into the
            ' failure branch.
            If (SymbolData.SymbolType <> enuSymbolType.enuSymbolTypeFuture OrElse _
                        Not moCOTIndex.GetEntryFilterData(SymbolData, moIndicators, afCOTIndex, afSeasonalityStdDev, bTargetIsFastest)) _
            Then
                _SetVBAFailure(True)
                
                ' Sized from the high series, matching the fallback in SeasonalityFutures.
                ReDim afCOTIndex(SymbolData.ArrHigh.Length - 1)
            Else
                ' As in SeasonalityFutures, the result of CleanData does not affect the failure
                ' flag.
                CIndicatorLib.CleanData(afCOTIndex)
            End If
            
            Return afCOTIndex
          
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Net long positions for the current futures symbol, taken from the module-level moNetLongs
    ''' object. Unlike COTIndex, no parameter is set on it first, so it uses whatever state that
    ''' object already holds.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("COT_NET", "OSIndi.CCOTNetLongs", "Indicator", "", "", "", CProperty.enuLongsShorts.Both)> _
    Public Function COTNetLongs() As Single()
    
        Const ksMODULENAME As String = "_modIndicators.COTNetLongs"
        Dim sUserData As String = String.Empty
        
        Try
            Dim afNetLongs() As Single
            
            Dim afSeasonalityStdDev() As Single
            Dim bTargetIsFastest As Boolean

            ' Same gate as the other COT and seasonality functions: the symbol must be a future
            ' and GetEntryFilterData must return True.
            If (SymbolData.SymbolType <> enuSymbolType.enuSymbolTypeFuture OrElse _
                        Not moNetLongs.GetEntryFilterData(SymbolData, moIndicators, afNetLongs, afSeasonalityStdDev, bTargetIsFastest)) _
            Then
                _SetVBAFailure(True)
                
                ' Failure gives one zero per high bar of the current symbol.
                ReDim afNetLongs(SymbolData.ArrHigh.Length - 1)
            Else
                CIndicatorLib.CleanData(afNetLongs)
            End If
            
            Return afNetLongs
          
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
#End Region


#Region "Market Breadth"
    
    
    ''' <summary>
    ''' Fetches the advance decline breadth series for nExchange through
    ''' moIndicators.indMarketBreadth, which is given SymbolData and fills afReturn.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("MB_AD", "OSIndi.CMarketBreadthAD", "Market Breadth", "", "", "", CProperty.enuLongsShorts.Both)> _
    Public Function MB_AdvanceDeclineLine(ByVal nExchange As enuMarketBreadthExchange) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.MB_AdvanceDeclineLine"
        Dim sUserData As String = String.Empty
        
        Try
                    
            Dim afReturn() As Single
            
            Dim nOffset As Integer
            ' nOffset and this value are passed to indMarketBreadth but never read afterwards.
            Dim nFailure As Integer
            
            ' The enum value picks which breadth series is built; the three functions below differ
            ' only in this argument and in their names.
            If (moIndicators.indMarketBreadth(enuMarketBreadthIndicator.enuAdvanceDecline, nExchange, SymbolData, afReturn, nOffset, nFailure)) Then
            
                ' CleanData runs, but its result is not checked.
                CIndicatorLib.CleanData(afReturn)
                
                ' A result shorter than the bar count is extended, never shortened. If NumRec is
                ' 500 and 480 values come back, ReDim Preserve keeps indexes 0 to 479 and adds
                ' zeros at 480 to 499; a longer result is returned as is.
                If (afReturn.Length < SymbolData.NumRec) Then
                    ReDim Preserve afReturn(SymbolData.NumRec - 1)
                End If
                
            Else
                _SetVBAFailure(True)
                
                ' On failure the length comes from SymbolData.NumRec, not from a price array as in
                ' the indicator wrappers, so it matches the padding target above.
                ReDim afReturn(SymbolData.NumRec - 1)
            End If
            
            Return afReturn
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function
    
    
    ''' <summary>
    ''' Breadth series for the enuAbove50MA indicator on the chosen exchange, padded or zero-filled
    ''' to the current symbol's bar count.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("MB_50MA", "OSIndi.CMarketBreadth50", "Market Breadth", "", "", "", CProperty.enuLongsShorts.Both)> _
    Public Function MB_Above50MA(ByVal nExchange As enuMarketBreadthExchange) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.MB_Above50MA"
        Dim sUserData As String = String.Empty
        
        Try

            Dim afReturn() As Single
            
            Dim nOffset As Integer
            Dim nFailure As Integer

            ' Only the indicator enum differs from MB_AdvanceDeclineLine; nOffset and nFailure are
            ' again filled but not read.
            If (moIndicators.indMarketBreadth(enuMarketBreadthIndicator.enuAbove50MA, nExchange, SymbolData, afReturn, nOffset, nFailure)) Then
            
                CIndicatorLib.CleanData(afReturn)
                
                ' Pads a short result with trailing zeros up to NumRec. For example, 90 values
                ' against 100 records leave indexes 90 to 99 at zero.
                If (afReturn.Length < SymbolData.NumRec) Then
                    ReDim Preserve afReturn(SymbolData.NumRec - 1)
                End If
                
            Else
                _SetVBAFailure(True)
                
                ' Zero array of NumRec elements, returned after the failure flag is raised.
                ReDim afReturn(SymbolData.NumRec - 1)
            End If
            
            Return afReturn
      
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function

    
    ''' <summary>
    ''' Breadth series for the enuAbove150MA indicator on the chosen exchange, using the same
    ''' padding and failure handling as the 50 version.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("MB_150MA", "OSIndi.CMarketBreadth150", "Market Breadth", "", "", "", CProperty.enuLongsShorts.Both)> _
    Public Function MB_Above150MA(ByVal nExchange As enuMarketBreadthExchange) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.MB_Above150MA"
        Dim sUserData As String = String.Empty
        
        Try

            Dim afReturn() As Single
            
            Dim nOffset As Integer
            Dim nFailure As Integer

            ' Success depends only on the Boolean from indMarketBreadth; the CleanData result that
            ' follows is ignored.
            If (moIndicators.indMarketBreadth(enuMarketBreadthIndicator.enuAbove150MA, nExchange, SymbolData, afReturn, nOffset, nFailure)) Then
            
                CIndicatorLib.CleanData(afReturn)
                
                ' Keeps the returned values and appends zeros so index i lines up with bar i of
                ' the current symbol.
                If (afReturn.Length < SymbolData.NumRec) Then
                    ReDim Preserve afReturn(SymbolData.NumRec - 1)
                End If
                
            Else
                _SetVBAFailure(True)
                
                ' A failed request still yields NumRec zeros, so callers indexing by bar do not go
                ' out of range.
                ReDim afReturn(SymbolData.NumRec - 1)
            End If
            
            Return afReturn
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function

    
    ''' <summary>
    ''' Breadth series for the enuAbove200MA indicator on the chosen exchange, following the same
    ''' steps as the 50 and 150 versions.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("MB_200MA", "OSIndi.CMarketBreadth200", "Market Breadth", "", "", "", CProperty.enuLongsShorts.Both)> _
    Public Function MB_Above200MA(ByVal nExchange As enuMarketBreadthExchange) As Single()
    
        Const ksMODULENAME As String = "_modIndicators.MB_Above200MA"
        Dim sUserData As String = String.Empty
        
        Try

            Dim afReturn() As Single
            
            Dim nOffset As Integer
            Dim nFailure As Integer

            ' Same call as the other breadth functions, with enuAbove200MA choosing the series.
            If (moIndicators.indMarketBreadth(enuMarketBreadthIndicator.enuAbove200MA, nExchange, SymbolData, afReturn, nOffset, nFailure)) Then
            
                CIndicatorLib.CleanData(afReturn)
                
                ' Only extends the array: if the library returns at least NumRec values, nothing
                ' is trimmed.
                If (afReturn.Length < SymbolData.NumRec) Then
                    ReDim Preserve afReturn(SymbolData.NumRec - 1)
                End If
                
            Else
                _SetVBAFailure(True)
                
                ' Failure path: NumRec zeros, with _SetVBAFailure already raised on the line
                ' above.
                ReDim afReturn(SymbolData.NumRec - 1)
            End If
            
            Return afReturn
            
        Catch exBase As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sUserData)
        
            ModOTError.LogError(exBase, Err.Number, Err.Description, exBase.StackTrace & ControlChars.NewLine & ControlChars.NewLine & _
                                     "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sUserData, False)
        End Try
    End Function

#End Region

End Module
