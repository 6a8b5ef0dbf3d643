Option Explicit On

Imports EldeLin


''' <summary>
''' The candle detectors here share these rules. nRec is the index of the newest bar. A body is
''' close minus open, so it is positive for a white bar and negative for a black one.
''' nNumPatterns is both the count of recorded hits and the index of the next free slot.
''' atPatternData and atResults grow together, so one index describes the same hit in both.
''' </summary>
Public Module modPatternUtils

    ''' <summary>
    ''' Each result's measurement 0 is a literal equal to the pattern's position in this list.
    ''' Bullish patterns are 0 to 15 and bearish ones are 16 to 31. Inserting or reordering
    ''' members shifts these positions but not the literals. All is a selector meaning "test
    ''' every pattern" and must stay after the real patterns.
    ''' </summary>
    Public Enum enuCandleType
        Hammer
        Piercing
        EngulfingBull
        HaramiBull
        InvertedHammer
        DojiStarBull
        CounterAttackBull
        KickingBull
        MorningStar
        ThreeInsideUp
        ThreeOutsideUp
        BeltHoldBull
        ThreeWhiteSoldiers
        TasukiBull
        ThreeMethodsBull
        StickSandwich
        HangingMan
        DarkCloudCover
        EngulfingBear
        HaramiBear
        ShootingStar
        DojiStarBear
        CounterAttackBear
        KickingBear
        EveningStar
        ThreeInsideDown
        ThreeOutsideDown
        BeltHoldBear
        ThreeBlackCrows
        SideBySideWhiteLines
        TasukiBear
        ThreeMethodsBear
        All
    End Enum

    ''' <summary>
    ''' Fills the five bodies for bars n-4 to n, but the shadows only for bars n-2 to n, so n
    ''' must be at least 4. "One" is always the newest bar. Example: open 10, close 12, high 13,
    ''' low 9 gives body 2, upper shadow 1 and lower shadow 1. With open 12 and close 10, the
    ''' body is -2 and the shadows stay the same.
    ''' </summary>
    Public Sub CandleMeasurements(ByRef afOpen() As Single, _
            ByRef afClose() As Single, _
            ByRef afHigh() As Single, _
            ByRef afLow() As Single, _
            ByRef fBodyOne As Single, _
            ByRef fBodyTwo As Single, _
            ByRef fBodyThree As Single, _
            ByRef fBodyFour As Single, _
            ByRef fBodyFive As Single, _
            ByRef fUpShadowOne As Single, _
            ByRef fUpShadowTwo As Single, _
            ByRef fUpShadowThree As Single, _
            ByRef fLoShadowOne As Single, _
            ByRef fLoShadowTwo As Single, _
            ByRef fLoShadowThree As Single, _
            ByVal n As Integer)

        ' Get Basic Measurements

        ' Get Bodies
        fBodyFive = afClose(n - 4) - afOpen(n - 4)
        fBodyFour = afClose(n - 3) - afOpen(n - 3)
        fBodyThree = afClose(n - 2) - afOpen(n - 2)
        fBodyTwo = afClose(n - 1) - afOpen(n - 1)
        fBodyOne = afClose(n) - afOpen(n)

        ' Get Shadows
        'Day three:
        fLoShadowThree = CSng(IIf(afClose(n - 2) > afOpen(n - 2), afOpen(n - 2), afClose(n - 2))) - afLow(n - 2)
        ' A lower shadow runs from the bottom of the body (the smaller of open and close) down
        ' to the low. An upper shadow runs from the top of the body up to the high. When open
        ' equals close, both IIf branches give the same price. IIf evaluates both branches and
        ' returns Object, hence the CSng.
        fUpShadowThree = afHigh(n - 2) - CSng(IIf(afClose(n - 2) < afOpen(n - 2), afOpen(n - 2), afClose(n - 2)))
        'Day Two:
        fLoShadowTwo = CSng(IIf(afClose(n - 1) > afOpen(n - 1), afOpen(n - 1), afClose(n - 1))) - afLow(n - 1)
        fUpShadowTwo = afHigh(n - 1) - CSng(IIf(afClose(n - 1) < afOpen(n - 1), afOpen(n - 1), afClose(n - 1)))
        'Day One:
        fLoShadowOne = CSng(IIf(afClose(n) > afOpen(n), afOpen(n), afClose(n))) - afLow(n)
        fUpShadowOne = afHigh(n) - CSng(IIf(afClose(n) < afOpen(n), afOpen(n), afClose(n)))

    End Sub

    ''' <summary>
    ''' Tests the hammer only on bars whose anDir entry is Bullish. There is no nCandleType
    ''' filter, so every call tests it.
    ''' </summary>
    Public Sub OneBarBullishPatterns(ByVal nRec As Integer, _
        ByVal oDP As Global.EldeLin.CNSDPBase, _
        ByVal anDir() As enuDirection, _
        ByVal fBodyOne As Single, _
        ByVal fLoShadowOne As Single, _
        ByVal fUpShadowOne As Single, _
        ByVal sName As String, _
        ByVal nNumMeasurements As Integer, _
        ByRef atPatternData() As CPatternBase.TypePatternData, _
        ByRef atResults() As CPatternBase.TypePatternResult, _
        ByRef nNumPatterns As Integer, _
        ByVal bCPRM3 As Boolean)

        'The hammer must have a long lower shadow (at least twice the length of the real body), generally little or no upper shadow, and should appear at the bottom of a downtrend.
        'The hanging man has a long lower shadow and small upper shadow (if at all), and is located at the top of an uptrend.

        Dim sSignName As String

        ' Hammer
        If anDir(nRec) = enuDirection.enuDirectionUp Then
            ' Needs a lower shadow longer than twice the body and an upper shadow under 30% of
            ' it. Example: body 0.5, lower shadow 1.2 and upper shadow 0.1 qualify, since 1.2
            ' > 1.0 and 0.1 < 0.15. With a zero body the upper shadow would have to be
            ' negative, so a doji never qualifies.
            If fLoShadowOne > 2 * Math.Abs(fBodyOne) And fUpShadowOne < 0.3 * Math.Abs(fBodyOne) Then

                ' Grows the data array by exactly one slot. Preserve keeps the hits already
                ' recorded for this bar and earlier bars.
                ReDim Preserve atPatternData(nNumPatterns)  ' Keep rest of the array the same
                ' In bCPRM3 mode the direction letter goes into the pattern code here;
                ' otherwise AddPattern appends "L1". Either way the code's second character is
                ' L or S, which GetDescription reads to tell hammer from hanging man.
                atPatternData(nNumPatterns).sPatternCode = "H" & CStr(IIf(bCPRM3, "L", ""))
                ' AddPattern must run before AddResult, because AddResult builds the key from
                ' the term, dates and codes that AddPattern writes into this slot.
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 1, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                ' Grows atResults to the same index and returns the full key, e.g.
                ' "M-HL1-7-237".
                sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                atResults(nNumPatterns).sPatternName = sName
                ' Sizes the measurements to nNumMeasurements + 1 entries. Indexes 0 to 3 are
                ' written below, so nNumMeasurements must be at least 3.
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                ' 0 is Hammer's position in enuCandleType.
                atResults(nNumPatterns).afMeasurements(0) = 0
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                ' The count advances only after both arrays hold the new hit, so the next
                ' detector appends after it.
                nNumPatterns = nNumPatterns + 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the hammer test on Bearish bars. The shape test is identical; only the
    ''' direction gate, the S letter and the sell sign differ.
    ''' </summary>
    Public Sub OneBarBearishPatterns(ByVal nRec As Integer, _
        ByVal oDP As Global.EldeLin.CNSDPBase, _
        ByVal anDir() As enuDirection, _
        ByVal fBodyOne As Single, _
        ByVal fLoShadowOne As Single, _
        ByVal fUpShadowOne As Single, _
        ByVal sName As String, _
        ByVal nNumMeasurements As Integer, _
        ByRef atPatternData() As CPatternBase.TypePatternData, _
        ByRef atResults() As CPatternBase.TypePatternResult, _
        ByRef nNumPatterns As Integer, _
        ByVal bCPRM3 As Boolean)

        'The hammer must have a long lower shadow (at least twice the length of the real body), generally little or no upper shadow, and should appear at the bottom of a downtrend.
        'The hanging man has a long lower shadow and small upper shadow (if at all), and is located at the top of an uptrend.

        Dim sSignName As String

        ' Hanging man
        If anDir(nRec) = enuDirection.enuDirectionDown Then

            If fLoShadowOne > 2 * Math.Abs(fBodyOne) And fUpShadowOne < 0.3 * Math.Abs(fBodyOne) Then

                ReDim Preserve atPatternData(nNumPatterns)  ' Keep rest of the array the same
                ' The S here (or "S1" from AddPattern) makes GetDescription report Hanging Man
                ' for the shared H code.
                atPatternData(nNumPatterns).sPatternCode = "H" & CStr(IIf(bCPRM3, "S", ""))
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 1, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                atResults(nNumPatterns).sPatternName = sName
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                ' 16 is HangingMan's position in enuCandleType.
                atResults(nNumPatterns).afMeasurements(0) = 16
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                nNumPatterns = nNumPatterns + 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads bars nRec-1 and nRec, so nRec must be at least 1. Piercing, engulfing, harami,
    ''' inverted hammer and doji star need anDir(nRec) to be Bullish. Counterattack and kicking
    ''' are tested outside that gate. With nCandleType All, several of these can be recorded for
    ''' the same bar.
    ''' </summary>
    Public Sub TwoBarBullishPatterns(ByVal nRec As Integer, _
        ByVal oDP As Global.EldeLin.CNSDPBase, _
        ByVal anDir() As enuDirection, _
        ByVal fBodyOne As Single, _
        ByVal fLoShadowOne As Single, _
        ByVal fUpShadowOne As Single, _
        ByVal fBodyTwo As Single, _
        ByVal fLoShadowTwo As Single, _
        ByVal fUpShadowTwo As Single, _
        ByVal sName As String, _
        ByVal nNumMeasurements As Integer, _
        ByVal nCandleType As enuCandleType, _
        ByRef atPatternData() As CPatternBase.TypePatternData, _
        ByRef atResults() As CPatternBase.TypePatternResult, _
        ByRef nNumPatterns As Integer, _
        ByVal bCPRM3 As Boolean)

        'DEFINING PATTERNS
        'Several characteristics determine the candlestick type of the real body:
        '1) A long real body - that the investor can compare to the length of previous candlesticks around it - indicates that there is extreme buying (a bullish candlestick with a white real body) or selling (a bearish candlestick with a black real body) pressure. A short real body indicates there is little price movement and represents consolidation.
        '2) The relative length of the shadows determines the extent to which markets test either end of a trading session and are ultimately rejected.
        '3) When the open and close are close together, it is a neutral force and tentative.
        'CRITERIA
        'Dimensions should be compared to those of surrounding candlesticks. Specific criteria will change depending on type of candlestick being evaluated.
        'Candlestick analysis assumes a downtrend or uptrend in place. Trend should be confirmed as part of the investment decision criteria. Patterns can also occur in consolidation phases, but have less meaning.
        'A candlestick can be used alone or with other candlesticks to form a pattern. The use of a candlestick with other technical indicators increases the accuracy and effectiveness of your trading strategy.
        Dim fOpen() As Single
        Dim fClose() As Single
        Dim fLow() As Single

        Dim sSignName As String

        fClose = oDP.ArrClose()
        fOpen = oDP.ArrOpen()
        fLow = oDP.ArrLow()

        ' Apply to down trends
        If anDir(nRec) = enuDirection.enuDirectionUp Then

            'Piercing pattern
            If nCandleType = enuCandleType.Piercing Or nCandleType = enuCandleType.All Then
                ' Needs a black previous bar and a white current bar. The current bar must
                ' open below the previous low and close above the middle of the previous body,
                ' but below its open. fBodyTwo is negative, so the previous open plus half of
                ' it is the midpoint. Example: previous 20 to 16 with low 15.5, current opens
                ' 15 and closes 19; the midpoint is 18, and 18 < 19 < 20.
                If fBodyTwo < 0 And fBodyOne > 0 And _
                        fOpen(nRec) < fLow(nRec - 1) And _
                        fClose(nRec) > fOpen(nRec - 1) + fBodyTwo / 2 And _
                        fClose(nRec) < fOpen(nRec - 1) Then

                    ' The current upper shadow must be under 30% of its body. In the example
                    ' above, body 4 allows an upper shadow up to 1.2.
                    If fUpShadowOne < 0.3 * Math.Abs(fBodyOne) Then

                        ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                        ' Shares the letter P with dark cloud cover. The L or S in second
                        ' position separates them in GetDescription.
                        atPatternData(nNumPatterns).sPatternCode = "P" & CStr(IIf(bCPRM3, "L", ""))
                        AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                        sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                        atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                        atResults(nNumPatterns).sPatternName = sName
                        ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                        ' 1 is Piercing's position in enuCandleType.
                        atResults(nNumPatterns).afMeasurements(0) = 1
                        atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                        atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                        atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                        nNumPatterns = nNumPatterns + 1
                    End If
                End If
            End If

            ' Engulfing
            If nCandleType = enuCandleType.EngulfingBull Or nCandleType = enuCandleType.All Then
                'Engulfing lines, developed by Steve Nison, are usually composed of two candlesticks. The pattern has the opposite color of the first candlestick to show that sentiment has changed at least temporarily. The second day Engulfs the first.
                If fClose(nRec) > fOpen(nRec) And _
                        fOpen(nRec - 1) > fClose(nRec - 1) And _
                        fOpen(nRec - 1) < fClose(nRec) And _
                        fClose(nRec - 1) > fOpen(nRec) Then

                    ' Reached when the previous bar is black and the current white body spans
                    ' it: the current close is above the previous open and the current open is
                    ' below the previous close. Example: previous 20 to 17, current 16 to 21.
                    ' No direction letter is added in bCPRM3 mode, because engulfing gets the
                    ' same name either way.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "E"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 2 is EngulfingBull's position.
                    atResults(nNumPatterns).afMeasurements(0) = 2
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

            ' Harami
            If nCandleType = enuCandleType.HaramiBull Or nCandleType = enuCandleType.All Then
                ' Needs a black previous bar and a current body under one eighth of it, lying
                ' strictly inside it. The current body's top must be below the previous open
                ' and its bottom above the previous close. Example: previous 20 to 12 (body 8)
                ' allows a current body under 1, somewhere between 12 and 20.
                If fBodyTwo < 0 And _
                        Math.Abs(fBodyOne) < Math.Abs(fBodyTwo) / 8 And _
                        fOpen(nRec - 1) > CSng(IIf(fBodyOne > 0, fClose(nRec), fOpen(nRec))) And _
                        fClose(nRec - 1) < CSng(IIf(fBodyOne > 0, fOpen(nRec), fClose(nRec))) Then

                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "R"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 3 is HaramiBull's position.
                    atResults(nNumPatterns).afMeasurements(0) = 3
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

            ' Inverted Hammer
            If nCandleType = enuCandleType.InvertedHammer Or nCandleType = enuCandleType.All Then
                ' Needs a black previous bar and a current body whose top is below the
                ' previous close. The current body must be under half the previous body. Its
                ' lower shadow must be under half its body and its upper shadow over three
                ' times its body. A zero body would need a negative lower shadow, so a doji
                ' never qualifies.
                If fBodyTwo < 0 And _
                        fClose(nRec - 1) > CSng(IIf(fBodyOne > 0, fClose(nRec), fOpen(nRec))) And _
                        Math.Abs(fBodyOne) < Math.Abs(fBodyTwo) / 2 And _
                        fLoShadowOne < Math.Abs(fBodyOne) / 2 And _
                        fUpShadowOne > 3 * Math.Abs(fBodyOne) Then

                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "I" & CStr(IIf(bCPRM3, "L", ""))
                    ' The hit is recorded with a span of one bar, so its start record and
                    ' start date are those of nRec.
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 1, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 4 is InvertedHammer's position.
                    atResults(nNumPatterns).afMeasurements(0) = 4
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

            ' Doji Star
            If nCandleType = enuCandleType.DojiStarBull Or nCandleType = enuCandleType.All Then
                'The doji star comprises two candlesticks. The first candlestick must be long in the direction of the trend. The second must gap in the direction of the trend and be a doji.
                If fBodyOne = 0 And fBodyTwo > 0 And _
                        fClose(nRec) > fClose(nRec - 1) And _
                        fBodyTwo > 3 * (fLoShadowOne + fUpShadowOne) Then

                    ' Reached when the current body is exactly zero, meaning open and close
                    ' are equal Single values. The previous bar must be white and the current
                    ' close above the previous close. The previous body must exceed three
                    ' times the current bar's total shadow length.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "J"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 5 is DojiStarBull's position.
                    atResults(nNumPatterns).afMeasurements(0) = 5
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

        End If

        ' Counterattack
        If nCandleType = enuCandleType.CounterAttackBull Or nCandleType = enuCandleType.All Then
            ' Gated on the previous bar's direction, not the current one. Needs a black
            ' previous bar and a white current bar with the longer body. The two closes must
            ' be within an eighth of the current body. Example: previous 20 to 16, current 12
            ' to 16.2: body 4.2 > 4, and the closes differ by 0.2, under 0.525.
            If anDir(nRec - 1) = enuDirection.enuDirectionUp Then
                'Counterattack lines consist of two candlesticks with different colors that close the same (or nearly the same) price.
                If fBodyTwo < 0 And _
                        fBodyOne > 0 And _
                        Math.Abs(fClose(nRec) - fClose(nRec - 1)) < fBodyOne / 8 And _
                        fBodyOne > Math.Abs(fBodyTwo) Then

                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "C"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 6 is CounterAttackBull's position.
                    atResults(nNumPatterns).afMeasurements(0) = 6
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If
        End If

        ' Kicking
        If nCandleType = enuCandleType.KickingBull Or nCandleType = enuCandleType.All Then
            'Kicking is a rare formation that consists of two candlesticks. Each candlestick is a marubozu, which has no shadows and a real body that fills the true range. The two marubozus have a gap (which may include an intervening candlestick) between them the color of the marubozus are opposite (e.g. one is white, one is black). Usually the volume and ranges of real body will be higher on the second marubozu.
            If fBodyTwo < 0 And _
                    fBodyOne > 0 And _
                    fOpen(nRec) - fOpen(nRec - 1) > 0 And _
                    fUpShadowTwo < Math.Abs(fBodyTwo) And _
                    fLoShadowTwo < Math.Abs(fBodyTwo) And _
                    fUpShadowOne < fBodyOne / 1 And _
                    fLoShadowOne < fBodyOne / 1 Then

                ' Reached for a black bar followed by a white bar that opens above the
                ' previous open, each with both shadows shorter than its own body. No
                ' direction gate applies.
                ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                atPatternData(nNumPatterns).sPatternCode = "K"
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                atResults(nNumPatterns).sPatternName = sName
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                ' 7 is KickingBull's position.
                atResults(nNumPatterns).afMeasurements(0) = 7
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                nNumPatterns = nNumPatterns + 1
            End If
        End If

    End Sub


    ''' <summary>
    ''' Mirror of the two-bar bullish tests. Dark cloud cover, engulfing, harami, shooting star
    ''' and doji star need anDir(nRec) to be Bearish. Counterattack and kicking are tested
    ''' outside that gate. nRec must be at least 1.
    ''' </summary>
    Public Sub TwoBarBearishPatterns(ByVal nRec As Integer, _
        ByVal oDP As Global.EldeLin.CNSDPBase, _
        ByVal anDir() As enuDirection, _
        ByVal fBodyOne As Single, _
        ByVal fLoShadowOne As Single, _
        ByVal fUpShadowOne As Single, _
        ByVal fBodyTwo As Single, _
        ByVal fLoShadowTwo As Single, _
        ByVal fUpShadowTwo As Single, _
        ByVal sName As String, _
        ByVal nNumMeasurements As Integer, _
        ByVal nCandleType As enuCandleType, _
        ByRef atPatternData() As CPatternBase.TypePatternData, _
        ByRef atResults() As CPatternBase.TypePatternResult, _
        ByRef nNumPatterns As Integer, _
        ByVal bCPRM3 As Boolean)

        'DEFINING PATTERNS
        'Several characteristics determine the candlestick type of the real body:
        '1) A long real body - that the investor can compare to the length of previous candlesticks around it - indicates that there is extreme buying (a bullish candlestick with a white real body) or selling (a bearish candlestick with a black real body) pressure. A short real body indicates there is little price movement and represents consolidation.
        '2) The relative length of the shadows determines the extent to which markets test either end of a trading session and are ultimately rejected.
        '3) When the open and close are close together, it is a neutral force and tentative.
        'CRITERIA
        'Dimensions should be compared to those of surrounding candlesticks. Specific criteria will change depending on type of candlestick being evaluated.
        'Candlestick analysis assumes a downtrend or uptrend in place. Trend should be confirmed as part of the investment decision criteria. Patterns can also occur in consolidation phases, but have less meaning.
        'A candlestick can be used alone or with other candlesticks to form a pattern. The use of a candlestick with other technical indicators increases the accuracy and effectiveness of your trading strategy.

        Dim fOpen() As Single
        Dim fClose() As Single
        Dim fHigh() As Single

        Dim sSignName As String

        fClose = oDP.ArrClose()
        fOpen = oDP.ArrOpen()
        fHigh = oDP.ArrHigh()

        ' Apply to up trends
        If anDir(nRec) = enuDirection.enuDirectionDown Then

            ' Dark Cloud Cover
            If nCandleType = enuCandleType.DarkCloudCover Or nCandleType = enuCandleType.All Then
                ' Needs a white previous bar and a black current bar. The current bar must
                ' open above the previous high and close below the middle of the previous
                ' body, but above its open. Example: previous 10 to 14 with high 14.5, current
                ' opens 15 and closes 11; the midpoint is 12, and 12 > 11 > 10.
                If fBodyTwo > 0 And fBodyOne < 0 And _
                        fOpen(nRec) > fHigh(nRec - 1) And _
                        fClose(nRec) < fOpen(nRec - 1) + fBodyTwo / 2 And _
                        fClose(nRec) > fOpen(nRec - 1) Then

                    ' The current lower shadow must be under 30% of the body.
                    If fLoShadowOne < 0.3 * Math.Abs(fBodyOne) Then

                        ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                        atPatternData(nNumPatterns).sPatternCode = "P" & CStr(IIf(bCPRM3, "S", ""))
                        AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                        sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                        atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                        atResults(nNumPatterns).sPatternName = sName
                        ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                        ' 17 is DarkCloudCover's position.
                        atResults(nNumPatterns).afMeasurements(0) = 17
                        atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                        atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                        atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                        nNumPatterns = nNumPatterns + 1
                    End If
                End If
            End If

            ' Engulfing
            If nCandleType = enuCandleType.EngulfingBear Or nCandleType = enuCandleType.All Then
                'Engulfing lines, developed by Steve Nison, are usually composed of two candlesticks. The pattern has the opposite color of the first candlestick to show that sentiment has changed at least temporarily. The second day Engulfs the first.
                If fClose(nRec) < fOpen(nRec) And _
                        fOpen(nRec - 1) < fClose(nRec - 1) And _
                        fOpen(nRec - 1) > fClose(nRec) And _
                        fClose(nRec - 1) < fOpen(nRec) Then

                    ' Reached when the previous bar is white and the current black body spans
                    ' it: the current open is above the previous close and the current close
                    ' is below the previous open.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "E"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 18 is EngulfingBear's position.
                    atResults(nNumPatterns).afMeasurements(0) = 18
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

            ' Harami
            If nCandleType = enuCandleType.HaramiBear Or nCandleType = enuCandleType.All Then
                'A bullish harami is usually composed of two candlesticks. The first day has a large real body. The second day has a small real body that is engulfed by the the first day's real body. It is also called an inside day. A line drawn at the mid point of the first real body would pass right through the middle of the second real body.
                If fBodyTwo > 0 And _
                        Math.Abs(fBodyOne) < Math.Abs(fBodyTwo) / 8 And _
                        fOpen(nRec - 1) < CSng(IIf(fBodyOne < 0, fClose(nRec), fOpen(nRec))) And _
                        fClose(nRec - 1) > CSng(IIf(fBodyOne < 0, fOpen(nRec), fClose(nRec))) Then

                    ' Needs a white previous bar and a current body under one eighth of it,
                    ' strictly inside it. The current body's bottom must be above the previous
                    ' open and its top below the previous close.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "R"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 19 is HaramiBear's position.
                    atResults(nNumPatterns).afMeasurements(0) = 19
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

            ' Shooting star
            If nCandleType = enuCandleType.ShootingStar Or nCandleType = enuCandleType.All Then
                'The shooting star pattern consists of a single candlestick. The pattern has a long upper shadow, a small real body near the low of day, and little or no lower shadow. The second day gaps in the direction of the trend.
                If fBodyTwo > 0 And _
                        fClose(nRec - 1) < CSng(IIf(fBodyOne < 0, fClose(nRec), fOpen(nRec))) And _
                        Math.Abs(fBodyOne) < Math.Abs(fBodyTwo) / 2 And _
                        fLoShadowOne < Math.Abs(fBodyOne) / 2 And _
                        fUpShadowOne > 3 * Math.Abs(fBodyOne) Then

                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "I" & CStr(IIf(bCPRM3, "S", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 1, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 20 is ShootingStar's position.
                    atResults(nNumPatterns).afMeasurements(0) = 20
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

            ' Doji Star
            If nCandleType = enuCandleType.DojiStarBear Or nCandleType = enuCandleType.All Then
                'The doji star comprises two candlesticks. The first candlestick must be long in the direction of the trend. The second must gap in the direction of the trend and be a doji.
                If fBodyOne = 0 And fBodyTwo < 0 And _
                        fClose(nRec) < fClose(nRec - 1) And _
                        Math.Abs(fBodyTwo) > 3 * (fLoShadowOne + fUpShadowOne) Then

                    ' Reached when the current body is exactly zero and the previous bar is
                    ' black. The current close must be below the previous close. The previous
                    ' body must be longer than three times the current total shadow.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "J"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 21 is DojiStarBear's position.
                    atResults(nNumPatterns).afMeasurements(0) = 21
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

        End If

        ' Counterattack
        If nCandleType = enuCandleType.CounterAttackBear Or nCandleType = enuCandleType.All Then
            ' Gated on the previous bar's direction. Needs a white previous bar and a black
            ' current bar with the longer body. The two closes must be within an eighth of the
            ' current body.
            If anDir(nRec - 1) = enuDirection.enuDirectionDown Then
                'Counterattack lines consist of two candlesticks with different colors that close the same (or nearly the same) price.
                If fBodyTwo > 0 And _
                        fBodyOne < 0 And _
                        Math.Abs(fClose(nRec) - fClose(nRec - 1)) < Math.Abs(fBodyOne) / 8 And _
                        Math.Abs(fBodyOne) > fBodyTwo Then

                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "C"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 22 is CounterAttackBear's position.
                    atResults(nNumPatterns).afMeasurements(0) = 22
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If
        End If

        ' Kicking
        If nCandleType = enuCandleType.KickingBear Or nCandleType = enuCandleType.All Then
            'Kicking is a rare formation that consists of two candlesticks. Each candlestick is a marubozu, which has no shadows and a real body that fills the true range. The two marubozus have a gap (which may include an intervening candlestick) between them the color of the marubozus are opposite (e.g. one is white, one is black). Usually the volume and ranges of real body will be higher on the second marubozu.
            If fBodyTwo > 0 And _
                    fBodyOne < 0 And _
                    fOpen(nRec) - fOpen(nRec - 1) < 0 And _
                    fUpShadowTwo < fBodyTwo And _
                    fLoShadowTwo < fBodyTwo And _
                    fUpShadowOne < Math.Abs(fBodyOne) And _
                    fLoShadowOne < Math.Abs(fBodyOne) Then

                ' Reached for a white bar followed by a black bar that opens below the
                ' previous open, each with shadows shorter than its own body.
                ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                atPatternData(nNumPatterns).sPatternCode = "K"
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 2, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                atResults(nNumPatterns).sPatternName = sName
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                ' 23 is KickingBear's position.
                atResults(nNumPatterns).afMeasurements(0) = 23
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                nNumPatterns = nNumPatterns + 1
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reads back to bar nRec-3 for the tasuki trend gate, so nRec must be at least 3. Only the
    ''' morning star uses the anDir(nRec) gate. Three inside up, three outside up and belt hold
    ''' use anDir(nRec-2). Three white soldiers and tasuki use no direction gate.
    ''' </summary>
    Public Sub ThreeBarBullishPatterns(ByVal nRec As Integer, _
        ByVal oDP As Global.EldeLin.CNSDPBase, _
        ByVal anDir() As enuDirection, _
        ByVal fBodyOne As Single, _
        ByVal fLoShadowOne As Single, _
        ByVal fUpShadowOne As Single, _
        ByVal fBodyTwo As Single, _
        ByVal fUpShadowTwo As Single, _
        ByVal fBodyThree As Single, _
        ByVal fUpShadowThree As Single, _
        ByVal sName As String, _
        ByVal nNumMeasurements As Integer, _
        ByVal nCandleType As enuCandleType, _
        ByRef atPatternData() As CPatternBase.TypePatternData, _
        ByRef atResults() As CPatternBase.TypePatternResult, _
        ByRef nNumPatterns As Integer, _
        ByVal bCPRM3 As Boolean)

        'DEFINING PATTERNS
        'Several characteristics determine the candlestick type of the real body:
        '1) A long real body - that the investor can compare to the length of previous candlesticks around it - indicates that there is extreme buying (a bullish candlestick with a white real body) or selling (a bearish candlestick with a black real body) pressure. A short real body indicates there is little price movement and represents consolidation.
        '2) The relative length of the shadows determines the extent to which markets test either end of a trading session and are ultimately rejected.
        '3) When the open and close are close together, it is a neutral force and tentative.
        'CRITERIA
        'Dimensions should be compared to those of surrounding candlesticks. Specific criteria will change depending on type of candlestick being evaluated.
        'Candlestick analysis assumes a downtrend or uptrend in place. Trend should be confirmed as part of the investment decision criteria. Patterns can also occur in consolidation phases, but have less meaning.
        'A candlestick can be used alone or with other candlesticks to form a pattern. The use of a candlestick with other technical indicators increases the accuracy and effectiveness of your trading strategy.

        Dim fOpen() As Single
        Dim fClose() As Single
        Dim fHigh() As Single
        Dim fLow() As Single

        Dim sSignName As String

        fClose = oDP.ArrClose()
        fOpen = oDP.ArrOpen()
        fHigh = oDP.ArrHigh()
        fLow = oDP.ArrLow()

        ' Apply to down trends
        If anDir(nRec) = enuDirection.enuDirectionUp Then

            'Bullish pattern
            If nCandleType = enuCandleType.MorningStar Or nCandleType = enuCandleType.All Then
                'The morning star is represented by three candlesticks. The first is a long candlestick in the direction of the trend. The second opens at, near, or below (as shown in the image) the previous close. The real body can be bullish, bearish, or neutral; however, shorter the better. The third candlestick is bullish and moves at least 50% into the body of the first candlestick. The pattern may or may not have shadows. The gaps are not required, as all stocks are effected differently. If they do exist, it enhances the validity of the pattern.
                'Morning Star
                If fBodyThree < 0 And _
                        fClose(nRec - 2) > CSng(IIf(fBodyTwo > 0, fClose(nRec - 1), fOpen(nRec - 1))) And _
                        Math.Abs(fBodyTwo) < Math.Abs(fBodyThree) / 3 And _
                        fBodyOne > 0 And _
                        fClose(nRec) > fClose(nRec - 2) + Math.Abs(fBodyThree) / 2 Then

                    ' Reached when the oldest bar is black and the middle body lies entirely
                    ' below the oldest close. The middle body must be under a third of the
                    ' oldest body. The newest bar must be white and close above the midpoint
                    ' of the oldest body. Example: oldest 20 to 14 (body 6) requires a middle
                    ' body under 2 with its top below 14, and a newest close above 17.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "M" & CStr(IIf(bCPRM3, "L", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 8 is MorningStar's position.
                    atResults(nNumPatterns).afMeasurements(0) = 8
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

        End If

        ' Three inside up pattern
        If anDir(nRec - 2) = enuDirection.enuDirectionUp Then
            ' Gated on the direction at the oldest of the three bars.
            If nCandleType = enuCandleType.ThreeInsideUp Or nCandleType = enuCandleType.All Then
                'The three inside up pattern is very similar to one created when a bullish harami is followed by a third candlestick that closes above the open of the first.
                If fBodyThree < 0 And _
                        fBodyTwo > 0 And _
                        fOpen(nRec - 2) > fClose(nRec - 1) And _
                        fClose(nRec - 2) < fOpen(nRec - 1) And _
                        fBodyOne > 0 And _
                        fClose(nRec) > fClose(nRec - 1) Then

                    ' Reached when a white middle bar sits inside the black oldest body: the
                    ' middle close is below the oldest open and the middle open is above the
                    ' oldest close. The newest bar must be white and close above the middle
                    ' close.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "U" & CStr(IIf(bCPRM3, "L", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 9 is ThreeInsideUp's position.
                    atResults(nNumPatterns).afMeasurements(0) = 9
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

            ' Three outside up pattern
            If nCandleType = enuCandleType.ThreeOutsideUp Or nCandleType = enuCandleType.All Then
                'The three outside up pattern is very similar to one created when a bullish engulfing is followed by a third candlestick that closes above the real body of the first.
                If fBodyThree < 0 And _
                        fBodyTwo > 0 And _
                        fOpen(nRec - 2) < fClose(nRec - 1) And _
                        fClose(nRec - 2) > fOpen(nRec - 1) And _
                        fBodyOne > 0 And _
                        fClose(nRec) > fClose(nRec - 1) Then

                    ' Reached when the white middle body spans the black oldest body: the
                    ' middle close is above the oldest open and the middle open is below the
                    ' oldest close. The newest bar must be white and close above the middle
                    ' close.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "O" & CStr(IIf(bCPRM3, "L", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 10 is ThreeOutsideUp's position.
                    atResults(nNumPatterns).afMeasurements(0) = 10
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

            ' Belt hold
            If nCandleType = enuCandleType.BeltHoldBull Or nCandleType = enuCandleType.All Then
                'A belt hold can be bullish or bearish. When bullish, it is composed of a white candlestick a long real body and in a downtrend and no shadow on the opening. When bearish, it has an black candlestick that opens on the high - gaps at the open higher than the preceding price level..
                If fBodyOne > 0 And _
                        fBodyOne > 5 * (Math.Abs(fBodyTwo) + Math.Abs(fBodyThree)) / 2 And _
                        fLoShadowOne = 0 And _
                        fUpShadowOne > 0 Then

                    ' Reached when the newest bar is white, opens exactly at its low and
                    ' closes below its high. Its body must exceed two and a half times the two
                    ' previous bodies combined. Example: previous bodies -1 and 0.6 require a
                    ' body over 4. Recorded as one bar; the shared letter B needs no direction
                    ' letter.
                    ReDim Preserve atPatternData(nNumPatterns)
                    atPatternData(nNumPatterns).sPatternCode = "B"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 1, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 11 is BeltHoldBull's position.
                    atResults(nNumPatterns).afMeasurements(0) = 11
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If
        End If

        ' Three white soldiers
        If nCandleType = enuCandleType.ThreeWhiteSoldiers Or nCandleType = enuCandleType.All Then
            'The three white soldiers is composed three consecutive long white candlesticks that close near their highs. Each candlestick opens within the previous candlestick's body, closing successively higher. There are generally no shadows on the real bodies or very small upper shadows.
            If fBodyOne > 0 And _
                    fBodyTwo > 0 And _
                    fBodyThree > 0 And _
                    fUpShadowOne < fBodyOne / 3 And _
                    fUpShadowTwo < fBodyTwo / 3 And _
                    fUpShadowThree < fBodyThree / 3 And _
                    fClose(nRec) > fClose(nRec - 1) And _
                    fClose(nRec - 1) > fClose(nRec - 2) And _
                    fOpen(nRec) > fOpen(nRec - 1) And _
                    fOpen(nRec - 1) > fOpen(nRec - 2) And _
                    fOpen(nRec) < fClose(nRec - 1) And _
                    fOpen(nRec - 1) < fClose(nRec - 2) Then

                ' Reached for three white bars with upper shadows under a third of each body,
                ' with rising opens and rising closes. Each open must be below the previous
                ' close, which, with the rising opens, puts it inside the previous body.
                ' Example: 10 to 11.5, then 11 to 12.5, then 12 to 13.5.
                ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                atPatternData(nNumPatterns).sPatternCode = "3" & CStr(IIf(bCPRM3, "L", ""))
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                atResults(nNumPatterns).sPatternName = sName
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                ' 12 is ThreeWhiteSoldiers' position.
                atResults(nNumPatterns).afMeasurements(0) = 12
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                nNumPatterns = nNumPatterns + 1
            End If
        End If

        ' Tasuki
        If nCandleType = enuCandleType.TasukiBull Or nCandleType = enuCandleType.All Then
            ' A trend should be in existence.
            If fClose(nRec - 2) < fClose(nRec - 3) Then
                'The upside tasuki gap pattern starts with a white candlestick in an uptrend. The second day also opens higher and closes higher - gapping above the real body of the first day. The third day opens within the body of the second candlestick but closes lower in the gap between the first two days. The low of the third day should still be above the top (high) of the gap created by the second day. This occurrence indicates the uptrend should resume.
                If fBodyThree > 0 And _
                        fBodyTwo > 0 And _
                        fHigh(nRec - 2) < fLow(nRec - 1) And _
                        fBodyOne < 0 And _
                        fOpen(nRec) > fOpen(nRec - 1) And _
                        fOpen(nRec) < fClose(nRec - 1) And _
                        fClose(nRec) < fLow(nRec - 1) Then

                    ' Reached when the close of nRec-2 is below that of nRec-3 and the two
                    ' older bars are white. The high of nRec-2 must be below the low of
                    ' nRec-1, leaving a gap. The newest bar must be black, open inside the
                    ' middle body and close below the middle low.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "T"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 13 is TasukiBull's position.
                    atResults(nNumPatterns).afMeasurements(0) = 13
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Mirror of the three-bar bullish set. nRec must be at least 3 for the side-by-side and
    ''' tasuki trend gate.
    ''' </summary>
    Public Sub ThreeBarBearishPatterns(ByVal nRec As Integer, _
        ByVal oDP As Global.EldeLin.CNSDPBase, _
        ByVal anDir() As enuDirection, _
        ByVal fBodyOne As Single, _
        ByVal fLoShadowOne As Single, _
        ByVal fUpShadowOne As Single, _
        ByVal fBodyTwo As Single, _
        ByVal fLoShadowTwo As Single, _
        ByVal fBodyThree As Single, _
        ByVal fLoShadowThree As Single, _
        ByVal sName As String, _
        ByVal nNumMeasurements As Integer, _
        ByVal nCandleType As enuCandleType, _
        ByRef atPatternData() As CPatternBase.TypePatternData, _
        ByRef atResults() As CPatternBase.TypePatternResult, _
        ByRef nNumPatterns As Integer, _
        ByVal bCPRM3 As Boolean)

        'DEFINING PATTERNS
        'Several characteristics determine the candlestick type of the real body:
        '1) A long real body - that the investor can compare to the length of previous candlesticks around it - indicates that there is extreme buying (a bullish candlestick with a white real body) or selling (a bearish candlestick with a black real body) pressure. A short real body indicates there is little price movement and represents consolidation.
        '2) The relative length of the shadows determines the extent to which markets test either end of a trading session and are ultimately rejected.
        '3) When the open and close are close together, it is a neutral force and tentative.
        'CRITERIA
        'Dimensions should be compared to those of surrounding candlesticks. Specific criteria will change depending on type of candlestick being evaluated.
        'Candlestick analysis assumes a downtrend or uptrend in place. Trend should be confirmed as part of the investment decision criteria. Patterns can also occur in consolidation phases, but have less meaning.
        'A candlestick can be used alone or with other candlesticks to form a pattern. The use of a candlestick with other technical indicators increases the accuracy and effectiveness of your trading strategy.

        Dim fOpen() As Single
        Dim fClose() As Single
        Dim fHigh() As Single
        Dim fLow() As Single

        Dim sSignName As String

        fClose = oDP.ArrClose()
        fOpen = oDP.ArrOpen()
        fHigh = oDP.ArrHigh()
        fLow = oDP.ArrLow()

        ' Apply to up trends
        If anDir(nRec) = enuDirection.enuDirectionDown Then

            ' Bearish pattern
            If nCandleType = enuCandleType.EveningStar Or nCandleType = enuCandleType.All Then
                'The evening star is represented by three candlesticks. The first is a long candlestick in the direction of the trend. The second opens at, near, or below (as shown in the image) the previous close. The real body can be bullish, bearish, or neutral; however, shorter the better. The third candlestick is bullish and moves at least 50% into the body of the first candlestick. The pattern may or may not have shadows. The gaps are not required, as all stocks are effected differently. If they do exist, it enhances the validity of the pattern.
                If fBodyThree > 0 And _
                        fClose(nRec - 2) < CSng(IIf(fBodyTwo < 0, fClose(nRec - 1), fOpen(nRec - 1))) And _
                        Math.Abs(fBodyTwo) < Math.Abs(fBodyThree) / 3 And _
                        fBodyOne < 0 And _
                        fClose(nRec) < fClose(nRec - 2) - Math.Abs(fBodyThree) / 2 Then

                    ' Needs a white oldest bar and a middle body entirely above the oldest
                    ' close, under a third of the oldest body. The newest bar must be black
                    ' and close below the midpoint of the oldest body. Example: oldest 14 to
                    ' 20 requires a middle body under 2 with its bottom above 20, and a newest
                    ' close below 17.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "M" & CStr(IIf(bCPRM3, "S", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 24 is EveningStar's position.
                    atResults(nNumPatterns).afMeasurements(0) = 24
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

        End If

        ' Three inside down pattern
        If anDir(nRec - 2) = enuDirection.enuDirectionDown Then
            ' Gated on the direction at the oldest of the three bars.
            If nCandleType = enuCandleType.ThreeInsideDown Or nCandleType = enuCandleType.All Then
                'The three inside down pattern is very similar to one created when a bearish harami is followed by a third candlestick that closes below the open of the first.
                If fBodyThree > 0 And _
                        fBodyTwo < 0 And _
                        fOpen(nRec - 2) < fClose(nRec - 1) And _
                        fClose(nRec - 2) > fOpen(nRec - 1) And _
                        fBodyOne < 0 And _
                        fClose(nRec) < fClose(nRec - 1) Then

                    ' Reached when a black middle bar sits inside the white oldest body: the
                    ' middle close is above the oldest open and the middle open is below the
                    ' oldest close. The newest bar must be black and close below the middle
                    ' close.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "U" & CStr(IIf(bCPRM3, "S", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 25 is ThreeInsideDown's position.
                    atResults(nNumPatterns).afMeasurements(0) = 25
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

            ' Three outside down pattern
            If nCandleType = enuCandleType.ThreeOutsideDown Or nCandleType = enuCandleType.All Then
                'The three outside down pattern is very similar to one created when a bearish engulfing is followed by a third candlestick that closes below the real body of the first.
                If fBodyThree > 0 And _
                        fBodyTwo < 0 And _
                        fOpen(nRec - 2) > fClose(nRec - 1) And _
                        fClose(nRec - 2) < fOpen(nRec - 1) And _
                        fBodyOne < 0 And _
                        fClose(nRec) < fClose(nRec - 1) Then

                    ' Reached when the black middle body spans the white oldest body. The
                    ' newest bar must be black and close below the middle close.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "O" & CStr(IIf(bCPRM3, "S", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 26 is ThreeOutsideDown's position.
                    atResults(nNumPatterns).afMeasurements(0) = 26
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

            ' Belt hold (bearish version)
            If nCandleType = enuCandleType.BeltHoldBear Or nCandleType = enuCandleType.All Then
                'A belt hold can be bullish or bearish. When bullish, it is composed of a white candlestick a long real body and in a downtrend and no shadow on the opening. When bearish, it has an black candlestick that opens on the high - gaps at the open higher than the preceding price level..
                If fBodyOne < 0 And _
                        Math.Abs(fBodyOne) > 5 * (Math.Abs(fBodyTwo) + Math.Abs(fBodyThree)) / 2 And _
                        fUpShadowOne = 0 And _
                        fLoShadowOne > 0 Then

                    ' Reached when the newest bar is black, opens exactly at its high and
                    ' closes above its low. Its body must exceed two and a half times the two
                    ' previous bodies combined. Recorded as one bar.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "B"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 1, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 27 is BeltHoldBear's position.
                    atResults(nNumPatterns).afMeasurements(0) = 27
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If
        End If

        ' Three black crows
        If nCandleType = enuCandleType.ThreeBlackCrows Or nCandleType = enuCandleType.All Then
            'The three black crows pattern is composed of three long black candlesticks, with consecutively lower closes. The opening price should be within the previous candlestick's body, probably closing near the day's session low. As you can see in the image there are virtually no lower shadows.
            If fBodyOne < 0 And _
                    fBodyTwo < 0 And _
                    fBodyThree < 0 And _
                    fLoShadowOne < Math.Abs(fBodyOne) / 3 And _
                    fLoShadowTwo < Math.Abs(fBodyTwo) / 3 And _
                    fLoShadowThree < Math.Abs(fBodyThree) / 3 And _
                    fClose(nRec) < fClose(nRec - 1) And _
                    fClose(nRec - 1) < fClose(nRec - 2) And _
                    fOpen(nRec) < fOpen(nRec - 1) And _
                    fOpen(nRec - 1) < fOpen(nRec - 2) And _
                    fOpen(nRec) > fClose(nRec - 1) And _
                    fOpen(nRec - 1) > fClose(nRec - 2) Then

                ' Reached for three black bars with lower shadows under a third of each body,
                ' with falling opens and falling closes. Each open must be above the previous
                ' close, which puts it inside the previous body.
                ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                atPatternData(nNumPatterns).sPatternCode = "3" & CStr(IIf(bCPRM3, "S", ""))
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                atResults(nNumPatterns).sPatternName = sName
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                ' 28 is ThreeBlackCrows' position.
                atResults(nNumPatterns).afMeasurements(0) = 28
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                nNumPatterns = nNumPatterns + 1
            End If
        End If

        ' A trend should be in existence.
        If fClose(nRec - 2) < fClose(nRec - 3) Then
            ' Side-by-side white lines
            If nCandleType = enuCandleType.SideBySideWhiteLines Or nCandleType = enuCandleType.All Then
                'The side by side white lines pattern is composed of three candlesticks. The first is either a bullish or bearish candlestick. The second and third are bullish candlesticks with opens in the range of the first real body. Both have very similar open prices. Theoretically, the two bullish bodies of the last two days should be the same size. The pattern denotes continuation of the current trend.
                If fClose(nRec - 2) > fClose(nRec - 1) And _
                        fBodyOne > 0 And _
                        fBodyTwo > 0 And _
                        Math.Abs(fClose(nRec) - fClose(nRec - 1)) < CSng(IIf(fBodyOne > fBodyTwo, fBodyOne, fBodyTwo)) / 5 And _
                        fBodyOne < 2 * fBodyTwo And _
                        fBodyTwo < 2 * fBodyOne Then

                    ' Reached when the close of nRec-2 is below that of nRec-3 and above that
                    ' of nRec-1. The two newest bars must be white, with closes within a fifth
                    ' of the larger body and bodies within a factor of two of each other.
                    ' Example: bodies 2 and 3 allow closes up to 0.6 apart. Recorded as a
                    ' sell; the S letter makes GetDescription report side by side white lines
                    ' for the shared S code.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "S" & CStr(IIf(bCPRM3, "S", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 29 is SideBySideWhiteLines' position.
                    atResults(nNumPatterns).afMeasurements(0) = 29
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If

            ' Tasuki
            If nCandleType = enuCandleType.TasukiBear Or nCandleType = enuCandleType.All Then
                ' The downside tasuki gap pattern starts with a black candlestick in a downtrend. The second candlestick also opens lower and closes lower - gapping below the real body of the first day. The third day opens within the body of the second candlestick but closes higher in the gap between the first two days. The high of the third day should still be below the bottom (low) of the gap created by the second day. This occurrence indicates the downtrend should resume.
                If fBodyThree < 0 And _
                        fBodyTwo < 0 And _
                        fLow(nRec - 2) > fHigh(nRec - 1) And _
                        fBodyOne > 0 And _
                        fOpen(nRec) < fOpen(nRec - 1) And _
                        fOpen(nRec) > fClose(nRec - 1) And _
                        fClose(nRec) > fHigh(nRec - 1) Then

                    ' Reached when the close of nRec-2 is below that of nRec-3 and the two
                    ' older bars are black. The low of nRec-2 must be above the high of
                    ' nRec-1, leaving a gap. The newest bar must be white, open inside the
                    ' middle body and close above the middle high.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "T"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 30 is TasukiBear's position.
                    atResults(nNumPatterns).afMeasurements(0) = 30
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads back to bar nRec-4, so nRec must be at least 4. Here "Five" is the oldest bar and
    ''' "One" the newest.
    ''' </summary>
    Public Sub FiveBarBullishPatterns(ByVal nRec As Integer, _
        ByVal oDP As Global.EldeLin.CNSDPBase, _
        ByVal anDir() As enuDirection, _
        ByVal fBodyOne As Single, _
        ByVal fBodyTwo As Single, _
        ByVal fBodyThree As Single, _
        ByVal fBodyFour As Single, _
        ByVal fBodyFive As Single, _
        ByVal sName As String, _
        ByVal nNumMeasurements As Integer, _
        ByVal nCandleType As enuCandleType, _
        ByRef atPatternData() As CPatternBase.TypePatternData, _
        ByRef atResults() As CPatternBase.TypePatternResult, _
        ByRef nNumPatterns As Integer, _
        ByVal bCPRM3 As Boolean)

        'DEFINING PATTERNS
        'Several characteristics determine the candlestick type of the real body:
        '1) A long real body - that the investor can compare to the length of previous candlesticks around it - indicates that there is extreme buying (a bullish candlestick with a white real body) or selling (a bearish candlestick with a black real body) pressure. A short real body indicates there is little price movement and represents consolidation.
        '2) The relative length of the shadows determines the extent to which markets test either end of a trading session and are ultimately rejected.
        '3) When the open and close are close together, it is a neutral force and tentative.
        'CRITERIA
        'Dimensions should be compared to those of surrounding candlesticks. Specific criteria will change depending on type of candlestick being evaluated.
        'Candlestick analysis assumes a downtrend or uptrend in place. Trend should be confirmed as part of the investment decision criteria. Patterns can also occur in consolidation phases, but have less meaning.
        'A candlestick can be used alone or with other candlesticks to form a pattern. The use of a candlestick with other technical indicators increases the accuracy and effectiveness of your trading strategy.

        Dim fOpen() As Single
        Dim fClose() As Single
        Dim fLow() As Single

        Dim sSignName As String

        fClose = oDP.ArrClose()
        fOpen = oDP.ArrOpen()
        fLow = oDP.ArrLow()

        ' Apply to down trends
        If nCandleType = enuCandleType.ThreeMethodsBull Or nCandleType = enuCandleType.All Then
            ' Gated on the direction at the second-oldest bar.
            If anDir(nRec - 3) = enuDirection.enuDirectionDown Then
                'The rising three method pattern is composed of five candlesticks. The first day is a long candlestick in the prevailing uptrend. The second, third and fourth days are small real bodies (black if possible) that move lower but are contained within the price range of the first day. The closing prices of the three small real bodies should be higher than the low of the long white candlestick. The fifth day is another long candlestick that moves higher and above the last of the three small real bodies and should also above the close of the first candlestick. This pattern shows that bulls are still in control of the market despite the current selling pressures.
                If fBodyOne > 0 And _
                        fBodyTwo < 0 And _
                        fBodyThree < 0 And _
                        fBodyFour < 0 And _
                        fBodyFive > 0 And _
                        Math.Abs(fBodyFour) < fBodyFive / 2 And _
                        Math.Abs(fBodyThree) < fBodyFive / 2 And _
                        Math.Abs(fBodyTwo) < fBodyFive / 2 And _
                        fClose(nRec - 1) < fClose(nRec - 3) And _
                        fClose(nRec) > fOpen(nRec - 1) Then

                    ' Reached when the oldest bar is white and the three middle bars are
                    ' black, each under half the oldest body. The close of nRec-1 must be
                    ' below that of nRec-3. The newest bar must be white and close above the
                    ' open of nRec-1. Example: an oldest body of 6 limits each middle body to
                    ' under 3.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "D"
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 5, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 14 is ThreeMethodsBull's position.
                    atResults(nNumPatterns).afMeasurements(0) = 14
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If
        End If

        'Could be up or down trend seems to work best in uptrend though.
        If nCandleType = enuCandleType.StickSandwich Or nCandleType = enuCandleType.All Then
            ' A trend should be in existence (see register trend).
            If fClose(nRec - 2) < fClose(nRec - 3) Then
                'The stick sandwich pattern is composed of three candlesticks. The first is a black candlestick (in an uptrend as recommended by Nison), the second is a white candlestick that has risen since the close of the first day, and the third, like the first, is a black candlestick that closes at the level of the first.
                If fClose(nRec - 3) < fClose(nRec - 4) And _
                        fBodyThree < 0 And _
                        fBodyTwo > 0 And _
                        fLow(nRec - 1) > fClose(nRec - 2) And _
                        fBodyOne < 0 And _
                        Math.Abs(fClose(nRec - 2) - fClose(nRec)) < CSng(IIf(Math.Abs(fBodyThree) > Math.Abs(fBodyOne), Math.Abs(fBodyThree), Math.Abs(fBodyOne))) / 8 Then

                    ' Reached when closes fall across nRec-4, nRec-3 and nRec-2. Bar nRec-2
                    ' must be black, and bar nRec-1 white with its low above the nRec-2 close.
                    ' The black newest bar must close within an eighth of the larger black
                    ' body from the nRec-2 close. Example: bodies -4 and -2 allow the closes
                    ' to differ by up to 0.5. Recorded over three bars.
                    ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                    atPatternData(nNumPatterns).sPatternCode = "S" & CStr(IIf(bCPRM3, "L", ""))
                    AddPattern(atPatternData, nNumPatterns, oDP, nRec, 3, CPatternBase.enuSignalSign.enuLong, bCPRM3)

                    sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                    atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                    atResults(nNumPatterns).sPatternName = sName
                    ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                    ' 15 is StickSandwich's position.
                    atResults(nNumPatterns).afMeasurements(0) = 15
                    atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                    atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                    nNumPatterns = nNumPatterns + 1
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Has no nCandleType parameter, so every call tests the falling three method. Reads back
    ''' to bar nRec-4.
    ''' </summary>
    Public Sub FiveBarBearishPatterns(ByVal nRec As Integer, _
        ByVal oDP As Global.EldeLin.CNSDPBase, _
        ByVal anDir() As enuDirection, _
        ByVal fBodyOne As Single, _
        ByVal fBodyTwo As Single, _
        ByVal fBodyThree As Single, _
        ByVal fBodyFour As Single, _
        ByVal fBodyFive As Single, _
        ByVal sName As String, _
        ByVal nNumMeasurements As Integer, _
        ByRef atPatternData() As CPatternBase.TypePatternData, _
        ByRef atResults() As CPatternBase.TypePatternResult, _
        ByRef nNumPatterns As Integer, _
        ByVal bCPRM3 As Boolean)

        'The rising three method pattern is composed of five candlesticks. The first day is a long candlestick in the prevailing uptrend. The second, third and fourth days are small real bodies (black if possible) that move lower but are contained within the price range of the first day. The closing prices of the three small real bodies should be higher than the low of the long white candlestick. The fifth day is another long candlestick that moves higher and above the last of the three small real bodies and should also above the close of the first candlestick. This pattern shows that bulls are still in control of the market despite the current selling pressures.

        'A candlestick can be used alone or with other candlesticks to form a pattern. The use of a candlestick with other technical indicators increases the accuracy and effectiveness of your trading strategy.

        Dim fOpen() As Single
        Dim fClose() As Single

        Dim sSignName As String

        fClose = oDP.ArrClose()
        fOpen = oDP.ArrOpen()

        ' Apply to up trends
        If anDir(nRec - 3) = enuDirection.enuDirectionUp Then
            'The falling three method pattern is composed of five candlesticks. The first day is a long black candlestick in the prevailing downtrend. The second, third and fourth days are small real bodies (white if possible) that move higher but are contained within the price range of the long black. The closing prices of the three small real bodies should be lower than the high of the first real body. The fifth day is another long black candlestick that moves lower and below the last of the three small bodies as well as the close of the first candlestick. This pattern shows that bears are still in control of the market in relation to the long black candlestick and are not able to push prices higher over the longer intervening period. They merely cause the pause of the downtrend, but ultimately cannot change the direction of the current trend.
            If fBodyOne < 0 And _
                    fBodyTwo > 0 And _
                    fBodyThree > 0 And _
                    fBodyFour > 0 And _
                    fBodyFive < 0 And _
                    fBodyFour < Math.Abs(fBodyFive) / 2 And _
                    fBodyThree < Math.Abs(fBodyFive) / 2 And _
                    fBodyTwo < Math.Abs(fBodyFive) / 2 And _
                    fClose(nRec - 1) > fClose(nRec - 3) And _
                    fClose(nRec) < fOpen(nRec - 1) Then

                ' Reached when the oldest bar is black and the three middle bars are white,
                ' each under half the oldest body. The close of nRec-1 must be above that of
                ' nRec-3. The newest bar must be black and close below the open of nRec-1.
                ReDim Preserve atPatternData(nNumPatterns) ' Keep rest of the array the same
                atPatternData(nNumPatterns).sPatternCode = "D"
                AddPattern(atPatternData, nNumPatterns, oDP, nRec, 5, CPatternBase.enuSignalSign.enuShort, bCPRM3)

                sSignName = AddResult(atPatternData, nNumPatterns, atResults, bCPRM3)

                atResults(nNumPatterns).sDescription = GetDescription(sSignName)
                atResults(nNumPatterns).sPatternName = sName
                ReDim Preserve atResults(nNumPatterns).afMeasurements(nNumMeasurements)
                ' 31 is ThreeMethodsBear's position.
                atResults(nNumPatterns).afMeasurements(0) = 31
                atResults(nNumPatterns).afMeasurements(1) = ClassifyCandle(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(2) = GetRelativeBarDimensions(oDP, nRec)
                atResults(nNumPatterns).afMeasurements(3) = GetBarIncrement(oDP, nRec)
                nNumPatterns = nNumPatterns + 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills the span, dates, term, direction and the codes that make up the pattern key. The
    ''' slot at nNumPatterns must already exist, and its pattern code must already hold the
    ''' pattern letter.
    ''' </summary>
    Private Sub AddPattern(ByRef atPatternData() As CPatternBase.TypePatternData, _
            ByVal nNumPatterns As Integer, _
            ByVal oDP As CNSDPBase, _
            ByVal nEndRec As Integer, _
            ByVal nBars As Integer, _
            ByVal nDirection As CPatternBase.enuSignalSign, _
        ByVal bCPRM3 As Boolean)

        Dim sTemp As String

        With atPatternData(nNumPatterns)
            ' Example: a three-bar pattern ending at record 100 starts at record 98.
            .nStartRec = nEndRec - (nBars - 1)
            .dStartDate = oDP.Date(.nStartRec)
            .nEndRec = nEndRec
            .dEndDate = oDP.Date(nEndRec)
            .nTerm = enuTerm.enuTermMedium
            .nDirection = nDirection

            ' Slope code is simply the number of days of the pattern plus L for long, S for short
            sTemp = CStr(IIf(.nDirection = CPatternBase.enuSignalSign.enuLong, "L", "S")) & CStr(nBars)

            ' The length code is "L" or "S" plus the bar count, e.g. "L3" for a three-bar buy.
            ' In bCPRM3 mode it starts the slope code; otherwise it extends the pattern code.
            ' In that case the slope code starts from the new slot's Nothing, which & treats
            ' as an empty string.
            If bCPRM3 Then
                .sSlopeCode = sTemp
            Else
                .sPatternCode = .sPatternCode & sTemp
            End If

            ' The slope code holds one ClassifyCandle value per bar, newest first. The time
            ' code joins GetRelativeBarDimensions and GetBarIncrement values. Example for one
            ' bar: dimensions 23 and increment 7 give "237". Two bars use both bars'
            ' dimensions and only the newest increment.
            Select Case nBars - 1
                Case 0
                    .sSlopeCode = .sSlopeCode & ClassifyCandle(oDP, nEndRec)

                    .sTimeCode = CStr(GetRelativeBarDimensions(oDP, nEndRec)) & CStr(GetBarIncrement(oDP, nEndRec))
                Case 1
                    .sSlopeCode = .sSlopeCode & ClassifyCandle(oDP, nEndRec) & ClassifyCandle(oDP, nEndRec - 1)

                    .sTimeCode = CStr(GetRelativeBarDimensions(oDP, nEndRec)) & CStr(GetRelativeBarDimensions(oDP, nEndRec - 1)) & CStr(GetBarIncrement(oDP, nEndRec))
                Case 2
                    .sSlopeCode = .sSlopeCode & _
                            ClassifyCandle(oDP, nEndRec) & _
                            ClassifyCandle(oDP, nEndRec - 1) & _
                            ClassifyCandle(oDP, nEndRec - 2)

                    .sTimeCode = CStr(GetBarIncrement(oDP, nEndRec)) & _
                            CStr(GetBarIncrement(oDP, nEndRec - 1)) & _
                            CStr(GetBarIncrement(oDP, nEndRec - 2))
                ' Five-bar patterns classify only the three newest candles in the slope code,
                ' but put increments for all five bars into the time code.
                Case 4
                    .sSlopeCode = .sSlopeCode & _
                            ClassifyCandle(oDP, nEndRec) & _
                            ClassifyCandle(oDP, nEndRec - 1) & _
                            ClassifyCandle(oDP, nEndRec - 2)
                    .sTimeCode = CStr(GetBarIncrement(oDP, nEndRec)) & _
                            CStr(GetBarIncrement(oDP, nEndRec - 1)) & _
                            CStr(GetBarIncrement(oDP, nEndRec - 2)) & _
                            CStr(GetBarIncrement(oDP, nEndRec - 3)) & _
                            CStr(GetBarIncrement(oDP, nEndRec - 4))
                ' Only spans of 1, 2, 3 and 5 bars get classification codes; any other length
                ' gets none. Debug.Assert halts only debug builds.
                Case Else
                    Debug.Assert(False, "Unknown pattern!")
            End Select
            .nType = CPatternBase.enuPatternType.enuPatternFormed
        End With
    End Sub

    ''' <summary>
    ''' Returns 0 to 11 according to which of open and close coincide with the high or the low,
    ''' using exact Single equality. The first true Case wins, so the order of the Cases defines
    ''' the codes. 0 means high equals low, 1 to 3 mean the open is at the high, 4 and 5 mean
    ''' the close is at the high, and 6 to 11 mean neither is. Codes 10 and 11 are two digits,
    ''' so slope codes built from them vary in length.
    ''' </summary>
    Private Function ClassifyCandle(ByVal oDP As CNSDPBase, ByVal nEndRec As Integer) As Integer
        ' Classify the EndRec candle if it is the first
        ' and the StartRec candle if it is the second as a pattern
        ' code of length 4 using the price measurements.
        ' In the pattern code string, if there are two letters together like HL,
        ' then the first letter describes the more extreme of
        ' the two prices, and if there are two vertical bar symbols like |H|,
        ' the two prices are close together.

        Dim fOpen() As Single
        Dim fClose() As Single
        Dim fHigh() As Single
        Dim fLow() As Single
        Dim nClassifyCandle As Integer
        Dim sCandle As String
        fClose = oDP.ArrClose()
        fOpen = oDP.ArrOpen()
        fHigh = oDP.ArrHigh()
        fLow = oDP.ArrLow()

        Dim bTrue As Boolean = True

        Select Case bTrue
            Case fHigh(nEndRec) = fLow(nEndRec)
                sCandle = "LHOC"
                nClassifyCandle = 0
            Case fHigh(nEndRec) = fOpen(nEndRec)
                sCandle = "O"
                Select Case True
                    Case fHigh(nEndRec) = fClose(nEndRec)
                        sCandle = sCandle & "CHL"
                        nClassifyCandle = 1
                    Case Else
                        sCandle = sCandle & "H"
                        If fLow(nEndRec) = fClose(nEndRec) Then
                            sCandle = sCandle & "LC"
                            nClassifyCandle = 2
                        Else
                            sCandle = sCandle & "CL"
                            nClassifyCandle = 3
                        End If
                End Select
            Case fHigh(nEndRec) = fClose(nEndRec)
                sCandle = "CH"
                Select Case True
                    Case fLow(nEndRec) = fOpen(nEndRec)
                        sCandle = sCandle & "LO"
                        nClassifyCandle = 4
                    Case Else
                        sCandle = sCandle & "OL"
                        nClassifyCandle = 5
                End Select

                ' There are only mono candles here of called "Measuring Candles" +++++++++++++++++++++++++++++++++++++++++++++
            Case Else
                sCandle = "H"
                Select Case True
                    ' 6 means open and close both at the low, 7 open only, 8 close only. 9
                    ' means open equals close strictly inside the range, 10 a black body
                    ' inside it, 11 a white body inside it.
                    Case fOpen(nEndRec) = fLow(nEndRec) And fClose(nEndRec) = fLow(nEndRec)
                        sCandle = sCandle & "LOC"
                        nClassifyCandle = 6
                    Case fOpen(nEndRec) = fLow(nEndRec)
                        sCandle = sCandle & "CLO"
                        nClassifyCandle = 7
                    Case fClose(nEndRec) = fLow(nEndRec)
                        sCandle = sCandle & "OLC"
                        nClassifyCandle = 8
                    Case fOpen(nEndRec) = fClose(nEndRec)
                        nClassifyCandle = 9
                    Case fOpen(nEndRec) > fClose(nEndRec)
                        sCandle = sCandle & "OCL"
                        nClassifyCandle = 10
                    Case Else
                        sCandle = sCandle & "COL"
                        nClassifyCandle = 11
                End Select
        End Select
        Return nClassifyCandle
    End Function

    ''' <summary>
    ''' Codes the percent change in close from the previous bar on a log scale. Moves within
    ''' plus or minus 0.05% give 5, rises give 6 and above, falls give 4 and below. Reads bar
    ''' nRec-1, so nRec must be at least 1.
    ''' </summary>
    Private Function GetBarIncrement(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Integer
        ' Return bar increment beween -2 .. 11
        Dim nGetBarIncrement As Integer
        Dim nPctChange As Single
        Dim bTrue As Boolean

        ' A zero previous close would divide by zero and gives 0, the same code a fall of 50%
        ' produces.
        If oDP.Close(nRec - 1) = 0 Then
            nGetBarIncrement = 0
        Else
            'Put in some bounds here:
            nPctChange = (oDP.Close(nRec) - oDP.Close(nRec - 1)) / oDP.Close(nRec - 1) * 100
            bTrue = True
            Select Case True
                Case bTrue = (nPctChange >= 0.05)   ' we're going up..
                    ' Examples: +0.05% gives 6. +0.5% gives 7.5, which CInt rounds to the even
                    ' 8. +5% gives 9, and +50% gives 10.5, which rounds to 10.
                    nGetBarIncrement = CInt(9 - 1.5 * Math.Log10(Math.Abs(5 / nPctChange)))
                Case bTrue = (nPctChange <= -0.05)
                    ' Examples: -0.05% gives 4, -0.5% gives 2.5 rounded to 2, -5% gives 1 and
                    ' -50% gives -0.5 rounded to 0. Steeper falls give negative codes.
                    nGetBarIncrement = CInt(1 + 1.5 * Math.Log10(Math.Abs(5 / nPctChange)))
                Case Else
                    nGetBarIncrement = 5
            End Select
        End If
        Return nGetBarIncrement
    End Function

    ''' <summary>
    ''' Returns a two-digit code: the tens hold the upper-shadow class and the units the
    ''' lower-shadow class, each 0 to 4. Each class comes from the shadow's length relative to
    ''' this bar's body; only this bar's prices are used.
    ''' </summary>
    Private Function GetRelativeBarDimensions(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Integer
        'classify the high and low shadows and the body of bars compared to similar measurements
        'over the recent price action 'ie the last 20 or so days and return a code pair denoting
        'the relative length of the high and low shadow in relation to the candle body.  This code pair can
        'be used to classify the candle shape.
        '
        'classify the high and low shadow compared to the body as:
        '
        '               high shadow              length
        '                 + body
        '                low shadow                 (-)
        '
        'first calculate the high and low shadows and body:
        Dim fHeight As Single
        Dim fLo As Single
        Dim fHi As Single
        Dim nGetRelativeBarDimensions As Integer
        ' Positive for a black bar, negative for a white one.
        fHeight = oDP.Open(nRec) - oDP.Close(nRec)
        Select Case 0
            Case fHeight   ' doji or else doofy! classify as default code pair of 4 4 ie mid range
                nGetRelativeBarDimensions = 44
            Case Else
                ' For a black bar the upper shadow is measured from the open and the lower
                ' shadow to the close; for a white bar it is the reverse. Both are therefore
                ' measured from the body's edges.
                fHi = CSng(IIf(fHeight > 0, oDP.High(nRec) - oDP.Open(nRec), oDP.High(nRec) - oDP.Close(nRec)))
                fLo = CSng(IIf(fHeight > 0, oDP.Close(nRec) - oDP.Low(nRec), oDP.Open(nRec) - oDP.Low(nRec)))
                fHi = Math.Abs(fHi / fHeight)
                fLo = Math.Abs(fLo / fHeight)
                'classify these numbers using a log scale
                Select Case True
                    ' A ratio of 0.01 maps to 0, 0.1 to 1, 1 to 2, 10 to 3, and 100 or more to
                    ' 4. Ratios below 0.01 are left as they are and round to 0.
                    Case fHi >= 0.01
                        fHi = CSng(Math.Min(Math.Log10(CDbl(fHi)) + 2, 4))
                End Select
                Select Case True
                    Case fLo >= 0.01
                        fLo = CSng(Math.Min(Math.Log10(CDbl(fLo)) + 2, 4))
                End Select
                'assemble a composite code as a two digit integer using these two numbers
                nGetRelativeBarDimensions = CStr(CInt(fHi)) & CStr(CInt(fLo))
        End Select
        ' The digits are joined as text and stored as an Integer, so an upper class of 0 drops
        ' out: "02" becomes 2. Example: body 2, upper shadow 2 (ratio 1, class 2) and lower
        ' shadow 0.2 (ratio 0.1, class 1) give 21.
        Return nGetRelativeBarDimensions
    End Function

    ''' <summary>
    ''' Keys look like "M-HL1-7-237". Character 1 is the term, character 3 the pattern letter
    ''' and character 4 the direction letter.
    ''' </summary>
    Public Function GetDescription(ByVal sKey As String) As String
        Dim bBull As Boolean
        ' Mid is 1-based. In bCPRM3 mode, codes such as "E" have no second letter, so position
        ' 4 is the dash and bBull is False. Only letters whose name does not depend on
        ' direction are stored that way.
        bBull = Mid(sKey, 4, 1) = "L"
        Select Case Mid(sKey, 3, 1)
            Case "H"
                'The hammer/hanging man has a long lower shadow (at least twice the length of the real body), generally little or no upper shadow, and should appear at the bottom of a downtrend (at market bottoms).
                'The hanging man has a long lower shadow and small upper shadow (if at all), and is located at the top of an uptrend (at market tops).
                Return CStr(IIf(bBull, "Hammer", "Hanging Man"))
            Case "B"
                Return "Belt Hold"
            Case "P"
                Return CStr(IIf(bBull, "Piercing Lines", "Dark Cloud Cover"))
            Case "E"
                Return "Engulfing Lines"
            Case "R"
                Return "Harami"
            Case "I"
                Return CStr(IIf(bBull, "Inverted Hammer", "Shooting Star"))
            Case "C"
                Return "Counterattack"
            Case "K"
                Return "Kicking"
            Case "J"
                Return "Doji Star"
            Case "M"
                Return CStr(IIf(bBull, "Morning Star", "Evening Star"))
            Case "U"
                Return CStr(IIf(bBull, "Three Inside Up", "Three Inside Down"))
            Case "O"
                Return CStr(IIf(bBull, "Three Outside Up", "Three Outside Down"))
            Case "3"
                Return CStr(IIf(bBull, "Three White Soldiers", "Three Black Crows"))
            Case "S"
                Return CStr(IIf(bBull, "Stick Sandwich", "Side By Side White Lines"))
            Case "T"
                Return "Tasuki"
            Case "D"
                Return "Three Methods"
            Case Else
                Debug.Assert(False, "Unknown pattern!")
                Return "Unknown pattern!"
        End Select

    End Function

    ''' <summary>
    ''' Scans nStartRec to nEndRec inclusive. Strict comparisons keep the earliest bar on ties.
    ''' If nEndRec is below nStartRec, the start bar's values are returned.
    ''' </summary>
    Public Sub GetExtremes(ByVal oDP As CNSDPBase, _
            ByVal nStartRec As Integer, _
            ByVal nEndRec As Integer, _
            ByRef fLowValue As Single, _
            ByRef fHighValue As Single, _
            ByRef nLowValue As Integer, _
            ByRef nHighValue As Integer)


        Dim nRec As Integer

        'GET loval/hival
        fHighValue = oDP.High(nStartRec)
        nHighValue = nStartRec
        fLowValue = oDP.Low(nStartRec)
        nLowValue = nStartRec

        For nRec = nStartRec + 1 To nEndRec
            If fHighValue < oDP.High(nRec) Then
                fHighValue = oDP.High(nRec)
                nHighValue = nRec
            End If
            If fLowValue > oDP.Low(nRec) Then
                fLowValue = oDP.Low(nRec)
                nLowValue = nRec
            End If
        Next nRec
    End Sub

    ''' <summary>
    ''' Converts the column and box lists into per-bar arrays. anDir, anNumBoxes and
    ''' anBarsSinceReversal are reallocated with nEndRec + 1 entries, replacing the caller's
    ''' arrays. Entries below max(nStartRec, 1) keep default values, and the first bar in range
    ''' is compared against them.
    ''' </summary>
    Public Function PnFToBar(ByRef anDir() As enuDirection, _
            ByRef anNumBoxes() As Integer, _
            ByRef anBarsSinceReversal() As Integer, _
            ByVal atColumns() As CPNFColumn, _
            ByVal atBoxes() As CPNFBox, _
            ByVal nStartRec As Integer, _
            ByVal nEndRec As Integer) As Integer

        'what we have here is two lists atboxes() and atcolumns(), these
        'lists need to be sorted into pricebar space and put into the arrays
        'passed to the routine: anDir() and anBoxes() which contain the same
        'information but are organized as functions of the underlying pribars
        'over which the P&F array is constructed.
        Dim nColIndex As Integer
        Dim nBoxIndex As Integer
        Dim oBox As Global.EldeLin.CPNFBox
        Dim nResult As Integer
        Dim nPriceIndex As Integer
        nResult = -1
        ReDim anDir(nEndRec)
        ReDim anNumBoxes(nEndRec)
        ReDim anBarsSinceReversal(nEndRec)
        anBarsSinceReversal(0) = 0
        ' Starts at 1 at least, because each bar's reversal count reads the previous bar.
        For nPriceIndex = Math.Max(nStartRec, 1) To nEndRec
            nColIndex = atColumns.Length - 1
            ' With boxes in ascending nPriceIndex order, the scan takes every box that started
            ' at or before this bar. It stops at the first box whose next box starts after the
            ' bar, so the bar gets the direction and nBoxColIndex of the box covering it. Bars
            ' before the first box keep defaults; bars after the last box take the last one.
            For nBoxIndex = 0 To atBoxes.Length - 1
                oBox = atBoxes(nBoxIndex)
                If nPriceIndex >= oBox.nPriceIndex Then
                    anDir(nPriceIndex) = oBox.nDirection
                    anNumBoxes(nPriceIndex) = oBox.nBoxColIndex
                    If nPriceIndex < oBox.nPriceIndexNextBox Then
                        Exit For
                    End If
                End If
            Next nBoxIndex
            ' Computed once, on the first bar in range. nColIndex is always the last column,
            ' so this reads the first box of the third-last column, clamped to column 0 and
            ' box 0. Both lists must be non-empty at this point.
            If nResult = -1 Then
                'get the box at the beginning of column nColIndex-2
                nResult = atBoxes(Math.Max(0, atColumns(Math.Max(0, nColIndex - 2)).nFirstBoxIndex)).nBox
            End If

            'get bars since reversal
            anBarsSinceReversal(nPriceIndex) = anBarsSinceReversal(nPriceIndex - 1) + 1
            ' The count rises by one per bar in the same direction and returns to 0 on the bar
            ' where the direction changes. Example: Bull, Bull, Bear, Bear gives n, n+1, 0, 1.
            If anDir(nPriceIndex) <> anDir(nPriceIndex - 1) Then
                anBarsSinceReversal(nPriceIndex) = 0
            End If
        Next nPriceIndex
        ' Always at least 1. If the loop never runs, nResult is still -1 and 1 is returned.
        PnFToBar = Math.Max(1, nResult)
    End Function

    ''' <summary>
    ''' Reads the slot AddPattern just filled, grows atResults to the same index and returns the
    ''' key.
    ''' </summary>
    Public Function AddResult(ByVal atPatternData() As CPatternBase.TypePatternData, _
        ByVal nNumPatterns As Integer, _
        ByRef atResults() As CPatternBase.TypePatternResult, _
        ByVal bCPRM3 As Boolean) As String
        ' Make the results array large enough for the new pattern

        Dim sPatternKey As String

        With atPatternData(nNumPatterns)


            ' Preserve keeps earlier results. The new element starts empty, including its
            ' measurement array, which callers size afterwards.
            ReDim Preserve atResults(nNumPatterns)

            sPatternKey = MakePatternKey(.nTerm, .sPatternCode, .sSlopeCode, .sTimeCode)

            atResults(nNumPatterns).sPatternKey = sPatternKey
            atResults(nNumPatterns).dStartDate = .dStartDate
            ' set the formation date equal to the end date
            atResults(nNumPatterns).dFormDate = .dEndDate
            ' The formation date and the end date are both the pattern's last bar.
            atResults(nNumPatterns).dEndDate = atPatternData(nNumPatterns).dEndDate
            atResults(nNumPatterns).nDirection = atPatternData(nNumPatterns).nDirection
            atResults(nNumPatterns).nType = CPatternBase.enuPatternType.enuPatternFormed
            ' Hold off adding the measurement blob to this class, so references can be set after
            atResults(nNumPatterns).anBlobData = Nothing
            atResults(nNumPatterns).bCPRM3 = bCPRM3
        End With
        Return sPatternKey
    End Function

    ''' <summary>
    ''' The layout is term-pattern-slope-time, e.g. "M-HL1-7-237". ParseThePatternKey splits at
    ''' the first three dashes, so the term, pattern and slope codes must not contain "-". Only
    ''' the time code can hold one, from a negative bar increment. Because the time code is
    ''' last, the parse keeps it whole.
    ''' </summary>
    Private Function MakePatternKey(ByVal nTerm As enuTerm, ByVal sPatternCode As String, _
        ByVal sSlopeCode As String, ByVal sTimeCode As String) As String
        ' Places the three codes together with a term character in front
        Return TermToString(nTerm) & "-" & sPatternCode & "-" & _
                sSlopeCode & "-" & sTimeCode

    End Function

    ''' <summary>
    ''' The key needs at least three dashes. With fewer, IndexOf returns -1 and Substring
    ''' throws.
    ''' </summary>
    Public Sub ParseThePatternKey(ByVal sKey As String, ByRef sTerm As String, ByRef sPatternCode As String, ByRef sSlopeCode As String, _
        ByRef sTimeCode As String)
        Dim nPrev As Integer
        Dim nNext As Integer
        nPrev = 0
        nNext = sKey.IndexOf("-")
        sTerm = sKey.Substring(nPrev, nNext)
        nPrev = nNext + 1

        nNext = sKey.IndexOf("-", nPrev)
        sPatternCode = sKey.Substring(nPrev, nNext - nPrev)
        nPrev = nNext + 1

        nNext = sKey.IndexOf("-", nPrev)
        sSlopeCode = sKey.Substring(nPrev, nNext - nPrev)
        nPrev = nNext + 1

        ' Takes everything after the third dash, including any further dashes.
        sTimeCode = sKey.Substring(nPrev)
    End Sub

    ''' <summary>
    ''' AddPattern always sets Medium, so keys built in this module start with M.
    ''' </summary>
    Private Function TermToString(ByVal nTerm As enuTerm) As String
        Select Case nTerm
            Case enuTerm.enuTermLong
                Return "L"
            Case enuTerm.enuTermMedium
                Return "M"
            Case enuTerm.enuTermShort
                Return "S"
            Case Else
                Debug.Assert(False, "Invalid system term given!")
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Sorts by end date, then start date, then key, and keeps the first result for each end
    ''' date. That is the one starting earliest, so it spans the most bars; ties go to the
    ''' lowest key. The array must not be Nothing. Sorting and compaction happen in the caller's
    ''' own array, which ends up reordered with its leading slots overwritten. Only the returned
    ''' array is the de-duplicated list.
    ''' </summary>
    Public Function EliminateMultiplePatterns(ByVal atResults() As CPatternBase.TypePatternResult) As CPatternBase.TypePatternResult()

        ' Sort them out by date and by location in the pattern array if dates are same
        ' Get rid of the multiples.

        Dim i As Integer
        Dim j As Integer
        Dim dEndSlopeBar As System.DateTime
        Dim atTemp() As CPatternBase.TypePatternResult

        Dim atComparer As New clsCompareTypePatternResult

        System.Array.Sort(atResults, atComparer)

        If atResults.Length > 0 Then
            ' Only add new ones
            atTemp = atResults
            ' atTemp and atResults are the same array. j never passes i, so each write lands
            ' on a slot already read.
            j = 0
            For i = 0 To atTemp.Length - 1
                ' Equal end dates are adjacent after the sort, so comparing with the last kept
                ' result is enough.
                If dEndSlopeBar <> atTemp(i).dEndDate Then
                    atResults(j) = atTemp(i)
                    dEndSlopeBar = atResults(j).dEndDate
                    j = j + 1
                End If
            Next i

            ' Redim preserve
            ReDim Preserve atResults(j - 1)
        End If

        Return atResults

    End Function

    ''' <summary>
    ''' nEndRec is always compared. A negative nStartRec, an nTerm of -1 or a Nothing code each
    ''' turn that field's test off. Returns True at the first record matching every active
    ''' field. A Nothing or empty array gives False.
    ''' </summary>
    Public Function CheckForTypeDataDuplicates(ByRef atPatternData() As CPatternBase.TypePatternData, _
            ByVal nStartRec As Integer, _
            ByVal nEndRec As Integer, _
            ByVal nTerm As enuTerm, _
            ByVal sPatternCode As String, _
            ByVal sSlopeCode As String, _
            ByVal sTimeCode As String) As Boolean
        Dim i As Integer
        Dim bMatch As Boolean
        If atPatternData Is Nothing Then
            Return False
        End If
        For i = 0 To UBound(atPatternData)
            bMatch = (atPatternData(i).nEndRec = nEndRec)
            If nStartRec >= 0 Then bMatch = bMatch And (atPatternData(i).nStartRec = nStartRec)
            If CInt(nTerm) <> -1 Then bMatch = bMatch And (atPatternData(i).nTerm = nTerm)
            If sPatternCode IsNot Nothing Then bMatch = bMatch And (atPatternData(i).sPatternCode = sPatternCode)
            If sSlopeCode IsNot Nothing Then bMatch = bMatch And (atPatternData(i).sSlopeCode = sSlopeCode)
            If sTimeCode IsNot Nothing Then bMatch = bMatch And (atPatternData(i).sTimeCode = sTimeCode)
            If bMatch Then
                ' Record alreay exists
                Return True
            End If
        Next i
        Return False
    End Function


    ''' <summary>
    ''' Tries each bar nX in nStartRec to nEndRec - 1, except the pivot, as the second point of
    ''' a line through the pivot. The second point is the body bottom for support or the body
    ''' top for resistance. Lines that any body crosses by more than one tick are rejected. Of
    ''' the rest, the line with the smallest total gap to the bodies is kept. Returns the slope
    ''' divided by the pivot price when the pivot is positive. Example: slope 0.5 per bar at a
    ''' pivot of 50 returns 0.01.
    ''' </summary>
    Public Function FitTrendline(ByVal afOpen() As Single, _
        ByVal afClose() As Single, _
        ByVal nStartRec As Integer, _
        ByVal nEndRec As Integer, _
        ByVal nXPivot As Integer, _
        ByVal fPivot As Single, _
        ByVal dTickSize As Double, _
        ByVal bSupport As Boolean, _
        ByRef fA As Single, _
        ByRef fB As Single, _
        ByRef fY0 As Single, _
        ByRef fYF As Single, _
        ByRef nXSecondPivot As Integer) As Single

        ' Finds the best fit trendline given that one pivot is fixed at
        ' the fulcrum of a lever and the other end of the lever is rotated
        ' counterclockwise until it reaches the second pivot_days.
        ' The pivot can be a peak, in which case bFinal=False, or a valley,
        ' in which case bFinal=True.  A valley means it is a support line.
        ' The lever being rotated is either the upper end of the support,
        ' or the lower end of the resistance.  Note that the name tick size
        ' is a misnomer; what the proper term should be is the minimum increment
        ' of the price scale so that we do not fit a line to a point where
        ' the price is within one tick size of a previous one.

        Dim fPrice1 As Single
        Dim fPrice2 As Single
        Dim fPrice As Single
        Dim nTempX As Integer
        Dim bBroken As Boolean
        Dim fTemp As Single
        Dim fBestScore As Single
        Dim bSuccess As Boolean
        Dim nX As Integer
        Dim nXLine As Integer
        Dim fSlope As Single
        Dim fIntercept As Single

        For nX = nStartRec To nEndRec - 1

            ' Skipping the pivot keeps the slope's divisor nonzero.
            If nX <> nXPivot Then
                nTempX = nX
                ' distance between second pivot and first pivot
                ' (note that this is the slope multiplied by (xf-x1))
                If bSupport Then
                    fPrice1 = System.Math.Min(afOpen(nX), afClose(nX))
                Else
                    fPrice1 = System.Math.Max(afOpen(nX), afClose(nX))
                End If
                ' Rise over run from the pivot. Example: pivot 50 at bar 10 and a body bottom
                ' of 53 at bar 16 give slope 0.5 and intercept 45.
                fSlope = (fPrice1 - fPivot) / (nTempX - nXPivot)


                ' y-intercept, i.e. the value of b in the equation y=mx+b
                fIntercept = fPrice1 - fSlope * nTempX

                ' Now start at the pivot and run this line in the opposite
                ' direction and see what it breaks.

                bBroken = False
                ' The score restarts for each candidate line.
                fTemp = 0

                ' Every bar except the candidate is tested, including the pivot. At the pivot
                ' the line equals fPivot, and the one-tick allowance keeps that from counting
                ' as a break.
                For nXLine = nStartRec To nEndRec - 1
                    If nXLine <> nTempX Then
                        ' Find a point on the line
                        fPrice = CSng(fSlope * nXLine + fIntercept)

                        If bSupport Then
                            ' subtract tick size from trendline so
                            ' that a pivot can be broken by at least 1 tick.
                            fPrice = fPrice - CSng(dTickSize)

                            ' "break" occurs when the open/close breaks the line
                            fPrice2 = CSng(System.Math.Min(afOpen(nXLine), afClose(nXLine)))
                            ' A support line breaks when, lowered by one tick, it still sits
                            ' above a body bottom. The first break ends this candidate's scan.
                            bBroken = fPrice > fPrice2
                            ' For a surviving line every term is zero or more, so the score is
                            ' the total distance from the lowered line up to the body bottoms.
                            fTemp = fTemp + (fPrice2 - fPrice)
                        Else
                            ' Add tick size from trendline so
                            ' that a pivot can be broken by at least 1 tick.
                            fPrice = fPrice + CSng(dTickSize)
                            fPrice2 = CSng(System.Math.Max(afOpen(nXLine), afClose(nXLine)))
                            bBroken = fPrice < fPrice2
                            fTemp = fTemp + (fPrice - fPrice2)
                        End If
                    End If


                    ' A break exits at once, so bBroken is False whenever the loop runs to the
                    ' end.
                    If bBroken Then Exit For

                Next nXLine

                ' Find the trendline that does not break and minimizes difference
                ' between candle stick body and the trendline.

                If Not bBroken Then
                    ' The first surviving line is taken unconditionally; later ones replace it
                    ' only when strictly tighter, so ties keep the earliest candidate. If no
                    ' line survives, fA, fB and nXSecondPivot keep the values passed in.
                    If Not bSuccess OrElse fTemp < fBestScore Then
                        fBestScore = fTemp
                        bSuccess = True
                        ' Save the data
                        fA = fSlope
                        fB = fIntercept
                        nXSecondPivot = nTempX
                    End If
                End If
            End If
        Next nX

        ' The line's values at both window ends. nEndRec itself was not scanned.
        fY0 = fA * nStartRec + fB
        fYF = fA * nEndRec + fB

        ' Gives the relative slope only for a positive pivot; otherwise it returns the raw
        ' slope.
        If fPivot > 0 Then
            Return fA / fPivot
        Else
            Return fA
        End If
    End Function


    ''' <summary>
    ''' Finds the lowest body bottom and highest body top among bars nStartRec to nEndRec - 1,
    ''' the same range FitTrendline scans. Shadows are ignored, and ties keep the earliest bar.
    ''' </summary>
    Public Sub FindSupportResistance(ByVal afOpen() As Single, _
        ByVal afClose() As Single, _
        ByVal nStartRec As Integer, _
        ByVal nEndRec As Integer, _
        ByRef nXSupport As Integer, _
        ByRef fSupport As Single, _
        ByRef nXResistance As Integer, _
        ByRef fResistance As Single)

        ' +------------+
        ' |            |
        ' |            |  this line:      |           supports the price (it acts like a floor)
        ' |            |                  |   from below while it acts like a ceiling
        ' |            |                  -   for a price moving from above to below.
        ' +------------+

        ' Support is found from the lowest point in the store which points you can not go below the lowest point
        ' std least square routine without restriction on the where the first point is allowed


        ' Find the local maxima/minima
        Dim nX As Integer

        fSupport = 0
        nXSupport = 0
        fResistance = 0
        nXResistance = 0

        fSupport = System.Math.Min(afOpen(nStartRec), afClose(nStartRec))
        nXSupport = nStartRec

        fResistance = System.Math.Max(afOpen(nStartRec), afClose(nStartRec))
        nXResistance = nStartRec


        For nX = nStartRec + 1 To nEndRec - 1
            If fSupport > System.Math.Min(afOpen(nX), afClose(nX)) Then
                fSupport = System.Math.Min(afOpen(nX), afClose(nX))
                nXSupport = nX
            End If
            If fResistance < System.Math.Max(afOpen(nX), afClose(nX)) Then
                fResistance = System.Math.Max(afOpen(nX), afClose(nX))
                nXResistance = nX
            End If
        Next nX

    End Sub

    ''' <summary>
    ''' Positions and widths are fractions of nLength = nEndRec - nStartRec. Example: in a
    ''' window from 20 to 40, a support pivot at 30 gives a position of 0.5.
    ''' </summary>
    Public Sub CalculateMeasurements(ByVal oDP As CNSDPBase, ByVal afClose() As Single, _
        ByVal afOpen() As Single, _
        ByVal nStartRec As Integer, _
        ByVal nEndRec As Integer, _
        ByVal nXSupport As Integer, _
        ByVal fSupport As Single, _
        ByVal nXResistance As Integer, _
        ByVal fResistance As Single, _
        ByRef nLength As Integer, _
        ByRef fSupportPosition As Single, _
        ByRef fResistancePosition As Single, _
        ByRef fLowerSlope As Single, _
        ByRef fHigherSlope As Single, _
        ByRef fStartHeight As Single, _
        ByRef fEndHeight As Single, _
        ByRef fSupportWidth As Single, _
        ByRef fResistanceWidth As Single)

        ' Compute all the measurements

        Dim nXSecondPivot As Integer
        Dim fLine1 As Single
        Dim fLine2 As Single
        Dim fY0 As Single
        Dim fYF As Single

        ' Get slopes
        nLength = nEndRec - nStartRec
        ' Integer "/" in VB is floating division, so an nLength of zero yields Infinity or NaN
        ' rather than an exception.
        fSupportPosition = CSng((nXSupport - nStartRec) / nLength)
        fResistancePosition = CSng((nXResistance - nStartRec) / nLength)
        ' The literal zeros are the starting slope and intercept.
        fLowerSlope = FitTrendline(afOpen, afClose, nStartRec, nEndRec, nXSupport, fSupport, oDP.TickSize, True, 0, 0, fY0, fYF, nXSecondPivot)
        ' Must be computed before the resistance fit, which reuses nXSecondPivot.
        fSupportWidth = CSng((System.Math.Abs(nXSupport - nXSecondPivot)) / nLength)
        ' fLine1 and fLine2 receive the resistance line's values at the start and end.
        fHigherSlope = FitTrendline(afOpen, afClose, nStartRec, nEndRec, nXResistance, fResistance, oDP.TickSize, False, 0, 0, fLine1, fLine2, nXSecondPivot)
        fResistanceWidth = CSng(System.Math.Abs(nXResistance - nXSecondPivot) / nLength)
        ' See if this is one of the triangle types (ascending, descending, unequal, etc.)
        fStartHeight = CSng(System.Math.Abs((fLine1 - fY0) / oDP.ATR(nStartRec)))
        ' The heights are the gap between the resistance and support lines at the start and at
        ' the end, in units of ATR at those bars. Example: resistance 55, support 50 and ATR
        ' 2.5 give 2.
        fEndHeight = CSng(System.Math.Abs((fLine2 - fYF) / oDP.ATR(nEndRec)))
    End Sub

    ''' <summary>
    ''' Shifts by 0.05, scales by 10 ^ nMagnitude, clamps to 0 through 10 ^ nMagnitude - 1 and
    ''' rounds with CInt. Examples with magnitude 1: 0.73 gives 6.8, which rounds to 7; 1.0
    ''' gives 9.5, clamped to 9; anything under 0.05 gives 0. With magnitude 2, 0.73 gives 68.
    ''' </summary>
    Public Function DiscretizeLength(ByVal fPosition As Single, ByVal nMagnitude As Integer) As Integer
        Return CInt(Math.Max(Math.Min((fPosition - 0.05) * CDbl(10 ^ nMagnitude), _
                CDbl(10 ^ nMagnitude) - 1), 0))
    End Function


    ''' <summary>
    ''' Solves ax + by + cz = j, dx + ey + fz = k and gx + hy + iz = l by Cramer's rule, each
    ''' unknown a ratio of 3 by 3 determinants. Returns False, leaving the outputs unchanged,
    ''' only when the determinant is exactly zero. Example: a = 2, e = 3, i = 4, the other
    ''' coefficients 0, and j = 4, k = 9, l = 8 give x = 2, y = 3, z = 2.
    ''' </summary>
    Public Function Cramer(ByVal fA As Double, ByVal fB As Double, ByVal fC As Double, _
       ByVal fD As Double, ByVal fE As Double, ByVal fF As Double, _
       ByVal fG As Double, ByVal fH As Double, ByVal fI As Double, _
       ByVal fJ As Double, ByVal fK As Double, ByVal fL As Double, _
       ByRef fX As Single, ByRef fY As Single, ByRef fZ As Single) As Boolean

        ' 3 x 4 eqns in 3 unknowns.  Solve for the first three. Worked in Double: with bar numbers
        ' in the hundreds as x, the squared terms leave Single too few digits.

        Dim fDelta As Double
        ' The determinant of rows (a b c), (d e f) and (g h i).
        fDelta = fA * fE * fI + fB * fF * fG + fC * fD * fH - fC * fE * fG - fA * fF * fH - fB * fD * fI

        If fDelta = 0 Then
            Return False
        End If

        ' Here the x column is replaced by (j k l); the next two lines replace the y and z
        ' columns.
        fX = (fJ * fE * fI + fF * fB * fL + fK * fH * fC - fC * fE * fL - fF * fH * fJ - fB * fK * fI) / fDelta

        fY = (fA * fK * fI + fF * fG * fJ + fD * fL * fC - fC * fG * fK - fF * fA * fL - fD * fJ * fI) / fDelta

        fZ = (fA * fE * fL + fD * fH * fJ + fB * fK * fG - fE * fG * fJ - fH * fA * fK - fD * fB * fL) / fDelta

        Return True
    End Function

    ''' <summary>
    ''' Orders results for EliminateMultiplePatterns by end date, then start date, then key.
    ''' Earlier start dates sort first, so longer patterns come first. String.Compare here is
    ''' culture-sensitive.
    ''' </summary>
    Public Class clsCompareTypePatternResult
        Implements System.Collections.IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            ' x < y  ->  <0, x == y -> 0, x > y -> >0

            Dim v1 As CPatternBase.TypePatternResult
            Dim v2 As CPatternBase.TypePatternResult

            ' Anything else, including Nothing, throws ArgumentException, so a sorted array
            ' must hold only pattern results.
            If TypeOf (x) Is CPatternBase.TypePatternResult Then
                v1 = CType(x, CPatternBase.TypePatternResult)
            Else
                Throw New ArgumentException("object is not a TypePatternResult")
            End If
            If TypeOf (y) Is CPatternBase.TypePatternResult Then
                v2 = CType(y, CPatternBase.TypePatternResult)
            Else
                Throw New ArgumentException("object is not a TypePatternResult")
            End If

            ' compare the end dates
            Compare = System.DateTime.Compare(v1.dEndDate, v2.dEndDate)

            ' if they are the same then compare by start dates
            If Compare = 0 Then
                Compare = System.DateTime.Compare(v1.dStartDate, v2.dStartDate)
            End If

            ' if they are the same then compare by pattern index
            If Compare = 0 Then
                ' compare the pattern key strings
                Compare = String.Compare(v1.sPatternKey, v2.sPatternKey)
            End If

        End Function

    End Class
End Module
