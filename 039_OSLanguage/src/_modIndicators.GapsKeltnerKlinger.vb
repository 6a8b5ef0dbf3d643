Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSIndi
Imports EldeLin.modOTError
Imports EldeLin.UtilityFx

Partial Public Module _modIndicators

#Region "G"
    '/ TITLE:	GAP
    '/ DESC:	Shows price gaps and plots the gap on the chart.
    '/
    '/ NOTE: This function was derived from _mdl_GapCounter Indicator. This function calculates gaps that are
    '/ related to a price move outside of the user defined limit.
    <Editor.CProperty("GAP", "", "Indicator", "50,2,3,14", , "O,H,L,C")> _
    <Editor.COTLanguageFunctions()> _
    Public Function GapCounter(ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer) As Single()
        ' Script-facing overload: it reads the current symbol's series from SymbolData and passes
        ' them to the array overload, which logs its own failures. This Try therefore only handles
        ' errors raised while reading the series, or exceptions the inner filter let through.
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "GapCounter"

        ' Stays Nothing if reading SymbolData or the array overload throws an exception that the
        ' filter accepts.
        Dim iRes As Single() = Nothing

        Dim sDetailedExceptionInfo As String = String.Empty

        Try
            'use index base..
            iRes = GapCounter(SymbolData.ArrOpen(), SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose, nPeriods, fValue, enuUnits, nATRPeriods)
        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:	GAP
    '/ DESC:	Shows price gaps and plots the gap on the chart.
    '/
    '/ NOTE: This function was derived from _mdl_GapCounter Indicator. This function calculates gaps that are
    '/ related to a price move outside of the user defined limit.
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("GAP", "", "Indicator", "50,2,3,14", , "O,H,L,C")> _
    Public Function GapCounter(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
                                    ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer) As Single()
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "GapCounter"
        ' Stays Nothing only when an exception is caught and logged. Every other path assigns
        ' either the library result or the zero-filled fallback.
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty
        Dim iRES1 As Single()

        ' An exception is caught only when FilterNativeException returns True. The filter runs
        ' before the stack unwinds, which is why Marshal.GetExceptionPointers can still describe
        ' the exception. If the filter returns False, the exception propagates to the caller. If
        ' it is caught, iRes keeps its initial Nothing.
        Try
            Dim bSign As Boolean                  'Input: true for GAP positive and false for GAP negative detection
            Dim bPostBurn As Boolean              'Input: true for elimination of the data before the startDate

            Dim nIdxBase As Integer = 0
            ' The length of afOpen sets the bar count for all four series, so afHigh, afLow and
            ' afClose must have at least that many elements. A Nothing afOpen throws here, inside
            ' the Try.
            Dim nSizeDims As Integer = afOpen.Length

            bSign = True
            bPostBurn = True
            'Call indicator to for POSITIVE gaps
            If moIndicators.indGapCounter(nIdxBase, nSizeDims, afOpen, afHigh, afLow, afClose, nPeriods, fValue, enuUnits, nATRPeriods, bSign, bPostBurn, iRES1) Then
                ' If CleanData fails, the failure flag is raised but the result is still returned
                ' as it stands. A failed clean is therefore not the same as the zero-filled
                ' fallback below.
                If Not OSIndi.CIndicatorLib.CleanData(iRES1) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' If the library reports failure, ReDim returns one zero per input bar instead of
                ' Nothing, so the result length still matches the input. For example, 250 bars
                ' give indices 0 to 249, all 0. For an empty input, Length - 1 is -1, and ReDim
                ' produces an empty array.
                ReDim iRES1(afOpen.Length - 1)
            End If

            ' On every path that does not throw, iRES1 here is either the library result or the
            ' zero-filled array.
            iRes = iRES1

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:	GAP_DOWN
    '/ DESC:	Shows price gaps and plots the gap DOWN on the chart.
    '/
    '/ NOTE: This function was derived from _mdl_GapCounter Indicator. This function calculates gaps that are
    '/ related to a price move outside of the user defined limit.
    <Editor.CProperty("GAP_DOWN", "", "Indicator", "50,2,3,14", , "O,H,L,C")> _
    <Editor.COTLanguageFunctions()> _
    Public Function GapCounterDown(ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer) As Single()
        ' Script-facing overload for GAP_DOWN. It reads open, high, low and close from SymbolData
        ' and passes them on unchanged. The array overload chooses negative gaps and handles its
        ' own logging and fallback.
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "GapCounterDown"

        Dim iRes As Single() = Nothing

        Dim sDetailedExceptionInfo As String = String.Empty

        Try
            'use index base..
            iRes = GapCounterDown(SymbolData.ArrOpen(), SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose, nPeriods, fValue, enuUnits, nATRPeriods)
        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:	GAP_DOWN
    '/ DESC:	Shows price gaps and plots the gap DOWN on the chart.
    '/
    '/ NOTE: This function was derived from _mdl_GapCounter Indicator. This function calculates gaps that are
    '/ related to a price move outside of the user defined limit.
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("GAP_DOWN", "", "Indicator", "50,2,3,14", , "O,H,L,C")> _
    Public Function GapCounterDown(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
                                    ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer) As Single()
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "GapCounterDown"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty
        Dim iRES1 As Single()

        Try
            Dim bSign As Boolean                  'Input: true for GAP positive and false for GAP negative detection
            Dim bPostBurn As Boolean              'Input: true for elimination of the data before the startDate

            Dim nIdxBase As Integer = 0
            ' The bar count is taken from afOpen alone. The other three series must be at least as
            ' long.
            Dim nSizeDims As Integer = afOpen.Length

            ' False selects negative gaps. bPostBurn below stays True, the same as GAP and unlike
            ' GAP_UP.
            bSign = False
            bPostBurn = True
            'Call indicator to for NEGATIVE gaps (means DOWN)
            If moIndicators.indGapCounter(nIdxBase, nSizeDims, afOpen, afHigh, afLow, afClose, nPeriods, fValue, enuUnits, nATRPeriods, bSign, bPostBurn, iRES1) Then
                ' A failed clean raises the failure flag but still returns the library's array.
                If Not OSIndi.CIndicatorLib.CleanData(iRES1) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' With an empty afOpen, the fallback is an empty array, not Nothing.
                ReDim iRES1(afOpen.Length - 1)
            End If

            ' On every path that does not throw, iRES1 here is either the library result or the
            ' zero-filled array.
            iRes = iRES1

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:	GAP_UP
    '/ DESC:	Shows price gaps and plots the gap UP on the chart.
    '/
    '/ NOTE: This function was derived from _mdl_GapCounter Indicator. This function calculates gaps that are
    '/ related to a price move outside of the user defined limit.
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("GAP_UP", "", "Indicator", "50,2,3,14", , "O,H,L,C")> _
    Public Function GapCounterUp(ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer) As Single()
        ' Script-facing overload for GAP_UP. It reads the four price series from SymbolData and
        ' passes them on. Any exception from the array overload that passes the filter is logged
        ' here, and Nothing is returned.
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "GapCounterUp"

        Dim iRes As Single() = Nothing

        Dim sDetailedExceptionInfo As String = String.Empty

        Try
            'use index base..
            iRes = GapCounterUp(SymbolData.ArrOpen(), SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose, nPeriods, fValue, enuUnits, nATRPeriods)
        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:	GAP_UP
    '/ DESC:	Shows price gaps and plots the gap UP on the chart.
    '/
    '/ NOTE: This function was derived from _mdl_GapCounter Indicator. This function calculates gaps that are
    '/ related to a price move outside of the user defined limit.
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("GAP_UP", "", "Indicator", "50,2,3,14", , "O,H,L,C")> _
    Public Function GapCounterUp(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
                                    ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer) As Single()
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "GapCounterUp"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty
        Dim iRES1 As Single()

        Try
            Dim bSign As Boolean                  'Input: true for GAP positive and false for GAP negative detection
            Dim bPostBurn As Boolean              'Input: true for elimination of the data before the startDate

            Dim nIdxBase As Integer = 0
            ' The bar count is taken from afOpen alone. The other three series must be at least as
            ' long.
            Dim nSizeDims As Integer = afOpen.Length

            bSign = True
            ' GAP_UP differs from GAP only in this flag. Both pass bSign True, but here bPostBurn
            ' is False, so by the flag's stated meaning the data before the start date is kept
            ' rather than eliminated.
            bPostBurn = False
            'Call indicator to for POSITIVE gaps
            If moIndicators.indGapCounter(nIdxBase, nSizeDims, afOpen, afHigh, afLow, afClose, nPeriods, fValue, enuUnits, nATRPeriods, bSign, bPostBurn, iRES1) Then
                ' A failed clean raises the failure flag but still returns the library's array.
                If Not OSIndi.CIndicatorLib.CleanData(iRES1) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The fallback size follows afOpen, so callers get one zero per bar when the
                ' indicator call fails.
                ReDim iRES1(afOpen.Length - 1)
            End If

            ' On every path that does not throw, iRES1 here is either the library result or the
            ' zero-filled array.
            iRes = iRES1

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function
#End Region

#Region "H"
    '/ NAME: HHV
    '/ Highest High value over N bars
    '/
    '/ For output:  H - Highest high over the last N bars
    '/ For input:   data[] - input data over which highest high is searched
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("HHV", "OSIndi.CHighestHigh", "Indicator", "", , "H")> _
    Public Function HighestHigh(ByVal nPeriods As Integer) As Single()
        ' Script-facing HHV. It always searches the symbol's high series. Call the array overload
        ' directly to search another series.
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "HighestHigh"

        Dim iRes As Single() = Nothing

        Dim sDetailedExceptionInfo As String = String.Empty

        Try
            'use index base..
            iRes = HighestHigh(SymbolData.ArrHigh(), nPeriods)
        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ NAME: HHV
    '/ Highest High value over N bars
    '/
    '/ For output:  H - Highest high over the last N bars
    '/ For input:   data[] - input data over which highest high is searched
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("HHV", "OSIndi.CHighestHigh", "Indicator", "", , "H")> _
    Public Function HighestHigh(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "HighestHigh"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty
        Dim iRES1() As Single

        Try

            Dim nIdxBase As Integer = 0
            ' The bar count is the full length of afData. Any series can be passed here, not just
            ' highs, because the search runs over whatever array is given.
            Dim nSizeDims As Integer = afData.Length

            'Call indicator to for highest high data
            If moIndicators.indHighestHigh(nIdxBase, nSizeDims, afData, nPeriods, iRES1) Then
                ' A failed clean raises the failure flag but still returns the library's array.
                If Not OSIndi.CIndicatorLib.CleanData(iRES1) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Failure fallback: one zero per element of afData, so a 100-bar input still
                ' returns 100 values.
                ReDim iRES1(afData.Length - 1)
            End If

            iRes = iRES1

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function
#End Region

#Region "I"
    '/ TITLE:   INERTIA
    '/ DESC:    Inertia defined as a ratio between a linear regression of RVI and its standard
    '/          deviation is used as a market state indicator.
    '/          Inertia above hot level of 50 shows actively trending markets, Inertia below cold level 
    '/          of 40 is a sign of choppy, trendless markets. Inertia crossing below hot level is a
    '/          signal that the market is loosing its inertia, which may correspond to a start of
    '/          the major consolidation or to a change in trend.  This is the main mean reversion signal
    '/          of this indicator above the linear projection from the first bar of trending phase.
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("INERTIA", "OSIndi.CInertia", "Indicator", "", , "H,L")> _
    Public Function Inertia(ByVal nRVIPeriods As Integer, ByVal nStdDevs As Integer, ByVal nMovAvgPeriods As Integer) As Single()

        ' Script-facing INERTIA. It reads high and low from SymbolData and passes nRVIPeriods,
        ' nStdDevs and nMovAvgPeriods through unchanged.
        Const sPROCEDURE As String = "Inertia"
        Const NO_DISPATCH As Boolean = True

        Dim iRes As Single() = Nothing

        Dim sDetailedExceptionInfo As String = String.Empty

        Try
            'use index base..
            iRes = Inertia(SymbolData.ArrHigh(), SymbolData.ArrLow(), nRVIPeriods, nStdDevs, nMovAvgPeriods)
        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:   INERTIA
    '/ DESC:    Inertia defined as a ratio between a linear regression of RVI and its standard
    '/          deviation is used as a market state indicator.
    '/          Inertia above hot level of 50 shows actively trending markets, Inertia below cold level 
    '/          of 40 is a sign of choppy, trendless markets. Inertia crossing below hot level is a
    '/          signal that the market is loosing its inertia, which may correspond to a start of
    '/          the major consolidation or to a change in trend.  This is the main mean reversion signal
    '/          of this indicator above the linear projection from the first bar of trending phase.
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("INERTIA", "OSIndi.CInertia", "Indicator", "", , "H,L")> _
    Public Function Inertia(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nRVIPeriods As Integer, ByVal nStdDevs As Integer, ByVal nMovAvgPeriods As Integer) As Single()

        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "Inertia"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty
        Dim iRES2() As Single

        Try

            Dim nIdxBase As Integer = 0
            ' Only afHigh sets the bar count, so afLow must have at least as many elements. The
            ' zero-filled fallback below is sized from afHigh too.
            Dim nSizeDims As Integer = afHigh.Length

            'Call indicator to get inertia
            If moIndicators.indInertia(nIdxBase, nSizeDims, afHigh, afLow, nRVIPeriods, nStdDevs, nMovAvgPeriods, iRES2) Then
                ' A failed clean raises the failure flag but still returns the library's array.
                If Not OSIndi.CIndicatorLib.CleanData(iRES2) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Failure fallback sized from afHigh, matching the bar count passed to the
                ' library.
                ReDim iRES2(afHigh.Length - 1)
            End If

            iRes = iRES2

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function
#End Region

#Region "K"
    '/ TITLE:   KLT_LOWER
    '/ DESC:    Returns the LOWER Keltner Channel Bound
    '/
    '/ NOTE: This function was derived from _mdl_KeltnerChannel Indicator. Classic Keltner Channel is calculated
    '/ using SMA of Close.  New style calculates It with EMA of Typical Price.  D* option introduces
    '/ SMA functionality.  The width is adjusted to reflect equal precentage band size for each data point
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("KLT_LOWER", "OSIndi.CKeltnerChannel", "Indicator", "", , "H,L,C", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function KeltnerChannelLower(ByVal nPeriods As Integer) As Single()

        ' New-style channel overload. It takes only nPeriods, while the classic variant also takes
        ' ATR periods and a width. The high, low and close series come from SymbolData.
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "KeltnerChannelLower"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty

        Try

            iRes = KeltnerChannelLower(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose, nPeriods)

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:   KLT_LOWER
    '/ DESC:    Returns the LOWER Keltner Channel Bound
    '/
    '/ NOTE: This function was derived from _mdl_KeltnerChannel Indicator. Classic Keltner Channel is calculated
    '/ using SMA of Close.  New style calculates It with EMA of Typical Price.  D* option introduces
    '/ SMA functionality.  The width is adjusted to reflect equal precentage band size for each data point
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("KLT_LOWER", "OSIndi.CKeltnerChannel", "Indicator", "", , "H,L,C", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function KeltnerChannelLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()

        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "KeltnerChannelLower"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty
        Dim iRES1() As Single, iRES2() As Single

        Try

            Dim nIdxBase As Integer = 0
            ' afHigh alone sets the bar count for high, low and close. The fallback array below
            ' uses the same length.
            Dim nSizeDims As Integer = afHigh.Length

            'Call indicator
            If moIndicators.indKeltnerChannel(nIdxBase, nSizeDims, afHigh, afLow, afClose, nPeriods, iRES1, iRES2) Then
                ' The lower band comes from the second output array. The first output is filled by
                ' the same call but is not returned from this function.
                If Not OSIndi.CIndicatorLib.CleanData(iRES2) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The fallback replaces only the lower band array. The upper array is left
                ' untouched and is not returned.
                ReDim iRES2(afHigh.Length - 1)
            End If

            iRes = iRES2

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:   KLT_UPPER
    '/ DESC:    Returns the UPPER Keltner Channel Bound
    '/
    '/ NOTE: This function was derived from _mdl_KeltnerChannel Indicator. Classic Keltner Channel is calculated
    '/ using SMA of Close.  New style calculates It with EMA of Typical Price.  D* option introduces
    '/ SMA functionality.  The width is adjusted to reflect equal precentage band size for each data point
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("KLT_UPPER", "OSIndi.CKeltnerChannel", "Indicator", "", , "H,L,C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function KeltnerChannelUpper(ByVal nPeriods As Integer) As Single()

        ' New-style upper band overload. It reads high, low and close from SymbolData and
        ' delegates. Only nPeriods is passed on.
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "KeltnerChannelUpper"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty

        Try

            iRes = KeltnerChannelUpper(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose, nPeriods)

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:   KLT_UPPER
    '/ DESC:    Returns the UPPER Keltner Channel Bound
    '/
    '/ NOTE: This function was derived from _mdl_KeltnerChannel Indicator. Classic Keltner Channel is calculated
    '/ using SMA of Close.  New style calculates It with EMA of Typical Price.  D* option introduces
    '/ SMA functionality.  The width is adjusted to reflect equal precentage band size for each data point
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("KLT_UPPER", "OSIndi.CKeltnerChannel", "Indicator", "", , "H,L,C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function KeltnerChannelUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()

        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "KeltnerChannelUpper"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty
        Dim iRES1() As Single, iRES2() As Single

        Try

            Dim nIdxBase As Integer = 0
            ' afHigh alone sets the bar count for high, low and close. The fallback array below
            ' uses the same length.
            Dim nSizeDims As Integer = afHigh.Length

            'Call indicator
            If moIndicators.indKeltnerChannel(nIdxBase, nSizeDims, afHigh, afLow, afClose, nPeriods, iRES1, iRES2) Then
                ' The upper band comes from the first output array. KLT_LOWER calls the same
                ' routine and keeps the second array instead, so swapping the two would swap the
                ' bands.
                If Not OSIndi.CIndicatorLib.CleanData(iRES1) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The fallback replaces only the upper band array. The lower array is left
                ' untouched and is not returned.
                ReDim iRES1(afHigh.Length - 1)
            End If

            iRes = iRES1

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function
#End Region

#Region "K (Keltner Channel Classic)"
    '/ TITLE:   KLTC_LOWER
    '/ DESC:    Returns the LOWER Keltner Channel Bound
    '/
    '/ NOTE: This function was derived from _mdl_KeltnerChannel Indicator. Classic Keltner Channel is calculated
    '/ using SMA of Close.  New style calculates It with EMA of Typical Price.  D* option introduces
    '/ SMA functionality.  The width is adjusted to reflect equal precentage band size for each data point
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("KLTC_LOWER", "OSIndi.CKeltnerChannelClassic", "Indicator", "", , "H,L,C", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function KeltnerChannelClassicLower(ByVal nPeriods As Integer, ByVal nATRPeriods As Integer, ByVal fWidth As Single) As Single()

        ' Classic channel overload. nATRPeriods and fWidth are passed through unchanged together
        ' with nPeriods. The series come from SymbolData.
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "KeltnerChannelClassicLower"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty

        Try

            iRes = KeltnerChannelClassicLower(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose, nPeriods, nATRPeriods, fWidth)

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:   KLTC_LOWER
    '/ DESC:    Returns the LOWER Keltner Channel Bound
    '/
    '/ NOTE: This function was derived from _mdl_KeltnerChannel Indicator. Classic Keltner Channel is calculated
    '/ using SMA of Close.  New style calculates It with EMA of Typical Price.  D* option introduces
    '/ SMA functionality.  The width is adjusted to reflect equal precentage band size for each data point
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("KLTC_LOWER", "OSIndi.CKeltnerChannelClassic", "Indicator", "", , "H,L,C", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function KeltnerChannelClassicLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal nATRPeriods As Integer, ByVal fWidth As Single) As Single()

        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "KeltnerChannelClassicLower"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty
        Dim iRES1() As Single, iRES2() As Single

        Try

            Dim nIdxBase As Integer = 0
            ' afHigh alone sets the bar count for high, low and close. The fallback array below
            ' uses the same length.
            Dim nSizeDims As Integer = afHigh.Length

            'Call indicator
            If moIndicators.indKeltnerChannelClassic(nIdxBase, nSizeDims, afHigh, afLow, afClose, nPeriods, nATRPeriods, fWidth, iRES1, iRES2) Then
                ' As in KLT_LOWER, the lower band is the second output of the classic routine, and
                ' the first output is not returned here.
                If Not OSIndi.CIndicatorLib.CleanData(iRES2) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The fallback replaces only the lower band array. It keeps the result length
                ' equal to afHigh.Length.
                ReDim iRES2(afHigh.Length - 1)
            End If

            iRes = iRES2

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:   KLTC_UPPER
    '/ DESC:    Returns the UPPER Keltner Channel Bound
    '/
    '/ NOTE: This function was derived from _mdl_KeltnerChannel Indicator. Classic Keltner Channel is calculated
    '/ using SMA of Close.  New style calculates It with EMA of Typical Price.  D* option introduces
    '/ SMA functionality.  The width is adjusted to reflect equal precentage band size for each data point
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("KLTC_UPPER", "OSIndi.CKeltnerChannelClassic", "Indicator", "", , "H,L,C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function KeltnerChannelClassicUpper(ByVal nPeriods As Integer, ByVal nATRPeriods As Integer, ByVal fWidth As Single) As Single()

        ' Classic upper band overload. It has the same inputs as KLTC_LOWER, so both bands come
        ' from identical parameters.
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "KeltnerChannelClassicUpper"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty

        Try

            iRes = KeltnerChannelClassicUpper(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose, nPeriods, nATRPeriods, fWidth)

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:   KLTC_UPPER
    '/ DESC:    Returns the UPPER Keltner Channel Bound
    '/
    '/ NOTE: This function was derived from _mdl_KeltnerChannel Indicator. Classic Keltner Channel is calculated
    '/ using SMA of Close.  New style calculates It with EMA of Typical Price.  D* option introduces
    '/ SMA functionality.  The width is adjusted to reflect equal precentage band size for each data point
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("KLTC_UPPER", "OSIndi.CKeltnerChannelClassic", "Indicator", "", , "H,L,C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function KeltnerChannelClassicUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal nATRPeriods As Integer, ByVal fWidth As Single) As Single()

        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "KeltnerChannelClassicUpper"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty
        Dim iRES1() As Single, iRES2() As Single

        Try

            Dim nIdxBase As Integer = 0
            ' afHigh alone sets the bar count for high, low and close. The fallback array below
            ' uses the same length.
            Dim nSizeDims As Integer = afHigh.Length

            'Call indicator
            If moIndicators.indKeltnerChannelClassic(nIdxBase, nSizeDims, afHigh, afLow, afClose, nPeriods, nATRPeriods, fWidth, iRES1, iRES2) Then
                ' The upper band is the first output of the classic routine. KLTC_LOWER reads the
                ' second output from the identical call.
                If Not OSIndi.CIndicatorLib.CleanData(iRES1) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The fallback replaces only the upper band array. It keeps the result length
                ' equal to afHigh.Length.
                ReDim iRES1(afHigh.Length - 1)
            End If

            iRes = iRES1

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function
#End Region

#Region "K (more)"
    '/ TITLE:  KVO
    '/ DESC:   Klinger Volume Oscillator.
    '/		   This description comes from TradeStation help:
    '/	The Klinger Volume Oscillator is designed to predict price reversals in a market by 
    '/  comparing volume to price. If prices are making new highs but the Klinger Oscillator is 
    '/  showing lower highs (negative divergence), the rise in price is not supported by an increase 
    '/  in volume. The odds are that the price move may be nearing its end.
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("KVO", "OSIndi.CKlingerOscillator", "Indicator", "", , "H,L,C,V", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function KlingerOscillator(ByVal nPeriods As Integer) As Single()
        ' Script-facing KVO. It reads high, low, close and volume from SymbolData and returns only
        ' the oscillator line.
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "KlingerOscillator"

        Dim iRes As Single() = Nothing

        Dim sDetailedExceptionInfo As String = String.Empty

        Try
            'use index base..
            iRes = KlingerOscillator(SymbolData.ArrHigh(), SymbolData.ArrLow(), _
    SymbolData.ArrClose(), SymbolData.ArrVolume(), _
                        nPeriods)

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:  KVO
    '/ DESC:   Klinger Volume Oscillator.
    '/
    '/   The Klinger Oscillator is designed to predict price reversals in a market by 
    '/   comparing volume to price. If prices are making new highs but the Klinger Oscillator is 
    '/   showing lower highs (negative divergence), the rise in price is not supported by an increase 
    '/   in volume. The odds are that the price move may be nearing its end.
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("KVO", "OSIndi.CKlingerOscillator", "Indicator", "", , "H,L,C,V", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function KlingerOscillator(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
                                      ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
        Const NO_DISPATCH As Boolean = True

        Const sPROCEDURE As String = "KlingerOscillator"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty
        Dim iRES1 As Single(), iTrigger As Single()

        Try

            'attach all three indexes to indicator                  
            Dim nIdxBase As Integer = 0
            Dim nSizeDims As Integer = afClose.Length - 1

            'Call indicator to for KVO
            If moIndicators.indKlingerOscillator(nIdxBase, nSizeDims, nPeriods, _
                                                 afHigh, afLow, afClose, afVolume, _
                                                 iRES1, iTrigger) Then
                ' Only the oscillator line is returned and cleaned. iTrigger is filled by the same
                ' call, but this function does not return it.
                If Not OSIndi.CIndicatorLib.CleanData(iRES1) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The fallback is sized from afClose.Length, giving one zero per close value. For
                ' 250 closes that is 250 zeros.
                ReDim iRES1(afClose.Length - 1)
            End If

            iRes = iRES1

        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function

    '/ TITLE:  KVO_TRIGGER
    '/ DESC:   Klinger Volume Oscillator - Trigger.
    '/
    '/   The Klinger Trigger is designed to predict price reversals in a market by 
    '/   comparing volume to price. If prices are making new highs but the Klinger Oscillator is 
    '/   showing lower highs (negative divergence), the rise in price is not supported by an increase 
    '/   in volume. The odds are that the price move may be nearing its end.
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("KVO_TRIGGER", "OSIndi.CKlingerOscillator", "Indicator", "", , "H,L,C,V", Editor.CProperty.enuLongsShorts.None)> _
    Public Function KlingerOscillatorTrigger(ByVal nPeriods As Integer) As Single()

        ' Script-facing KVO_TRIGGER. It uses the same four series and nPeriods as KVO and
        ' delegates to the array overload of the same name.
        Const NO_DISPATCH As Boolean = True
        Const sPROCEDURE As String = "KlingerOscillatorTrigger"
        Dim iRes As Single() = Nothing
        Dim sDetailedExceptionInfo As String = String.Empty

        Try

            'use index base..
            iRes = KlingerOscillatorTrigger(SymbolData.ArrHigh(), SymbolData.ArrLow(), _
    SymbolData.ArrClose(), SymbolData.ArrVolume(), _
                        nPeriods)
        Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sDetailedExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetailedExceptionInfo, False)
        End Try

        Return iRes
    End Function
#End Region

End Module
