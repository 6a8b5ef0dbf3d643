' Builds market-breadth series lined up with a chart's bars, and applies element-wise math to a
' range of bars in Single arrays. indMarketBreadth turns an indicator and exchange pair into an
' index symbol and loads that series through the caller's data provider with the same periodicity
' and compression. It then passes both series to GetCloseArrays, which uses
' FindOverlappingDateRange to copy reference closes onto matching bars and marks bars outside the
' shared dates with FLT_FLOOR; CleanData can later replace those markers with 0 or the prior
' value. The math routines share one shape: they check nStartBar..nEndBar, resize the output with
' ReDim Preserve to nEndBar + 1 elements so bars outside the range keep earlier values, fill the
' range, and return True only when the loop finishes. Each public routine wraps its work in a
' filtered Catch that logs through LogError and leaves the result False.
Option Strict On


Imports EldeLin
Imports EldeLin.CIndicatorLibBase
Imports EldeLin.modOTError
Imports System.Runtime.InteropServices

Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase

#Region "Constants"

#End Region

#Region "Market Breadth"
    ''' <summary>
    ''' Returns False when the indicator has no mapping, when a VIX request names an unmapped
    ''' exchange, or when the symbol yields no data. On success afIndicator holds one value per bar
    ''' of oDP, nOffSet is the first oDP bar inside the dates both series share, and nNumRec is how
    ''' many bars from there are covered (see GetCloseArrays).
    ''' </summary>
    Public Overrides Function indMarketBreadth(nMarketBreadth As enuMarketBreadthIndicator, nExchange As enuMarketBreadthExchange, oDP As CNSDPBase, ByRef afIndicator() As Single, ByRef nOffSet As Integer, ByRef nNumRec As Integer) As Boolean
        Dim sError As String = String.Empty
        Try
            Dim s As String
            ' The indicator picks a suffix and the exchange later picks a prefix. For example,
            ' enuAbove50MA on enuNYSE becomes $NY50.N, and enuAdvanceDecline on enuGlobal becomes
            ' $AD.N.
            Select Case nMarketBreadth
                Case enuMarketBreadthIndicator.enuAbove50MA : s = "50.N"
                Case enuMarketBreadthIndicator.enuAbove150MA : s = "150.N"
                Case enuMarketBreadthIndicator.enuAbove200MA : s = "200.N"
                Case enuMarketBreadthIndicator.enu2W : s = "2W.N"
                Case enuMarketBreadthIndicator.enu4W : s = "4W.N"
                Case enuMarketBreadthIndicator.enuAdvanceDecline : s = "AD.N"
                Case enuMarketBreadthIndicator.enuTRIN : s = "AR.N"
                Case enuMarketBreadthIndicator.enuBullishPercentIndex : s = "BP.N"
                Case enuMarketBreadthIndicator.enuMcClellanOscillator : s = "MO.N"
                Case enuMarketBreadthIndicator.enuMcClellanSummationIndex : s = "MI.N"
                Case enuMarketBreadthIndicator.enuPutCallRatioEquities : s = "PCRE.N"
                Case enuMarketBreadthIndicator.enuPutCallRatioIndexes : s = "PCRI.N"
                Case enuMarketBreadthIndicator.enuPutCallRatioTotal : s = "PCRT.N"
                ' Each VIX variant has its own suffix chosen by exchange, and only the four CBOE
                ' exchanges are accepted here.
                Case enuMarketBreadthIndicator.enuVIX
                    Select Case nExchange
                        Case enuMarketBreadthExchange.enuCBOE : s = "VIX.N"
                        Case enuMarketBreadthExchange.enuCBOEMidCap : s = "VXO.N"
                        Case enuMarketBreadthExchange.enuCBOENASDAQ : s = "VXN.N"
                        Case enuMarketBreadthExchange.enuCBOERussell2000 : s = "VXD.N"
                        Case Else
                            indMarketBreadth = False
                            Exit Function
                    End Select
                    ' Forcing enuCBOE makes the prefix Select below fall to Case Else, so every
                    ' VIX variant gets a bare $ prefix; for example, enuCBOENASDAQ gives $VXN.N.
                    nExchange = enuMarketBreadthExchange.enuCBOE
                Case Else
                    indMarketBreadth = False
                    Exit Function
            End Select
            Dim sMarketBreadthSymbol As String
            Select Case nExchange
                Case enuMarketBreadthExchange.enuGlobal
                    sMarketBreadthSymbol = "$" & s
                Case enuMarketBreadthExchange.enuNYSE
                    sMarketBreadthSymbol = "$NY" & s
                Case enuMarketBreadthExchange.enuNASDAQ
                    sMarketBreadthSymbol = "$NQ" & s
                Case enuMarketBreadthExchange.enuAMEX
                    sMarketBreadthSymbol = "$AX" & s
                ' Exchanges not listed above, including the CBOE values, use the same bare prefix
                ' as enuGlobal.
                Case Else
                    sMarketBreadthSymbol = "$" & s
            End Select
            ' Requesting the same periodicity and compression as oDP keeps the reference bars
            ' comparable, so GetCloseArrays can match them date for date.
            Dim oMarketBreadthSymbol As CNSDPBase = oDP.GetDPEx(sMarketBreadthSymbol, "US", "", enuSymbolType.enuSymbolTypeIndex, oDP.Periodicity, oDP.Compression)
            If oMarketBreadthSymbol Is Nothing OrElse oMarketBreadthSymbol.NumRec <= 0 Then
                indMarketBreadth = False
                Exit Function
            End If
            ' GetCloseArrays uses nNumRec as its loop bound and then overwrites it with the
            ' covered bar count, so it must hold oDP's full length at this point.
            nNumRec = oDP.NumRec
            indMarketBreadth = GetCloseArrays(oDP, oMarketBreadthSymbol, afIndicator, nOffSet, nNumRec)
        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Both arrays must be non-empty and in ascending order, since only their first and last
    ''' elements are read. The range runs from the later start to the earlier end: series spanning
    ''' days 1–10 and 5–20 give 5–10, while 1–4 and 6–9 give a max before the min and return False.
    ''' </summary>
    Private Shared Function FindOverlappingDateRange(arrDates1() As DateTime, arrDates2() As DateTime, ByRef dDateMin As DateTime, ByRef dDateMax As DateTime) As Boolean
        Dim dDate1Min As DateTime = arrDates1(0)
        Dim dDate1Max As DateTime = arrDates1(arrDates1.Length - 1)
        Dim dDate2Min As DateTime = arrDates2(0)
        Dim dDate2Max As DateTime = arrDates2(arrDates2.Length - 1)

        If dDate2Min < dDate1Min Then
            dDateMin = dDate1Min
        Else
            dDateMin = dDate2Min
        End If

        If dDate2Max > dDate1Max Then
            dDateMax = dDate1Max
        Else
            dDateMax = dDate2Max
        End If

        If dDateMax < dDateMin Then
            FindOverlappingDateRange = False
        Else
            FindOverlappingDateRange = True
        End If
    End Function

    ''' <summary>
    ''' Fills afReferenceClose with one value per oDP bar: the reference close for the same date
    ''' inside the shared range, and FLT_FLOOR for bars outside it. nNumRec comes in as the number
    ''' of oDP bars to scan and goes out as the count of bars from nOffset up to the first bar past
    ''' the range.
    ''' </summary>
    Private Shared Function GetCloseArrays(oDP As CNSDPBase, oReferenceSymbol As CNSDPBase, ByRef afReferenceClose() As Single, ByRef nOffset As Integer, ByRef nNumRec As Integer) As Boolean

        ' ReDim without Preserve creates a fresh zeroed array. In-range bars whose date has no
        ' reference record stay 0, bars after an early return also stay 0, and the array is
        ' resized even when the function then returns False.
        ReDim afReferenceClose(oDP.NumRec - 1)
        Dim dDateMin As DateTime
        Dim dDateMax As DateTime
        If Not (FindOverlappingDateRange(oDP.ArrDate, oReferenceSymbol.ArrDate, dDateMin, dDateMax)) Then
            Return False
        Else
            ' nOffset marks where the shared range starts in oDP; together with nNumRec it tells
            ' the caller which stretch of afReferenceClose is usable.
            nOffset = oDP.FindRecordByDate(dDateMin)
            Dim nDestBar As Integer
            Dim nReferenceBar As Integer
            For nDestBar = 0 To nNumRec - 1
                ' And evaluates both sides, and the dates are compared against the inclusive range
                ' found by FindOverlappingDateRange.
                If oDP.Date(nDestBar) >= dDateMin And oDP.Date(nDestBar) <= dDateMax Then
                    nReferenceBar = oReferenceSymbol.FindRecordByDate(oDP.Date(nDestBar))
                    ' A negative index means there is no reference record on that date, so the
                    ' zero from the ReDim is kept.
                    If Not (nReferenceBar < 0) Then
                        afReferenceClose(nDestBar) = oReferenceSymbol.Close(nReferenceBar)
                    End If
                Else
                    afReferenceClose(nDestBar) = FLT_FLOOR
                    ' With oDP dates in ascending order, the first bar after dDateMax ends the
                    ' overlap. Example: with 10 bars and an overlap on bars 2 through 7, bars 0, 1
                    ' and 8 get FLT_FLOOR, bar 9 stays 0, and nNumRec = 8 - 2 = 6.
                    If oDP.Date(nDestBar) > dDateMax Then
                        nNumRec = nDestBar - nOffset
                        Return True
                    End If
                End If
            Next nDestBar
            ' After a completed For loop nDestBar equals nNumRec, so when the range runs to the
            ' last bar this is the scanned length minus nOffset.
            nNumRec = nDestBar - nOffset
            Return True
        End If
    End Function


#End Region

#Region "CleanData()"
    ''' <summary>
    ''' Shortcut for CleanData with bUsePrevisousValue False, so every FLT_FLOOR becomes 0.
    ''' </summary>
    Public Shared Function CleanData(afIndicator() As Single) As Boolean
        Dim sError As String = String.Empty
        Try

            CleanData = CleanData(afIndicator, False)

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Works in place on the caller's array. Returns True only if at least one element was a real
    ''' value; an empty array, or one made only of markers, returns False even though the markers
    ''' were replaced.
    ''' </summary>
    Public Shared Function CleanData(afIndicator() As Single, ByVal bUsePrevisousValue As Boolean) As Boolean
        Dim sError As String = String.Empty
        Try
            If afIndicator Is Nothing Then
                Return False
            End If

            Dim i As Integer
            Dim bSuccess As Boolean
            For i = 0 To afIndicator.Length - 1
                If afIndicator(i) = FLT_FLOOR Then
                    ' The previous element has already been cleaned, so a run of markers carries
                    ' the last real value forward: {FLT_FLOOR, 5, FLT_FLOOR, FLT_FLOOR} becomes
                    ' {0, 5, 5, 5}. A marker at index 0 has no predecessor and gets 0.
                    If bUsePrevisousValue AndAlso i > 0 Then
                        afIndicator(i) = afIndicator(i - 1)
                    Else
                        afIndicator(i) = 0
                    End If
                Else
                    bSuccess = True
                End If
            Next

            Return bSuccess

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function
#End Region

#Region "Math And Statistics"

    ''' <summary>
    ''' Rolling sum over nPeriods bars. Bars before nStartBar + nPeriods - 1 get no value written
    ''' and keep whatever ReDim Preserve left there.
    ''' </summary>
    Public Overrides Function indSummation(nStartBar As Integer, nEndBar As Integer, nPeriods As Integer, ByRef afData() As Single, ByRef afSummation() As Single) As Boolean
        Dim sError As String = String.Empty
        Try

            ' The resize happens before validation, so afSummation is resized to nEndBar + 1
            ' elements even when the arguments are then rejected.
            ReDim Preserve afSummation(nEndBar)
            indSummation = False
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function
            If nEndBar < 0 Then Exit Function
            If nPeriods <= 0 Then Exit Function

            Dim nInsertBar As Integer
            Dim nRemoveBar As Integer
            Dim nBar As Integer
            Dim fSummation As Single

            For nBar = nStartBar To nEndBar
                nInsertBar = nBar
                ' This is the oldest bar of the current window; it is subtracted after storing so
                ' that the next addition yields the following window.
                nRemoveBar = nBar - (nPeriods - 1)
                fSummation = fSummation + afData(nInsertBar)
                ' Example with data 1, 2, 3, 4 from bar 0 and nPeriods 3: bar 2 stores 6 and drops
                ' 1, leaving 5; bar 3 adds 4, stores 9 (2 + 3 + 4) and drops 2.
                If nBar >= (nStartBar + nPeriods - 1) Then
                    afSummation(nBar) = fSummation
                    fSummation = fSummation - afData(nRemoveBar)
                End If
            Next nBar

            indSummation = True

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function


    ''' <summary>
    ''' Running total starting at nStartBar; data 1, 2, 3 yields 1, 3, 6. Bars below nStartBar keep
    ''' their previous contents.
    ''' </summary>
    Public Overrides Function indCumulativeSum(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afCumuSum() As Single) As Boolean
        Dim sError As String = String.Empty
        Try
            ' Rejected ranges return before the resize, leaving afCumuSum untouched and the result
            ' False by default.
            If (nStartBar < 0 Or nStartBar > nEndBar) Then Exit Function
            If nEndBar < 0 Then Exit Function

            ReDim Preserve afCumuSum(nEndBar)
            indCumulativeSum = False

            Dim nBar As Integer
            afCumuSum(nStartBar) = afData(nStartBar)

            For nBar = nStartBar + 1 To nEndBar
                afCumuSum(nBar) = afCumuSum(nBar - 1) + afData(nBar)
            Next nBar

            indCumulativeSum = True

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Floating-point Mod keeps the sign of the value, so 3.25 gives 0.25 and -2.75 gives -0.75.
    ''' </summary>
    Public Overrides Function indFracPortion(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afFraction() As Single) As Boolean
        Dim sError As String = String.Empty
        Try
            If (nStartBar < 0 Or nStartBar > nEndBar) Then Exit Function
            If nEndBar < 0 Then Exit Function

            ReDim Preserve afFraction(nEndBar)
            indFracPortion = False

            Dim nBar As Integer
            For nBar = nStartBar To nEndBar
                afFraction(nBar) = afData(nBar) Mod 1
            Next nBar

            indFracPortion = True

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Fix truncates toward zero before conversion, so 2.7 gives 2 and -2.7 gives -2. CInt raises
    ''' OverflowException for values outside the Integer range.
    ''' </summary>
    Public Overrides Function indInteger(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef anInteger() As Integer) As Boolean
        Dim sError As String = String.Empty
        Try
            If (nStartBar < 0 Or nStartBar > nEndBar) Then Exit Function
            If nEndBar < 0 Then Exit Function

            ReDim Preserve anInteger(nEndBar)
            indInteger = False

            Dim nBar As Integer
            For nBar = nStartBar To nEndBar
                anInteger(nBar) = CInt(Fix(afData(nBar)))
            Next nBar

            indInteger = True

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Natural logarithm for each bar. Math.Log returns negative infinity for 0 and NaN for
    ''' negative values, and both pass into the output unchanged.
    ''' </summary>
    Public Overrides Function indLog(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afLog() As Single) As Boolean
        Dim sError As String = String.Empty
        Try
            If (nStartBar < 0 Or nStartBar > nEndBar) Then Exit Function
            If nEndBar < 0 Then Exit Function

            ReDim Preserve afLog(nEndBar)
            indLog = False

            Dim nBar As Integer
            For nBar = nStartBar To nEndBar
                afLog(nBar) = CSng(Math.Log(afData(nBar)))
            Next nBar

            indLog = True

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Math.Abs on a Single returns a Single, so unlike the Double-based routines no narrowing is
    ''' needed.
    ''' </summary>
    Public Overrides Function indAbsoluteValue(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afAbsolute() As Single) As Boolean
        Dim sError As String = String.Empty
        Try
            If (nStartBar < 0 Or nStartBar > nEndBar) Then Exit Function
            If nEndBar < 0 Then Exit Function

            ReDim Preserve afAbsolute(nEndBar)
            indAbsoluteValue = False

            Dim nBar As Integer
            For nBar = nStartBar To nEndBar
                afAbsolute(nBar) = Math.Abs(afData(nBar))
            Next nBar

            indAbsoluteValue = True

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Math.Exp works in Double. Results beyond the Single range, from inputs above roughly 88.7,
    ''' become positive infinity when narrowed by CSng.
    ''' </summary>
    Public Overrides Function indExponential(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afExp() As Single) As Boolean
        Dim sError As String = String.Empty
        Try
            If (nStartBar < 0 Or nStartBar > nEndBar) Then Exit Function
            If nEndBar < 0 Then Exit Function

            ReDim Preserve afExp(nEndBar)
            indExponential = False

            Dim nBar As Integer
            For nBar = nStartBar To nEndBar
                afExp(nBar) = CSng(Math.Exp(afData(nBar)))
            Next nBar

            indExponential = True

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    Public Overrides Function indRaiseToPower(nStartBar As Integer, nEndBar As Integer, dblPow As Double, ByRef afData() As Single, ByRef afResult() As Single) As Boolean
        Dim sError As String = String.Empty
        Try
            If (nStartBar < 0 Or nStartBar > nEndBar) Then Exit Function
            If nEndBar < 0 Then Exit Function

            ReDim Preserve afResult(nEndBar)
            indRaiseToPower = False

            Dim nBar As Integer
            For nBar = nStartBar To nEndBar
                ' A negative base with a fractional power, e.g. (-8)^1.5 or (-8)^-0.5, gets the
                ' marker instead of a computed value. Math.Sign throws ArithmeticException on
                ' NaN input.
                If Math.Sign(afData(nBar)) = -1 And dblPow Mod 1 <> 0 Then
                    ' This marker is the same value that CleanData later turns into 0 or the
                    ' previous value.
                    afResult(nBar) = FLT_FLOOR
                Else
                    ' Whole-number powers allow negative bases, so (-8)^2 gives 64 and (-2)^3
                    ' gives -8. A zero base with a negative power gives positive infinity.
                    afResult(nBar) = CSng(Math.Pow(afData(nBar), dblPow))
                End If
            Next nBar

            indRaiseToPower = True

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Math.Round widens each Single to Double and rounds halves to the even neighbour, so 2.5
    ''' gives 2 and 3.5 gives 4.
    ''' </summary>
    Public Overrides Function indRoundTheArray(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afRound() As Single) As Boolean
        Dim sError As String = String.Empty
        Try
            If (nStartBar < 0 Or nStartBar > nEndBar) Then Exit Function
            If nEndBar < 0 Then Exit Function

            ReDim Preserve afRound(nEndBar)
            indRoundTheArray = False

            Dim nBar As Integer
            ' The upper bound is capped at afData's last index, so a shorter input leaves the
            ' remaining bars of afRound untouched instead of throwing.
            For nBar = nStartBar To Math.Min(nEndBar, UBound(afData))
                afRound(nBar) = CSng(Math.Round(afData(nBar)))
            Next nBar

            indRoundTheArray = True

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Midpoint of the highest and lowest value over each nPeriods window; for example, a high of
    ''' 10 and a low of 4 give 4 + (10 - 4) / 2 = 7.
    ''' </summary>
    Public Overrides Function indMidPoint(nStartBar As Integer, nEndBar As Integer, nPeriods As Integer, ByRef afData() As Single, ByRef afMid() As Single) As Boolean
        Dim sError As String = String.Empty
        Try
            If (nStartBar < 0 Or nStartBar > nEndBar) Then Exit Function
            If nEndBar < 0 Then Exit Function
            If nPeriods <= 0 Then Exit Function

            ReDim Preserve afMid(nEndBar)
            Dim afHighestHigh(nEndBar) As Single
            Dim afLowestLow(nEndBar) As Single

            indMidPoint = False

            ' Both helpers take a start bar and a bar count (nEndBar - nStartBar + 1), not an end
            ' bar. And evaluates both calls even when the first one fails.
            If indHighestHigh(nStartBar, nEndBar - nStartBar + 1, afData, nPeriods, afHighestHigh) _
             And indLowestLow(nStartBar, nEndBar - nStartBar + 1, afData, nPeriods, afLowestLow) Then

                Dim nBar As Integer
                For nBar = nStartBar To nEndBar
                    ' Bars before the first full window get 0 rather than a value built from a
                    ' partial window.
                    If nBar >= (nStartBar + nPeriods - 1) Then
                        afMid(nBar) = afLowestLow(nBar) + ((afHighestHigh(nBar) - afLowestLow(nBar)) / 2)
                    Else
                        afMid(nBar) = 0
                    End If
                Next nBar

                indMidPoint = True

            Else
                indMidPoint = False
            End If

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Flips the sign of each bar. Negating 0 yields negative zero, which still compares equal to
    ''' 0.
    ''' </summary>
    Public Overrides Function indNegateTheArray(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afNeg() As Single) As Boolean
        Dim sError As String = String.Empty
        Try
            If (nStartBar < 0 Or nStartBar > nEndBar) Then Exit Function
            If nEndBar < 0 Then Exit Function

            ReDim Preserve afNeg(nEndBar)
            indNegateTheArray = False

            Dim nBar As Integer
            For nBar = nStartBar To nEndBar
                afNeg(nBar) = -afData(nBar)
            Next nBar

            indNegateTheArray = True

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Math.Sign is 1 only for positive values, so zero and negative values give 0 (9 gives 3, -4
    ''' gives 0). NaN makes Math.Sign throw ArithmeticException, which leaves the result False if
    ''' the filter handles it.
    ''' </summary>
    Public Overrides Function indSquareRoot(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afSqRoot() As Single) As Boolean
        Dim sError As String = String.Empty
        Try
            If (nStartBar < 0 Or nStartBar > nEndBar) Then Exit Function
            If nEndBar < 0 Then Exit Function

            ReDim Preserve afSqRoot(nEndBar)
            indSquareRoot = False

            Dim nBar As Integer
            For nBar = nStartBar To nEndBar
                If Math.Sign(afData(nBar)) = 1 Then
                    afSqRoot(nBar) = CSng(Math.Sqrt(afData(nBar)))
                Else
                    afSqRoot(nBar) = 0
                End If
            Next nBar

            indSquareRoot = True

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Math.Sin expects radians, so degree inputs must be converted before the call; for example,
    ''' 1.5708 gives about 1.
    ''' </summary>
    Public Overrides Function indSine(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afSine() As Single) As Boolean
        Dim sError As String = String.Empty
        Try
            If (nStartBar < 0 Or nStartBar > nEndBar) Then Exit Function
            If nEndBar < 0 Then Exit Function

            ReDim Preserve afSine(nEndBar)
            indSine = False

            Dim nBar As Integer
            For nBar = nStartBar To nEndBar
                afSine(nBar) = CSng(Math.Sin(afData(nBar)))
            Next nBar

            indSine = True

        Catch exception As Exception When (FilterNativeException(Marshal.GetExceptionPointers, sError))
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

#End Region

End Class
