' Exposes technical indicators to the scripting language, with each public function handing its
' input series and settings to a matching moIndicators.ind* routine and returning one result
' series. Overloads without an input array take the series from SymbolData.ArrClose(), or fetch a
' second series with GetClose, and then forward to the overload that takes arrays, so each
' indicator is computed in one place. Each array overload shown follows the same sequence: compute
' over the whole input from index 0 with the element count as the end value, pass the result to
' CleanData, and call _SetVBAFailure(True) on any failure. When the library call itself returns
' False, a zero-filled array as long as the input is returned instead, so callers still get one
' value per bar. Exceptions that FilterNativeException accepts are logged with native details, and
' the function then returns Nothing.
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError
Imports OSIndi.CIndicatorLib
Imports EldeLin
Imports Editor

Partial Public Module _modIndicators

#Region "Technical Indicators"

#Region "Additional Technical Indicators"

#Region "RANDOMWALKLOW - RWI_LOW"

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Random Walk Index Low
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("RWI_LOW", "OSIndi.CRandomWalk", _
            "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.NONE)> _
    Public Function RandomWalkLow(ByVal afHigh() As Single, ByVal afLow() As Single, _
                                  ByVal afClose() As Single, ByVal nLBMin As Integer, _
                                  ByVal nLBMax As Integer) As Single()

        ' sError starts empty and is only appended to the log in the Catch clause, after the When
        ' filter has had the chance to write native exception text into it.
        Dim sError As String = String.Empty

        ' Any exception raised inside this block is first offered to the When filter; if
        ' FilterNativeException returns False, this Catch does not take it and it propagates to
        ' the caller.
        Try

            ' indRandomWalk fills three output series, but only the low series leaves this
            ' function; the high and true-range arrays are discarded after the call.
            Dim afRandomWalkHigh() As Single
            Dim afRandomWalkLow() As Single
            Dim afTR() As Single
            Dim nStartIdx As Integer = 0
            ' Only afHigh sets the range, so afLow and afClose are expected to hold at least as
            ' many elements. The end value is the element count, not the last index: with 1000
            ' bars, the call gets 0 and 1000 and the data sits in indexes 0 to 999.
            Dim nEndIdx As Integer = afHigh.Length

            ' nLBMin and nLBMax are passed through as given, with no check here that the minimum
            ' is below the maximum. The Boolean result decides between keeping the computed low
            ' series and using the zero-filled fallback.
            If moIndicators.indRandomWalk(nStartIdx, nEndIdx, afHigh, afLow, _
                                          afClose, nLBMin, nLBMax, afRandomWalkHigh, _
                                          afRandomWalkLow, afTR) Then
                ' A False from CleanData only raises the failure flag; the computed array is still
                ' returned, so a caller can receive data while the script is marked as failed.
                If Not CleanData(afRandomWalkLow) Then
                    _SetVBAFailure(True)
                End If
            Else
                ' The flag is set before the array is replaced, so a failed computation is
                ' reported even though the caller still gets an array of the right length.
                _SetVBAFailure(True)
                ' ReDim without Preserve builds a new zeroed array. For example, 250 high values
                ' give indexes 0 to 249, all 0; an empty afHigh gives ReDim to -1, which is an
                ' empty array.
                ReDim afRandomWalkLow(afHigh.Length - 1)
            End If

            Return afRandomWalkLow

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ' The When filter runs before the stack unwinds, which is why
            ' Marshal.GetExceptionPointers can still reach the native exception record there. The
            ' log entry joins the managed stack trace with the filter's text. Control then falls
            ' through to End Function, so the caller receives Nothing rather than a series.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#End Region

#Region "RELATIVESTRENGTH - RS"
    
    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Relative Strength
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("RS", "OSIndi.CRelativeStrength", _
            "Indicator", "", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function RelativeStrength(ByVal nPeriods As Integer, _
                                     ByVal sRefSymbol As String) As Single()

        Dim sError As String = String.Empty

        Try
            ' The array from SymbolData.ArrClose() becomes the measured series. With three
            ' arguments, this resolves to the array overload below, which fixes the unit to
            ' enuUnitReturn.
            Return RelativeStrength(SymbolData.ArrClose(), nPeriods, sRefSymbol)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ' The forwarded overload catches its own exceptions, so exceptions from it reach this
            ' handler only if its filter declined them. Exceptions raised by SymbolData.ArrClose()
            ' itself land here directly. In either logged case the result is Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Relative Strength
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("RS", "OSIndi.CRelativeStrength", _
            "Indicator", "", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function RelativeStrength(ByVal afData() As Single, _
                                     ByVal nPeriods As Integer, _
                                     ByVal sRefSymbol As String) As Single()

        Dim sError As String = String.Empty

        Try
            Dim lStartIdx As Integer = 0
            ' The range is taken from afData alone; the reference series from GetClose(sRefSymbol)
            ' is given no length of its own and is expected to line up bar by bar with afData.
            Dim lEndIdx As Integer = afData.Length
            ' afRS is left unassigned so that the library call can supply it; on the failure
            ' branch it is replaced before it is returned.
            Dim afRS() As Single

            ' GetClose(sRefSymbol) is evaluated while this argument list is built, so a failure to
            ' fetch the reference series is handled by this method's Catch. The unit is always
            ' enuUnitType.enuUnitReturn in this overload; callers who need another unit must use
            ' the four-argument forms.
            If moIndicators.indRelativeStrength(lStartIdx, lEndIdx, nPeriods, _
                                    enuUnitType.enuUnitReturn, afData, _
                                    GetClose(sRefSymbol), afRS) Then
                ' Same rule as for the other indicators: cleaning failure marks the script as
                ' failed but keeps the computed values.
                If Not CleanData(afRS) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The fallback length follows afData, not the reference series, so the result
                ' stays aligned with the bars of the measured symbol.
                ReDim afRS(afData.Length - 1)
            End If

            Return afRS

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#End Region
    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Relative Strength
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("RS", "OSIndi.CRelativeStrength", _
            "Indicator", """$SPX""", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function RelativeStrength(ByVal nPeriods As Integer, _
                                     ByVal sRefSymbol As String, _
                                     ByVal nUnit As enuUnitType) As Single()

        Dim sError As String = String.Empty

        Try
            ' Same forwarding as the two-argument form, but nUnit is carried along. The four
            ' arguments therefore select the array overload that passes the unit to the library
            ' instead of fixing it.
            Return RelativeStrength(SymbolData.ArrClose(), nPeriods, sRefSymbol, nUnit)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ' Reached for exceptions from SymbolData.ArrClose() or ones the forwarded overload's
            ' own filter declined; the function then returns Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Relative Strength
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/15/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("RS", "OSIndi.CRelativeStrength", "Indicator", """$SPX""", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function RelativeStrength(ByVal afData() As Single, _
                        ByVal nPeriods As Integer, ByVal sRefSymbol As String, _
                        ByVal nUnit As enuUnitType) As Single()

        Dim sError As String = String.Empty

        Try
            Dim lStartIdx As Integer = 0
            ' As in the other overloads, the end value is the element count of afData; the
            ' reference series must cover at least that many bars.
            Dim lEndIdx As Integer = afData.Length
            Dim afRS() As Single

            ' Differs from the three-argument array overload only in passing nUnit to
            ' indRelativeStrength unchanged. This method does not validate nUnit, so whatever
            ' enuUnitType value the caller gives reaches the library.
            If moIndicators.indRelativeStrength(lStartIdx, lEndIdx, nPeriods, _
                                    nUnit, afData, GetClose(sRefSymbol), afRS) Then
                If Not CleanData(afRS) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Zeroed fallback of afData.Length elements, e.g. 500 closes give 500 zeros,
                ' independent of the chosen unit.
                ReDim afRS(afData.Length - 1)
            End If

            Return afRS

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#Region "RELATIVESTRENGTHINDEX - RSI"

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Relative Strength Index
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("RSI", "OSIndi.CRelStrengthIndex", _
            "Indicator", "", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function RelativeStrengthIndex(ByVal nPeriods As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            ' nPeriods is forwarded unchanged together with the array from SymbolData.ArrClose();
            ' the array overload below does the computation and error handling.
            Return RelativeStrengthIndex(SymbolData.ArrClose(), nPeriods)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

    ''' <summary>
    ''' Array form of the Relative Strength Index, used by the wrapper above and callable directly
    ''' with any series, such as a smoothed or derived one. This method does not check nPeriods;
    ''' range rules for it are left to indRelStrengthIndex.
    ''' </summary>
    <COTLanguageFunctions()> _
        <CProperty("RSI", "OSIndi.CRelStrengthIndex", _
          "Indicator", "", "", "C", CProperty.enuLongsShorts.NONE)> _
        Public Function RelativeStrengthIndex(ByVal afData() As Single, _
                                              ByVal nPeriods As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            Dim nStartIdx As Integer = 0
            ' The end value equals the number of elements; an empty afData gives 0 and 0, and a
            ' failed call then yields an empty array.
            Dim nEndIdx As Integer = afData.Length
            Dim afRSI() As Single

            ' The series comes before nPeriods in this library call, unlike the relative-strength
            ' call above, where the periods come first; keep that order when editing.
            If moIndicators.indRelStrengthIndex(nStartIdx, nEndIdx, afData, _
                                        nPeriods, afRSI) Then
                If Not CleanData(afRSI) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' With a failed call, the result is all zeros rather than Nothing. For example,
                ' 100 input values give 100 zeros, which a script can still plot or index without
                ' a null check.
                ReDim afRSI(afData.Length - 1)
            End If

            Return afRSI

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ' Returns Nothing after logging; callers of this overload must allow for a missing
            ' array as well as a zeroed one.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#End Region

#Region "RELATIVEVOLATILITYINDEX - RVI"

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Relative Volatility Index
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
     <CProperty("RVI", "OSIndi.CRelativeVolatilityIndex", _
             "Indicator", "", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function RelativeVolatilityIndex(ByVal nPeriods As Integer, _
                                ByVal lStdDevPeriods As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            ' Both period counts keep their order: nPeriods, then lStdDevPeriods, into the array
            ' overload.
            Return RelativeVolatilityIndex(SymbolData.ArrClose(), nPeriods, lStdDevPeriods)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

    ''' <summary>
    ''' Array form of the Relative Volatility Index. nPeriods and lStdDevPeriods are both Integer
    ''' and go to indRelativeVolatilityIndex in that order, so swapping them in an edit would
    ''' compile and silently change the result.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("RVI", "OSIndi.CRelativeVolatilityIndex", _
            "Indicator", "", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function RelativeVolatilityIndex(ByVal afData() As Single, _
                        ByVal nPeriods As Integer, ByVal lStdDevPeriods As Integer) As Single()

        Dim sError As String = String.Empty
        
        Try
            Dim nStartIdx As Integer = 0
            ' The whole input is processed; there is no option to compute only a tail of the
            ' series.
            Dim nEndIdx As Integer = afData.Length
            Dim afRVI() As Single

            If moIndicators.indRelativeVolatilityIndex(nStartIdx, nEndIdx, afData, _
                                    nPeriods, lStdDevPeriods, afRVI) Then
                ' Even when CleanData reports a problem, afRVI is returned unchanged.
                If Not CleanData(afRVI) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The zeroed fallback has afData.Length elements, so a script that indexes the
                ' result by bar still gets a value for each bar.
                ReDim afRVI(afData.Length - 1)
            End If

            Return afRVI

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#End Region

#Region "RUNNINGAVERAGEPRICE - RAP"

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Running Average Price
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
     <CProperty("RAP", "OSIndi.CRunningAveragePrice", _
             "Indicator", "", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function RunningAveragePrice() As Single()

        Dim sError As String = String.Empty
        
        Try
            ' Running Average Price takes no settings, so this overload only supplies the array
            ' from SymbolData.ArrClose().
            Return RunningAveragePrice(SymbolData.ArrClose())
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

    ''' <summary>
    ''' Array form of the Running Average Price. The library receives just the bounds, the series
    ''' and the output array, so the result depends on afData alone.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("RAP", "OSIndi.CRunningAveragePrice", _
                "Indicator", "", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function RunningAveragePrice(ByVal afData() As Single) As Single()

        Dim sError As String = String.Empty
        
        Try
            Dim nStartIdx As Integer = 0
            ' With 20 values, the call gets start 0 and end 20, and a failure fallback holds 20
            ' zeros.
            Dim nEndIdx As Integer = afData.Length
            Dim afRAP() As Single

            If moIndicators.indRunningAveragePrice(nStartIdx, nEndIdx, afData, _
                                        afRAP) Then
                If Not CleanData(afRAP) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The zeroed replacement keeps the same length as the input.
                ReDim afRAP(afData.Length - 1)
            End If

            Return afRAP

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#End Region

#Region "CORRELATIONNORMALIZED - CORRNORM"

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Normalized Correlation
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
     <CProperty("CORRNORM", "OSIndi.CCorrelationNormalized", _
             "Indicator", "", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function CorrelationNormalized( _
                    ByVal nPeriods As Integer, ByVal sSymbol As String) As Single()

        Dim sError As String = String.Empty

        Try
            ' GetClose(sSymbol) runs here, before forwarding, so an exception it raises is handled
            ' by this method's Catch rather than the array overload's. The order of arguments
            ' changes: this signature takes nPeriods first, but the array overload expects both
            ' series first and nPeriods last.
            Return CorrelationNormalized(SymbolData.ArrClose(), _
                        GetClose(sSymbol), nPeriods)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ' Logged failures from fetching either series end with Nothing being returned.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function
    
    ''' <summary>
    ''' Array form of the Normalized Correlation. Both series share the range taken from afData1, so
    ''' afData2 should be aligned bar by bar with it and hold at least as many elements.
    ''' </summary>
    <COTLanguageFunctions()> _
     <CProperty("CORRNORM", "OSIndi.CCorrelationNormalized", _
       "Indicator", "", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function CorrelationNormalized(ByVal afData1() As Single, _
                                          ByVal afData2() As Single, _
                                          ByVal nPeriods As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            Dim lStartIdx As Integer = 0
            Dim lEndIdx As Integer = afData1.Length
            Dim afCN() As Single

            ' The series pass in the order afData1, afData2; a caller who swaps them hands the
            ' library the other series first.
            If moIndicators.indCorrelationNormalized(lStartIdx, lEndIdx, _
                                        afData1, afData2, nPeriods, afCN) Then
                If Not CleanData(afCN) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The fallback length comes from afData1, matching the range used for the
                ' computation.
                ReDim afCN(afData1.Length - 1)
            End If

            Return afCN

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#End Region

#Region "CORRELATION - CORR"

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Correlation
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
     <CProperty("CORR", "", _
             "Indicator", "C, GetClose(""$SPX""), 50", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function Correlation(ByVal afData1() As Single, _
                                ByVal afData2() As Single, _
                                ByVal nPeriods As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            Dim lStartIdx As Integer = 0
            ' Only afData1 sets the range; afData2 is expected to match it bar for bar.
            Dim lEndIdx As Integer = afData1.Length
            Dim afCORR() As Single

            ' Same bounds and result handling as the normalized form, but calling indCorrelation.
            ' There is no overload that fetches series itself, so callers always supply both
            ' arrays.
            If moIndicators.indCorrelation(lStartIdx, lEndIdx, _
                                        afData1, afData2, nPeriods, afCORR) Then
                If Not CleanData(afCORR) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' A failed call gives afData1.Length zeros, e.g. 50 zeros for 50 input values.
                ReDim afCORR(afData1.Length - 1)
            End If

            Return afCORR

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ' As in the other indicators, a logged exception makes the function return Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#End Region

#Region "COVARIANCE - COV"

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute CoVariance
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
     <CProperty("COV", "", "Indicator", "C, C, 50", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function CoVariance(ByVal afData1() As Single, _
                               ByVal afData2() As Single, _
                               ByVal nPeriods As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            Dim lStartIdx As Integer = 0
            ' Range from afData1 alone, as in Correlation; afData2 must cover the same bars.
            Dim lEndIdx As Integer = afData1.Length
            Dim afCoV() As Single

            ' indCoVariance takes the same argument layout as indCorrelation: bounds, two series,
            ' nPeriods, then the output array. Only the library routine differs between the two
            ' methods.
            If moIndicators.indCoVariance(lStartIdx, lEndIdx, _
                                        afData1, afData2, nPeriods, afCoV) Then
                If Not CleanData(afCoV) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Zero-filled fallback sized from afData1.
                ReDim afCoV(afData1.Length - 1)
            End If

            Return afCoV

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#End Region

#Region "STANDARDDEVIATION - STD"

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Standard Deviation
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
     <CProperty("STD", "OSIndi.CStandardDev", _
             "Indicator", "", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function StandardDeviation(ByVal nPeriods As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            ' Forwards the array from SymbolData.ArrClose() and nPeriods; the array overload below
            ' handles failures.
            Return StandardDeviation(SymbolData.ArrClose(), nPeriods)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

    ''' <summary>
    ''' Array form of the Standard Deviation. nPeriods reaches indStdDev unchecked, and the whole
    ''' series is processed in one call.
    ''' </summary>
    <COTLanguageFunctions()> _
     <CProperty("STD", "OSIndi.CStandardDev", _
             "Indicator", "", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function StandardDeviation(ByVal afData() As Single, _
                                      ByVal nPeriods As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            Dim nStartIdx As Integer = 0
            Dim nEndIdx As Integer = afData.Length
            Dim afSTD() As Single

            ' The series comes before nPeriods in this call; the output arrives in afSTD on
            ' success.
            If moIndicators.indStdDev(nStartIdx, nEndIdx, afData, _
                                        nPeriods, afSTD) Then
                If Not CleanData(afSTD) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' On failure, afSTD becomes a new zeroed array, e.g. 30 inputs give 30 zeros.
                ReDim afSTD(afData.Length - 1)
            End If

            Return afSTD

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ' Returns Nothing after logging, unlike the zeroed result of a library failure.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#End Region

#Region "STANDARDERRORBANDLOWER - SEB_LOWER"

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Standard Error Bands for the Lower Band
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
     <CProperty("SEB_LOWER", "", "Indicator", "14, 14, 0", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function StandardErrorBandLower(ByVal nLRPeriods As Integer, _
                    ByVal nSmoothingPeriods As Integer, _
                    ByVal nOffset As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            ' The three settings keep their order (regression periods, smoothing periods, offset)
            ' after the array from SymbolData.ArrClose().
            Return StandardErrorBandLower(SymbolData.ArrClose(), nLRPeriods, _
                                        nSmoothingPeriods, nOffset)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

    ''' <summary>
    ''' indStandardErrorBands computes three band arrays in one call. Each band function on this
    ''' page runs that full computation and keeps only one of the three arrays, discarding the rest.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("SEB_LOWER", "", "Indicator", "14, 14, 0", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function StandardErrorBandLower(ByVal afData() As Single, ByVal nLRPeriods As Integer, _
                        ByVal nSmoothingPeriods As Integer, _
                        ByVal nOffset As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            Dim nStartIdx As Integer = 0
            ' Bounds cover the whole input; nOffset is passed to the library and does not change
            ' the start or end value here.
            Dim nEndIdx As Integer = afData.Length
            Dim afSEBUpper() As Single
            Dim afSEBLower() As Single
            Dim afSEBMiddle() As Single

            ' After the bounds and series, the settings follow in the order nLRPeriods,
            ' nSmoothingPeriods, nOffset. The three output arrays follow last in the order upper,
            ' lower, middle.
            If moIndicators.indStandardErrorBands(nStartIdx, nEndIdx, _
                                    afData, nLRPeriods, nSmoothingPeriods, _
                                    nOffset, afSEBUpper, afSEBLower, afSEBMiddle) Then
                If Not CleanData(afSEBUpper) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' On failure, a zero-filled array of afData.Length elements takes the place of the
                ' band.
                ReDim afSEBUpper(afData.Length - 1)
            End If

            Return afSEBUpper

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ' A logged exception leaves no return value set, so Nothing is returned.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#End Region

#Region "STANDARDERRORBANDMIDDLE - SEB_MIDDLE"

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Standard Error Bands for the Middle Band
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
     <CProperty("SEB_MIDDLE", "", "Indicator", "14, 14, 0", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function StandardErrorBandMid(ByVal nLRPeriods As Integer, _
                    ByVal nSmoothingPeriods As Integer, _
                    ByVal nOffset As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            ' Same forwarding pattern as the lower band: the array from SymbolData.ArrClose() plus
            ' the three settings, unchanged.
            Return StandardErrorBandMid(SymbolData.ArrClose(), nLRPeriods, _
                                        nSmoothingPeriods, nOffset)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

    <COTLanguageFunctions()> _
     <CProperty("SEB_MIDDLE", "", "Indicator", "14, 14, 0", "", "C", CProperty.enuLongsShorts.NONE)> _
    Public Function StandardErrorBandMid(ByVal afData() As Single, ByVal nLRPeriods As Integer, _
                        ByVal nSmoothingPeriods As Integer, _
                        ByVal nOffset As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            Dim nStartIdx As Integer = 0
            ' The whole input is processed, as for the lower band, and nOffset again does not
            ' affect these bounds.
            Dim nEndIdx As Integer = afData.Length
            Dim afSEBUpper() As Single
            Dim afSEBLower() As Single
            Dim afSEBMiddle() As Single

            ' Same call and argument order as in StandardErrorBandLower; the two methods differ
            ' only in which output array they clean and return.
            If moIndicators.indStandardErrorBands(nStartIdx, nEndIdx, _
                                    afData, nLRPeriods, nSmoothingPeriods, _
                                    nOffset, afSEBUpper, afSEBLower, afSEBMiddle) Then
                If Not CleanData(afSEBLower) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The zeroed fallback has afData.Length elements.
                ReDim afSEBLower(afData.Length - 1)
            End If

            Return afSEBLower

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ' The exception is logged and Nothing is returned.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#End Region

#Region "STANDARDERRORBANDUPPER - SEB_UPPER"

    ''' -----------------------------------------------------------------------------
    '''  Project	 : OSLanguage
    '''  Class	 : _modIndicators
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compute Standard Error Bands for the Upper Band
    ''' </summary>
    ''' <returns>A single dimensional array of single precision floating point number results.</returns>
    ''' <history>
    ''' 	7/12/2005	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
     <CProperty("SEB_UPPER", "", "Indicator", "14, 14, 0", "", "C", CProperty.enuLongsShorts.None)> _
    Public Function StandardErrorBandUpper(ByVal nLRPeriods As Integer, _
                    ByVal nSmoothingPeriods As Integer, _
                    ByVal nOffset As Integer) As Single()

        Dim sError As String = String.Empty

        Try
            ' Forwards the array from SymbolData.ArrClose() and the three settings to the array
            ' overload of StandardErrorBandUpper, which does the computation and failure handling.
            Return StandardErrorBandUpper(SymbolData.ArrClose(), nLRPeriods, _
                                        nSmoothingPeriods, nOffset)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ' Reached for exceptions from SymbolData.ArrClose() or ones the forwarded call's own
            ' filter declined; the result is then Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            '' Continue on error
        End Try

    End Function

#End Region

#End Region

#End Region

End Module
