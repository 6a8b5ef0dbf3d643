Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin.modOTError

Partial Public Module _modIndicators

    ''' <summary> The Trix momentum oscillator is a diffusion calculation that shows the rate of change in a triple exponentially smoothed moving average of a stock's price. 
    ''' The goal is to highlight the divergences and filter unwanted market noise. 
    ''' The Trix Momentum Oscillator can be used to search for divergences and overbought/oversold situations. </summary>
    ''' <remarks> The Trix Momentum Oscillator is calculated as follows:
    ''' TRIXMom(nPeriods) = 100*(TempTRIX - TempTRIX[1])/TempTRIX[1]
    ''' Where: TempTRIX is the same as the Trix indicator</remarks>
    ''' <param name="afData">The keyword Data</param>
    ''' <param name="nPeriods">The number of periods to average</param> 
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("TRIX_MOM", "OSIndi.CTrixMomentum", "Indicator",
       "TempTRIX = TRIX(Data, nPeriods)," & vbNewLine &
       "TRIXMom = 100*(TempTRIX - TempTRIX[1])/TempTRIX[1]",
       "", "C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function TrixMomentum(afData() As Single,
                                 nPeriods As Integer) As Single()

        ' This runs the Trix momentum over the whole of afData as one range. If TempTRIX was 2.0
        ' on the previous bar and is 2.1 now, the result is 100*(2.1 - 2.0)/2.0 = 5. The result is
        ' always either the library output, a zero series of the input length, or Nothing after a
        ' logged exception.
        Dim sSaveExceptionStack As String = String.Empty
        Dim nStartRow As Integer
        Dim nEndRow As Integer
        Dim adOutData() As Single = Nothing

        ' The When clause runs before the stack unwinds, so Marshal.GetExceptionPointers still
        ' describes the faulting exception. Any exception for which FilterNativeException returns
        ' False is not caught here and leaves the function.
        Try
            nStartRow = 0
            ' The end row is the element count, not the last index, so 100 bars give rows 0 to
            ' 100. If afData is Nothing, this line throws before the library is called, and the
            ' Catch handles it.
            nEndRow = afData.Length()

            If moIndicators.indTrixMomentum(nStartRow, nEndRow, afData, nPeriods, adOutData) Then

                ' CleanData runs only after the library reports success. If it returns False, the
                ' failure flag is raised but adOutData is still returned, so a caller that sees
                ' numbers must check the flag to tell them apart from a clean run.
                If Not OSIndi.CIndicatorLib.CleanData(adOutData) Then _SetVBAFailure(True)
            Else
                ' A library failure is not an exception. The flag is raised, and a zero-filled
                ' series is still returned so later per-bar code keeps working.
                _SetVBAFailure(True)
                ' The series has one element per input bar because ReDim zero-fills it. For
                ' example, 100 bars give indices 0 to 99, all 0. An empty input gives ReDim(-1),
                ' which is a zero-length array, not Nothing.
                ReDim adOutData(afData.Length() - 1)
            End If

            ' This line is reached only after the library call has returned, either with its
            ' result or with the zero series from the failure branch.
            TrixMomentum = adOutData

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            ' On this path the function name is never assigned, so the caller gets Nothing rather
            ' than the zero-filled series of the failure branch.
            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Typical Price subtracts the closing price from each period's high, low, and closing price and averages the results. </summary>
    ''' <remarks> The Typical Price is calculated as follows:
    ''' TypPrice = [Close + High + Low]/3
    ''' Where: Close, High, and Low are the closing price, high price, and low price, respectively</remarks>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("TYPICAL", "OSIndi.CTypicalPrice", "Indicator",
       "TypPrice = [Close + High + Low]/3",
       "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function TypicalPrice() As Single()

        ' This overload reads the current symbol's high, low and close series and delegates to the
        ' array overload. That overload catches its own exceptions and returns Nothing after
        ' logging, and that Nothing passes straight through here. This Catch sees only failures in
        ' reading SymbolData, or exceptions the inner filter did not catch.
        Dim sSaveExceptionStack As String = String.Empty

        Try
            TypicalPrice = TypicalPrice(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose)

            Exit Function

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Typical Price subtracts the closing price from each period's high, low, and closing price and averages the results. </summary>
    ''' <remarks> The Typical Price is calculated as follows:
    ''' TypPrice = [Close + High + Low]/3
    ''' Where: Close, High, and Low are the closing price, high price, and low price, respectively</remarks>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("TYPICAL", "OSIndi.CTypicalPrice", "Indicator",
       "TypPrice = [Close + High + Low]/3",
       "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function TypicalPrice(afHigh() As Single,
                                 afLow() As Single,
                                 afClose() As Single) As Single()

        ' Each bar is averaged on its own. For example, High 12, Low 8 and Close 10 give (10 + 12
        ' + 8)/3 = 10.
        Dim sSaveExceptionStack As String = String.Empty
        Dim nStartRow As Integer
        Dim nEndRow As Integer
        Dim adOutData() As Single = Nothing

        Try
            nStartRow = 0
            ' The row range comes from afHigh alone. afLow and afClose are handed the same range,
            ' so they must be at least as long as afHigh.
            nEndRow = afHigh.Length()

            If moIndicators.indTypicalPrice(nStartRow, nEndRow, afHigh, afLow, afClose, adOutData) Then

                If Not OSIndi.CIndicatorLib.CleanData(adOutData) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The zero series on failure takes its length from afHigh, the same array that set
                ' the row range.
                ReDim adOutData(afHigh.Length() - 1)
            End If

            TypicalPrice = adOutData

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Ultimate Oscillator attempts to keep the best aspects of Momentum oscillators while reducing the chance of spurious movements and smoothing the oscillator trace. </summary>
    ''' <remarks> The Ultimate Oscillator is calculated as follows:
    ''' BP = Close - TL
    ''' TL = Min (Low,Close[1])
    ''' TR = Max (High, Close[1])
    ''' Average7 = Sum (BP,Period1) / Sum (TR,Period1)
    ''' Average14 = Sum (BP,Period2) / Sum (TR,Period2)
    ''' Average28 = Sum (BP,Period3) / Sum (TR,Period3)
    ''' Ultimate Oscillator = 100* [(4* Average7) + (2*Average14) + Average28)] / (4 + 2 + 1)
    ''' Where: Close, High, and Low are the closing, high, and low prices, respectively</remarks>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("ULT", "OSIndi.CUltimateOscillator", "Indicator",
       "BP = Close - TL" & vbNewLine &
       "TL = Min (Low,Close[1])" & vbNewLine &
       "TR = Max (High, Close[1])" & vbNewLine &
       "Average7 = Sum (BP,Period1) / Sum (TR,Period1)" & vbNewLine &
       "Average14 = Sum (BP,Period2) / Sum (TR,Period2)" & vbNewLine &
       "Average28 = Sum (BP,Period3) / Sum (TR,Period3)" & vbNewLine &
       "UltOsc = 100* [(4* Average7) + (2*Average14) + Average28)] / (4 + 2 + 1)",
       "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function UltimateOscillator(nPeriods1 As Integer,
                                       nPeriods2 As Integer,
                                       nPeriods3 As Integer) As Single()

        ' This delegates with the current symbol's high, low and close series. The three periods
        ' are passed through unchanged and in the same order.
        Dim sSaveExceptionStack As String = String.Empty

        Try
            UltimateOscillator = UltimateOscillator(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2, nPeriods3)

            Exit Function

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Ultimate Oscillator attempts to keep the best aspects of Momentum oscillators while reducing the chance of spurious movements and smoothing the oscillator trace. </summary>
    ''' <remarks> The Ultimate Oscillator is calculated as follows:
    ''' BP = Close - TL
    ''' TL = Min (Low,Close[1])
    ''' TR = Max (High, Close[1])
    ''' Average7 = Sum (BP,Period1) / Sum (TR,Period1)
    ''' Average14 = Sum (BP,Period2) / Sum (TR,Period2)
    ''' Average28 = Sum (BP,Period3) / Sum (TR,Period3)
    ''' Ultimate Oscillator = 100* [(4* Average7) + (2*Average14) + Average28)] / (4 + 2 + 1)
    ''' Where: Close, High, and Low are the closing, high, and low prices, respectively</remarks>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("ULT", "OSIndi.CUltimateOscillator", "Indicator",
       "BP = Close - TL" & vbNewLine &
       "TL = Min (Low,Close[1])" & vbNewLine &
       "TR = Max (High, Close[1])" & vbNewLine &
       "Average7 = Sum (BP,Period1) / Sum (TR,Period1)" & vbNewLine &
       "Average14 = Sum (BP,Period2) / Sum (TR,Period2)" & vbNewLine &
       "Average28 = Sum (BP,Period3) / Sum (TR,Period3)" & vbNewLine &
       "UltOsc = 100* [(4* Average7) + (2*Average14) + Average28)] / (4 + 2 + 1)",
       "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function UltimateOscillator(afHigh() As Single,
                                       afLow() As Single,
                                       afClose() As Single,
                                       nPeriods1 As Integer,
                                       nPeriods2 As Integer,
                                       nPeriods3 As Integer) As Single()
        ' The three averages are weighted 4, 2 and 1 and divided by 7. For example, averages of
        ' 0.6, 0.5 and 0.4 give 100*(2.4 + 1.0 + 0.4)/7 ≈ 54.29.
        Dim sSaveExceptionStack As String = String.Empty
        Dim nStartRow As Integer
        Dim nEndRow As Integer
        Dim adOutData() As Single = Nothing

        Try
            nStartRow = 0
            ' The row count comes from afHigh. afLow and afClose must cover the same rows.
            nEndRow = afHigh.Length()

            If moIndicators.indUltimateOscillator(nStartRow, nEndRow, afHigh, afLow, afClose, nPeriods1, nPeriods2, nPeriods3, adOutData) Then

                If Not OSIndi.CIndicatorLib.CleanData(adOutData) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The failure series is sized from afHigh, so it matches the row range that was
                ' requested.
                ReDim adOutData(afHigh.Length() - 1)
            End If

            UltimateOscillator = adOutData

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Vertical Horizontal Filter uses moving averages to distinguish between trending and trading range oscillating price action </summary>
    ''' <remarks> The Vertical Horizontal Filter is calculated as follows:
    ''' VHF(nPeriods) = (HC(nPeriods)-LC(nPeriods)) / SUM(ABS(ROC(1))), nPeriods)
    ''' where: 
    ''' 1) ROC(1) is the 1 period Rate of Change
    ''' 2) SUM(ROC(1)),n is the Summation of the 1 period RoC over n periods
    ''' 3) HC(n) is the Highest Close over n periods
    ''' 4) LC(n) is the Lowest Close over n periods</remarks>
    ''' <param name="nPeriods">The number of periods to examine</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VHF", "OSIndi.CVerticalHorizontalFilter", "Indicator",
       "VHF(nPeriods) = (HC(nPeriods)-LC(nPeriods)) / SUM(ABS(ROC(1))), nPeriods)",
       "", "C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function VerticalHorizontalFilter(nPeriods As Integer) As Single()

        ' Only the close series is used. It is passed to the array overload together with the
        ' period.
        Dim sSaveExceptionStack As String = String.Empty

        Try
            VerticalHorizontalFilter = VerticalHorizontalFilter(SymbolData.ArrClose, nPeriods)

            Exit Function

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

    End Function

    ''' <summary> The Vertical Horizontal Filter uses moving averages to distinguish between trending and trading range oscillating price action </summary>
    ''' <remarks> The Vertical Horizontal Filter is calculated as follows:
    ''' VHF(nPeriods) = (HC(nPeriods)-LC(nPeriods)) / SUM(ABS(ROC(1))), nPeriods)
    ''' where: 
    ''' 1) ROC(1) is the 1 period Rate of Change
    ''' 2) SUM(ROC(1)),n is the Summation of the 1 period RoC over n periods
    ''' 3) HC(n) is the Highest Close over n periods
    ''' 4) LC(n) is the Lowest Close over n periods</remarks>
    ''' <param name="nPeriods">The number of periods to examine</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VHF", "OSIndi.CVerticalHorizontalFilter", "Indicator",
       "VHF(nPeriods) = (HC(nPeriods)-LC(nPeriods)) / SUM(ABS(ROC(1))), nPeriods)",
       "", "C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function VerticalHorizontalFilter(afData() As Single,
                                             nPeriods As Integer) As Single()
        ' This runs over afData as a single range. Any series can be passed here, not only closes.
        Dim sSaveExceptionStack As String = String.Empty
        Dim nStartRow As Integer
        Dim nEndRow As Integer
        Dim adOutData() As Single = Nothing

        Try
            nStartRow = 0
            ' As elsewhere, the end row is the element count. A 0-length afData gives the range 0
            ' to 0.
            nEndRow = afData.Length()

            If moIndicators.indVerticalHorizontalFilter(nStartRow, nEndRow, afData, nPeriods, adOutData) Then

                If Not OSIndi.CIndicatorLib.CleanData(adOutData) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim adOutData(afData.Length() - 1)
            End If

            VerticalHorizontalFilter = adOutData

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> Volatility Breakout is designed to indicate when Volatility is moving from a low to high state, i.e. breaking out.This can be used to signal when a potential breakout is occurring,i.e.the end of a trading range or channel.</summary>
    ''' <remarks> Volatility Breakout is calculated as follows:
    ''' VTY_BREAK(nPeriods1,nPeriods2) = Diff(nPeriods1) / CMA(nPeriods2)
    ''' where:
    ''' 1) Diff(nPeriods1) = MA(High,nPeriods1)-MA(Low,nPeriods1)
    ''' 2) CMA(nPeriods2) is the Chaiken Moving Average with nPeriods2</remarks>
    ''' <param name="nPeriods1">The number of bars to use in calculating the difference between the high/low</param>
    ''' <param name="nPeriods2">The number of bars to calculate the Chaikin Moving Average</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VTY_BREAK", "OSIndi.CVolatilityBreakout", "Indicator",
       "VTY_BREAK(nPeriods1,nPeriods2) = Diff(nPeriods1) / CMA(nPeriods2)",
       "", "O,H,L,C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function VolatilityBreakout(nPeriods1 As Integer,
                                       nPeriods2 As Integer) As Single()

        ' All four price series of the current symbol are passed, in the order open, high, low,
        ' close, to match the array overload's parameters.
        Dim sSaveExceptionStack As String = String.Empty

        Try
            VolatilityBreakout = VolatilityBreakout(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2)

            Exit Function

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> Volatility Breakout is designed to indicate when Volatility is moving from a low to high state, i.e. breaking out.This can be used to signal when a potential breakout is occurring,i.e.the end of a trading range or channel.</summary>
    ''' <remarks> Volatility Breakout is calculated as follows:
    ''' VTY_BREAK(nPeriods1,nPeriods2) = Diff(nPeriods1) / CMA(nPeriods2)
    ''' where:
    ''' 1) Diff(nPeriods1) = MA(High,nPeriods1)-MA(Low,nPeriods1)
    ''' 2) CMA(nPeriods2) is the Chaiken Moving Average with nPeriods2</remarks>
    ''' <param name="nPeriods1">The number of bars to use in calculating the difference between the high/low</param>
    ''' <param name="nPeriods2">The number of bars to calculate the Chaikin Moving Average</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VTY_BREAK", "OSIndi.CVolatilityBreakout", "Indicator",
       "VTY_BREAK(nPeriods1,nPeriods2) = Diff(nPeriods1) / CMA(nPeriods2)",
       "", "O,H,L,C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function VolatilityBreakout(afOpen() As Single,
                                       afHigh() As Single,
                                       afLow() As Single,
                                       afClose() As Single,
                                       nPeriods1 As Integer,
                                       nPeriods2 As Integer) As Single()
        ' The difference of the high and low averages is divided by the Chaikin moving average.
        ' Both periods are passed through unchanged.
        Dim sSaveExceptionStack As String = String.Empty
        Dim nStartRow As Integer
        Dim nEndRow As Integer
        Dim adOutData() As Single = Nothing

        Try
            nStartRow = 0
            ' The row count comes from afOpen. afHigh, afLow and afClose must be at least as long.
            nEndRow = afOpen.Length()

            If moIndicators.indVolatilityBreakout(nStartRow, nEndRow, afOpen, afHigh, afLow, afClose, nPeriods1, nPeriods2, adOutData) Then

                If Not OSIndi.CIndicatorLib.CleanData(adOutData) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The failure series is sized from afOpen, the array that set the row range.
                ReDim adOutData(afOpen.Length() - 1)
            End If

            VolatilityBreakout = adOutData

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Volatility Bands strategy shows how Volatility can be used to display the upper and lower price bands for breakout strategies. </summary>
    ''' <remarks> The Volatility Bands are calculated as follows: 
    ''' 1) Volatility Breakout Upper Bound = AvgHigh + (Percent*[HC(nPeriods)-LC(nPeriods)])
    ''' 2) Volatility Breakout Lower Bound = AvgLow - (Percent*[HC(nPeriods)-LC(nPeriods)])
    ''' Where:
    ''' 1) AvgHigh is the average of all of the High prices within the specified period
    ''' 2) AvgLow is the average of all of the Low prices within the specified period
    ''' 3) Percent is the percentage range to use for calculating the breakout bounds
    ''' 4) HC is the maximum High price within the specified period
    ''' 5) LC is the minimum Low price within the specified period
    ''' 6) nPeriods is the number of bars considered within the range</remarks>
    ''' <param name="fPercent">A percentage range of the maximum/minimum closing prices over the specified periods to use for the bands</param>
    ''' <param name="nPeriods">The number of bars over which to calculate the average high/low prices</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VTYB_LOWER", "OSIndi.CVolatilityBreakoutBands", "Indicator",
       "VTY_BREAK_LOWER = AvgLow - (Percent*[HC(nPeriods)-LC(nPeriods)])",
       "", "H,L,C", Editor.CProperty.enuLongsShorts.Shorts)>
    Public Function VolatilityBreakoutLower(nPeriods As Integer,
                                            fPercent As Single) As Single()
        ' fPercent is passed on as the overload's fRange argument. Arguments are matched by
        ' position, so nPeriods must come before the percent.
        Dim sSaveExceptionStack As String = String.Empty

        Try
            VolatilityBreakoutLower = VolatilityBreakoutLower(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fPercent)

            Exit Function

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Volatility Bands strategy shows how Volatility can be used to display the upper and lower price bands for breakout strategies. </summary>
    ''' <remarks> The Volatility Bands are calculated as follows: 
    ''' 1) Volatility Breakout Upper Bound = AvgHigh + (Percent*[HC(nPeriods)-LC(nPeriods)])
    ''' 2) Volatility Breakout Lower Bound = AvgLow - (Percent*[HC(nPeriods)-LC(nPeriods)])
    ''' Where:
    ''' 1) AvgHigh is the average of all of the High prices within the specified period
    ''' 2) AvgLow is the average of all of the Low prices within the specified period
    ''' 3) Percent is the percentage range to use for calculating the breakout bounds
    ''' 4) HC is the maximum High price within the specified period
    ''' 5) LC is the minimum Low price within the specified period
    ''' 6) nPeriods is the number of bars considered within the range</remarks>
    ''' <param name="fRange">A percentage range of the maximum/minimum closing prices over the specified periods to use for the bands</param>
    ''' <param name="nPeriods">The number of bars over which to calculate the average high/low prices</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VTYB_LOWER", "OSIndi.CVolatilityBreakoutBands", "Indicator",
       "VTY_BREAK_LOWER = AvgLow - (Percent*[HC(nPeriods)-LC(nPeriods)])",
       "", "H,L,C", Editor.CProperty.enuLongsShorts.Shorts)>
    Public Function VolatilityBreakoutLower(afHigh() As Single,
                                            afLow() As Single,
                                            afClose() As Single,
                                            nPeriods As Integer,
                                            fRange As Single) As Single()
        ' One library call builds both bands, and this function keeps only the lower one. A
        ' formula that uses both VTYB_LOWER and VTYB_UPPER therefore runs the range calculation
        ' twice. For example, with AvgLow 47, HC 52, LC 46 and a Percent value of 0.5, the lower
        ' bound is 47 - 0.5*6 = 44.
        Dim sSaveExceptionStack As String = String.Empty
        Dim nStartRow As Integer
        Dim nEndRow As Integer
        Dim adOutUpper() As Single = Nothing
        Dim adOutLower() As Single = Nothing

        Try
            nStartRow = 0
            ' The row count comes from afHigh. afLow and afClose are handed the same range.
            nEndRow = afHigh.Length()

            If moIndicators.indVolatilityBreakoutRange(nStartRow, nEndRow, afHigh, afLow, afClose, nPeriods, fRange, adOutUpper, adOutLower, Nothing) Then

                ' Only the lower band is cleaned and returned. adOutUpper is filled by the same
                ' call but goes no further.
                If Not OSIndi.CIndicatorLib.CleanData(adOutLower) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' On failure only the lower array is sized. It is zero-filled to the length of
                ' afHigh.
                ReDim adOutLower(afHigh.Length() - 1)
            End If

            VolatilityBreakoutLower = adOutLower

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Volatility Bands strategy shows how Volatility can be used to display the upper and lower price bands for breakout strategies. </summary>
    ''' <remarks> The Volatility Bands are calculated as follows: 
    ''' 1) Volatility Breakout Upper Bound = AvgHigh + (Percent*[HC(nPeriods)-LC(nPeriods)])
    ''' 2) Volatility Breakout Lower Bound = AvgLow - (Percent*[HC(nPeriods)-LC(nPeriods)])
    ''' Where:
    ''' 1) AvgHigh is the average of all of the High prices within the specified period
    ''' 2) AvgLow is the average of all of the Low prices within the specified period
    ''' 3) Percent is the percentage range to use for calculating the breakout bounds
    ''' 4) HC is the maximum High price within the specified period
    ''' 5) LC is the minimum Low price within the specified period
    ''' 6) nPeriods is the number of bars considered within the range</remarks>
    ''' <param name="fRange">A percentage range of the maximum/minimum closing prices over the specified periods to use for the bands</param>
    ''' <param name="nPeriods">The number of bars over which to calculate the average high/low prices</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VTYB_UPPER", "OSIndi.CVolatilityBreakoutBands", "Indicator",
       "VTY_BREAK_UPPER = AvgHigh + (Percent*[HC(nPeriods)-LC(nPeriods)])",
       "", "H,L,C", Editor.CProperty.enuLongsShorts.Longs)>
    Public Function VolatilityBreakoutUpper(nPeriods As Integer,
                                            fRange As Single) As Single()
        ' This delegates with the current symbol's high, low and close series, and nPeriods is
        ' passed ahead of fRange.
        Dim sSaveExceptionStack As String = String.Empty

        Try
            VolatilityBreakoutUpper = VolatilityBreakoutUpper(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fRange)

            Exit Function

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Volatility Bands strategy shows how Volatility can be used to display the upper and lower price bands for breakout strategies. </summary>
    ''' <remarks> The Volatility Bands are calculated as follows: 
    ''' 1) Volatility Breakout Upper Bound = AvgHigh + (Percent*[HC(nPeriods)-LC(nPeriods)])
    ''' 2) Volatility Breakout Lower Bound = AvgLow - (Percent*[HC(nPeriods)-LC(nPeriods)])
    ''' Where:
    ''' 1) AvgHigh is the average of all of the High prices within the specified period
    ''' 2) AvgLow is the average of all of the Low prices within the specified period
    ''' 3) Percent is the percentage range to use for calculating the breakout bounds
    ''' 4) HC is the maximum High price within the specified period
    ''' 5) LC is the minimum Low price within the specified period
    ''' 6) nPeriods is the number of bars considered within the range</remarks>
    ''' <param name="fRange">A percentage range of the maximum/minimum closing prices over the specified periods to use for the bands</param>
    ''' <param name="nPeriods">The number of bars over which to calculate the average high/low prices</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VTYB_UPPER", "OSIndi.CVolatilityBreakoutBands", "Indicator",
       "VTY_BREAK_UPPER = AvgHigh + (Percent*[HC(nPeriods)-LC(nPeriods)])",
       "", "H,L,C", Editor.CProperty.enuLongsShorts.Longs)>
    Public Function VolatilityBreakoutUpper(afHigh() As Single,
                                            afLow() As Single,
                                            afClose() As Single,
                                            nPeriods As Integer,
                                            fRange As Single) As Single()
        ' This mirrors VolatilityBreakoutLower with the same library call, but here the upper band
        ' is kept. With AvgHigh 50, HC 52, LC 46 and a Percent value of 0.5, the upper bound is 50
        ' + 0.5*6 = 53.
        Dim sSaveExceptionStack As String = String.Empty
        Dim nStartRow As Integer
        Dim nEndRow As Integer
        Dim adOutUpper() As Single = Nothing
        Dim adOutLower() As Single = Nothing

        Try
            nStartRow = 0
            ' The row count comes from afHigh. afLow and afClose must cover the same rows.
            nEndRow = afHigh.Length()

            If moIndicators.indVolatilityBreakoutRange(nStartRow, nEndRow, afHigh, afLow, afClose, nPeriods, fRange, adOutUpper, adOutLower, Nothing) Then

                ' Only the upper band is cleaned and returned. The lower band from the same call
                ' is dropped.
                If Not OSIndi.CIndicatorLib.CleanData(adOutUpper) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim adOutUpper(afHigh.Length() - 1)
            End If

            VolatilityBreakoutUpper = adOutUpper

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Volatility Price Ratio gives an indication of whether current volatility is increasing or decreasing relative to price.</summary>
    ''' <remarks> The Volatility Price Ratio is calculated as follows:
    ''' VolPrice(nPeriods1,nPeriods2)  = ClassicVolatility(nPeriods2) / Price(nPeriods1)  
    ''' where:
    ''' 1) ClassicVolatility(nPeriods2) is the closing volatility, as in Classic Volatility
    ''' 2) Price(nPeriods1) is the closing price, nPeriods ago</remarks>
    ''' <param name="nPeriods1">The price OffsetLookback period</param>
    ''' <param name="nPeriods2">The Volatility period</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VTY_PRICE", "OSIndi.CVolatilityPriceRatio", "Indicator",
       "VolPrice(nPeriods1,nPeriods2)  = ClassicVolatility(nPeriods2) / Price(nPeriods1)",
       "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function VolatilityPriceRatio(nPeriods1 As Integer,
                                         nPeriods2 As Integer) As Single()

        ' This delegates with the current symbol's high, low and close series. nPeriods1 is the
        ' price lookback and nPeriods2 is the volatility period.
        Dim sSaveExceptionStack As String = String.Empty

        Try
            VolatilityPriceRatio = VolatilityPriceRatio(SymbolData.ArrHigh(), SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2)

            Exit Function

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Volatility Price Ratio gives an indication of whether current volatility is increasing or decreasing relative to price.</summary>
    ''' <remarks> The Volatility Price Ratio is calculated as follows:
    ''' VolPrice(nPeriods1,nPeriods2)  = ClassicVolatility(nPeriods2) / Price(nPeriods1)  
    ''' where:
    ''' 1) ClassicVolatility(nPeriods2) is the closing volatility, as in Classic Volatility
    ''' 2) Price(nPeriods1) is the closing price, nPeriods ago</remarks>
    ''' <param name="nPeriods1">The price OffsetLookback period</param>
    ''' <param name="nPeriods2">The Volatility period</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VTY_PRICE", "OSIndi.CVolatilityPriceRatio", "Indicator",
       "VolPrice(nPeriods1,nPeriods2)  = ClassicVolatility(nPeriods2) / Price(nPeriods1)",
       "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function VolatilityPriceRatio(afHigh() As Single,
                                         afLow() As Single,
                                         afClose() As Single,
                                         nPeriods1 As Integer,
                                         nPeriods2 As Integer) As Single()
        ' The classic volatility is divided by the close nPeriods1 bars back. For example, a
        ' volatility of 0.3 over a close of 60 gives 0.005.
        Dim sSaveExceptionStack As String = String.Empty
        Dim nStartRow As Integer
        Dim nEndRow As Integer
        Dim adOutData() As Single = Nothing

        Try
            nStartRow = 0
            ' The row count comes from afHigh. afLow and afClose must be at least as long.
            nEndRow = afHigh.Length()

            If moIndicators.indVolatilityPriceRatio(nStartRow, nEndRow, afHigh, afLow, afClose, nPeriods1, nPeriods2, adOutData) Then

                If Not OSIndi.CIndicatorLib.CleanData(adOutData) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim adOutData(afHigh.Length() - 1)
            End If

            VolatilityPriceRatio = adOutData

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Volatility Ratio compares the True Range depending on the choice of either Simple (MA) or Exponential (EMA) smoothing of the volatility ratio. Smaller values indicate periods of consolidation.</summary>
    ''' <remarks> The Volatility Ratio is calculated as follows:
    ''' VTY_RATIO(nPeriods) = MA(TRUERANGE,nPeriods) / MA(TRUERANGE,nPeriods)[1]
    ''' </remarks>
    ''' <param name="nPeriods">The number of bars to average</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VTY_RATIO", "OSIndi.CVolatilityRatio", "Indicator",
       "VTY_RATIO(nPeriods) = MA(TRUERANGE,nPeriods) / MA(TRUERANGE,nPeriods)[1]",
       "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function VolatilityRatio(nPeriods As Integer) As Single()

        ' This delegates with the current symbol's high, low and close series and a single
        ' averaging period.
        Dim sSaveExceptionStack As String = String.Empty

        Try
            VolatilityRatio = VolatilityRatio(SymbolData.ArrHigh(), SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

            Exit Function

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Volatility Ratio compares the True Range depending on the choice of either Simple (MA) or Exponential (EMA) smoothing of the volatility ratio. Smaller values indicate periods of consolidation.</summary>
    ''' <remarks> The Volatility Ratio is calculated as follows:
    ''' VTY_RATIO(nPeriods) = MA(TRUERANGE,nPeriods) / MA(TRUERANGE,nPeriods)[1]
    ''' </remarks>
    ''' <param name="nPeriods">The number of bars to average</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VTY_RATIO", "OSIndi.CVolatilityRatio", "Indicator",
       "VTY_RATIO(nPeriods) = MA(TRUERANGE,nPeriods) / MA(TRUERANGE,nPeriods)[1]",
       "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)>
    Public Function VolatilityRatio(afHigh() As Single,
                                    afLow() As Single,
                                    afClose() As Single,
                                    nPeriods As Integer) As Single()
        ' The current average true range is divided by the same average one bar earlier. For
        ' example, 2.4 over 2.0 gives 1.2, and a value below 1 means the range is narrowing.
        Dim sSaveExceptionStack As String = String.Empty
        Dim nStartRow As Integer
        Dim nEndRow As Integer
        Dim adOutData() As Single = Nothing

        Try
            nStartRow = 0
            ' The row count comes from afHigh. afLow and afClose must cover the same rows.
            nEndRow = afHigh.Length()

            If moIndicators.indVolatilityRatio(nStartRow, nEndRow, afHigh, afLow, afClose, nPeriods, adOutData) Then

                If Not OSIndi.CIndicatorLib.CleanData(adOutData) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim adOutData(afHigh.Length() - 1)
            End If

            VolatilityRatio = adOutData

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Volume Accumulation indicator is similar to the Accumulation-Dsitribution indicator, except that volume and price volatility are emphasized.</summary>
    ''' <remarks> The Volume Accumulation is calculated as follows:
    ''' 1) AccumData = VolAccumulation
    ''' 2) VolAccumulation(nPeriods) = Sum(VacData,nPeriods)
    '''    VacData = ((Close-Open)/DailyRange)*Volume
    '''    Where:
    '''        a) Volume is the volume
    '''        b) Close and Open are the closing and opening prices, respectively
    '''        c) Sum(VacData,nPeriods) is the summation of VacData over nPeriods
    ''' 3) VolumeAccumulation(RollOverFlag) = Sum(AccumData,nPeriods1)</remarks>
    ''' <param name="nPeriods">The Volume period</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VACC", "OSIndi.CVolAccumulation", "Indicator",
       "AccumData = VolAccumulation" & vbNewLine &
       "VolAccumulation(nPeriods) = Sum(VacData,nPeriods)" &
       vbNewLine & vbTab & "VacData = ((Close-Open)/DailyRange)*Volume" &
       vbNewLine & vbTab & "Where:" &
       vbNewLine & vbTab & vbTab & "a) Volume is the volume" &
       vbNewLine & vbTab & vbTab & "b) Close and Open are the closing and opening prices, respectively" &
       vbNewLine & vbTab & vbTab & "c) Sum(VacData,nPeriods) is the summation of VacData over nPeriods" &
       vbNewLine & "VolumeAccumulation(RollOverFlag) = Sum(AccumData,nPeriods1)",
       "", "O,H,L,C,V", Editor.CProperty.enuLongsShorts.Both)>
    Public Function VolumeAccumulation(nPeriods As Integer) As Single()

        ' This passes all five series of the current symbol in the order open, high, low, close,
        ' volume, which is the order the array overload expects.
        Dim sSaveExceptionStack As String = String.Empty

        Try
            VolumeAccumulation = VolumeAccumulation(SymbolData.ArrOpen(), SymbolData.ArrHigh(), SymbolData.ArrLow, SymbolData.ArrClose, SymbolData.ArrVolume, nPeriods)

            Exit Function

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Volume Accumulation indicator is similar to the Accumulation-Dsitribution indicator, except that volume and price volatility are emphasized.</summary>
    ''' <remarks> The Volume Accumulation is calculated as follows:
    ''' 1) AccumData = VolAccumulation
    ''' 2) VolAccumulation(nPeriods) = Sum(VacData,nPeriods)
    '''    VacData = ((Close-Open)/DailyRange)*Volume
    '''    Where:
    '''        a) Volume is the volume
    '''        b) Close and Open are the closing and opening prices, respectively
    '''        c) Sum(VacData,nPeriods) is the summation of VacData over nPeriods
    ''' 3) VolumeAccumulation(RollOverFlag) = Sum(AccumData,nPeriods1)</remarks>
    ''' <param name="nPeriods">The Volume period</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VACC", "OSIndi.CVolAccumulation", "Indicator",
       "AccumData = VolAccumulation" & vbNewLine &
       "VolAccumulation(nPeriods) = Sum(VacData,nPeriods)" &
       vbNewLine & vbTab & "VacData = ((Close-Open)/DailyRange)*Volume" &
       vbNewLine & vbTab & "Where:" &
       vbNewLine & vbTab & vbTab & "a) Volume is the volume" &
       vbNewLine & vbTab & vbTab & "b) Close and Open are the closing and opening prices, respectively" &
       vbNewLine & vbTab & vbTab & "c) Sum(VacData,nPeriods) is the summation of VacData over nPeriods" &
       vbNewLine & "VolumeAccumulation(RollOverFlag) = Sum(AccumData,nPeriods1)",
       "", "O,H,L,C,V", Editor.CProperty.enuLongsShorts.Both)>
    Public Function VolumeAccumulation(afOpen() As Single,
                                       afHigh() As Single,
                                       afLow() As Single,
                                       afClose() As Single,
                                       afVolume() As Single,
                                       nPeriods As Integer) As Single()
        ' Each bar adds ((Close - Open)/DailyRange)*Volume to the sum. For example, Close 11, Open
        ' 10, DailyRange 2 and Volume 1000 add 500. A bar that closes at its open adds 0.
        Dim sSaveExceptionStack As String = String.Empty
        Dim nStartRow As Integer
        Dim nEndRow As Integer
        Dim nOutBegIdx As Integer
        Dim adOutData() As Single = Nothing

        Try
            nStartRow = 0
            ' The row count comes from afOpen. The other four arrays, volume included, must be at
            ' least as long.
            nEndRow = afOpen.Length()

            If moIndicators.indVolAccumulation(nStartRow, nEndRow, afOpen, afHigh, afLow, afClose, afVolume, nPeriods, nOutBegIdx, adOutData) Then

                If Not OSIndi.CIndicatorLib.CleanData(adOutData) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The failure series is sized from afOpen, the array that set the row range.
                ReDim adOutData(afOpen.Length() - 1)
            End If

            VolumeAccumulation = adOutData

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Volume Oscillator measures the difference between two volume moving averages. When the Volume Oscillator is steadily increasing, the volume is
    ''' increasing.  When its decreasing, volume is decreasing. Positive volume increases indicate buying pressure and negative volume increases indicate
    ''' selling pressure as opposed to traditional Volume, which measures only the actual volume.</summary>
    ''' <remarks> The Volume Oscillator is calculated as follows:
    ''' VolOsc(nPeriods1,nPeriods2) = MA(volume,nPeriods1)-MA(volume,nPeriods2)
    ''' where:
    ''' 1) Volume is the total volume traded for the current period
    ''' 2) MA(volume,nPeriods1) is a simple moving average of nPeriods1 of the volume
    ''' 3) MA(volume,nPeriods2) is a simple moving average of nPeriods2 of the volume</remarks>
    ''' <param name="nPeriods1">The base volume period</param>
    ''' <param name="nPeriods2">The multiplier Volume period</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VOSC", "OSIndi.CVolOsc", "Indicator",
       "VOSC(nPeriods1,nPeriods2) = MA(volume,nPeriods1)-MA(volume,nPeriods2)",
       "", "V", Editor.CProperty.enuLongsShorts.Both)>
    Public Function VolumeOscillator(nPeriods1 As Integer,
                                     nPeriods2 As Integer) As Single()
        ' Only the volume series is used. It is passed with both periods in the same order.
        Dim sSaveExceptionStack As String = String.Empty

        Try
            VolumeOscillator = VolumeOscillator(SymbolData.ArrVolume, nPeriods1, nPeriods2)

            Exit Function

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

    ''' <summary> The Volume Oscillator measures the difference between two volume moving averages. When the Volume Oscillator is steadily increasing, the volume is
    ''' increasing.  When its decreasing, volume is decreasing. Positive volume increases indicate buying pressure and negative volume increases indicate
    ''' selling pressure as opposed to traditional Volume, which measures only the actual volume.</summary>
    ''' <remarks> The Volume Oscillator is calculated as follows:
    ''' VolOsc(nPeriods1,nPeriods2) = MA(volume,nPeriods1)-MA(volume,nPeriods2)
    ''' where:
    ''' 1) Volume is the total volume traded for the current period
    ''' 2) MA(volume,nPeriods1) is a simple moving average of nPeriods1 of the volume
    ''' 3) MA(volume,nPeriods2) is a simple moving average of nPeriods2 of the volume</remarks>
    ''' <param name="nPeriods1">The base volume period</param>
    ''' <param name="nPeriods2">The multiplier Volume period</param>
    <Editor.COTLanguageFunctions>
    <Editor.CProperty("VOSC", "OSIndi.CVolOsc", "Indicator",
       "VOSC(nPeriods1,nPeriods2) = MA(volume,nPeriods1)-MA(volume,nPeriods2)",
       "", "V", Editor.CProperty.enuLongsShorts.Both)>
    Public Function VolumeOscillator(afData() As Single,
                                     nPeriods1 As Integer,
                                     nPeriods2 As Integer) As Single()
        ' The longer-period average is subtracted from the shorter-period one as given. For
        ' example, averages of 1500 and 1200 give 300, and swapping the periods flips the sign.
        Dim sSaveExceptionStack As String = String.Empty
        Dim nStartRow As Integer
        Dim nEndRow As Integer
        Dim adOutData() As Single = Nothing

        Try
            nStartRow = 0
            ' The row count comes from afData. An empty volume series gives the range 0 to 0.
            nEndRow = afData.Length()

            If moIndicators.indVolOsc(nStartRow, nEndRow, afData, nPeriods1, nPeriods2, adOutData) Then

                If Not OSIndi.CIndicatorLib.CleanData(adOutData) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The failure series is sized from afData, so it matches the volume input bar for
                ' bar.
                ReDim adOutData(afData.Length() - 1)
            End If

            VolumeOscillator = adOutData

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSaveExceptionStack)

            'Filter the exception out unless this is a native ASP/COM threading, out of memory, or thread abort exception.
            'When processing an element thread abort, out of memory, and other native exceptions are thrown to completely 
            'terminate our process.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSaveExceptionStack, False)

            Exit Function
        End Try

        Exit Function

    End Function

End Module
