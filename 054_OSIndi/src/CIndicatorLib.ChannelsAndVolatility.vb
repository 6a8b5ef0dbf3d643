Option Strict Off
Option Explicit On

Imports EldeLin.CAlert
Imports EldeLin.CStrategy
Imports EldeLin.CWorksheet
Imports EldeLin.CChart
Imports EldeLin.CHistDataUpdate
Imports EldeLin.modOTError
Imports System.Collections.Generic


Partial Public Class CIndicatorLib
    Inherits EldeLin.CIndicatorLibBase



    ''''''''''''
    ' INDICATORS

    Public Overrides Function indBalanceOfPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBOP() As Single) As Boolean
    ' calculated the balance of power
    '
    ' lStartRec    I    index of first element to use from input arrays (afOpen(), afHigh()...)
    ' lNumRec      I    number of elements to use from input arrays 
    ' afOpen()     I    array containing open prices
    ' afHigh()     I    array containing high prices
    ' afLow()      I    array containing low prices
    ' afClose()    I    array containing closing prices
    ' lPeriods	    I    number of periods
    ' afBOP()      O    result
    '
    ' returns: True - Ok
    '          False - Failure (error occured)

        Dim bRetVal As Boolean
        ' Per bar the value is (close - open) / (high - low), which is then smoothed by a simple
        ' moving average over lPeriods.
        Dim afHighLow() As Single
        Dim lRec As Integer
        Dim lEndRec As Integer
        Dim sDetails As String

        bRetVal = False
        sDetails = String.Empty

        Try
            ' verify that number of records is positive and period > 0
            If lNumRec <= 0 Then
                GoTo Function_Exit
            End If
            ' The period limit is the last index used, so lStartRec 0 with lNumRec 10 allows at
            ' most 9.
            If lPeriods > lStartRec + lNumRec - 1 Or lPeriods <= 0 Then
                ' periods not strictly positive, or greater than number of values
                GoTo Function_Exit
            End If

            lEndRec = lStartRec + lNumRec - 1

            If lEndRec < 0 Then
                GoTo Function_Exit
            End If
            ' Reallocated before the bounds check, so the caller gets a fresh zero-filled array
            ' even when the input arrays are too short.
            ReDim afBOP(lEndRec)

            If lEndRec > UBound(afOpen) Or lEndRec > UBound(afClose) Or _
               lEndRec > UBound(afHigh) Or lEndRec > UBound(afLow) Then
                GoTo Function_Exit
            End If

            ' calculate High minus Low
            ReDim afHighLow(lEndRec)
            For lRec = lStartRec To lEndRec
                ' A bar with no range gives 0 instead of a Single division by zero, which would
                ' yield Infinity or NaN rather than an exception. Open 10, close 11, high 12 and
                ' low 9 give 1/3; when open and close lie inside the bar, the ratio stays within
                ' -1 to 1.
                If afHigh(lRec) - afLow(lRec) = 0 Then
                    afHighLow(lRec) = 0
                Else
                    afHighLow(lRec) = (afClose(lRec) - afOpen(lRec)) / (afHigh(lRec) - afLow(lRec))
                End If
            Next lRec

            bRetVal = indSimpleMovAvg(lStartRec, lNumRec, afHighLow, lPeriods, afBOP)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            ' Reached only when FilterNativeException returns True for the exception, which also
            ' fills sDetails; otherwise the exception passes up to the caller. After logging,
            ' execution falls through to Function_Exit and the method returns whatever bRetVal
            ' held, which is False unless a step had already succeeded. Every method in this class
            ' uses the same handler.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetails, False)
        End Try

Function_Exit:

        indBalanceOfPower = bRetVal

    End Function

    Public Overrides Function indChaikinVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByRef afChaikinVolatility() As Single) As Boolean
    ' Chaikin Volatility implementation
    '
    ' Uses: indExpMovAvg()
    '
    ' lStartRec         I    index of first element to use from input arrays (afHigh(), afLow()...)
    ' lNumRec           I    number of elements to use from input arrays 
    ' afHigh()          I    array containing high prices
    ' afLow()           I    array containing low prices
    ' lPeriods          I    number of periods of the EMA
    ' afChaikinVolatil- 0    output array for the Chaikin Volatility (%) (must be dimensioned at least 0 To lEndRec when calling the function)
    '      ity()            lEndRec = lStartRec + lNumRec - 1
    '
    ' Returns: True if success, false otherwise

    Dim bRetVal As Boolean
    Dim afDiff() As Single
    Dim afEMADiff() As Single
    Dim lRec As Integer
    Dim lEndRec As Integer
    Dim sDetails As String

        bRetVal = False
        sDetails = String.Empty

        Try
            ' verify that number of records is positive
            If lNumRec <= 0 Then
                GoTo Function_Exit
            End If

            lEndRec = lStartRec + lNumRec - 1

            If lEndRec < 0 Then
                GoTo Function_Exit
            End If
            ' The output is reallocated zero-filled before the bounds and period checks, so on
            ' those failures the caller gets zeros rather than its old values.
            ReDim afChaikinVolatility(lEndRec)

            If lEndRec > UBound(afHigh) Or lEndRec > UBound(afLow) Then
                GoTo Function_Exit
            End If

            ' The period limit is the last index used (lEndRec), not the record count, so
            ' lStartRec 0 with lNumRec 10 allows at most 9 periods.
            If lPeriods <= 0 Or lPeriods > lEndRec Then
                ' periods not strictly positive, or greater than number of values
                GoTo Function_Exit
            End If

            ' calculate High minus Low
            ReDim afDiff(lEndRec)
            For lRec = lStartRec To lEndRec
                afDiff(lRec) = afHigh(lRec) - afLow(lRec)
            Next lRec

            ' calculate the EMA of the difference between high and low
            ReDim afEMADiff(lEndRec)
            bRetVal = indExpMovAvg(lStartRec, lNumRec, afDiff, lPeriods, afEMADiff)
            ' If the EMA fails, bRetVal stays False and the output is returned all zeros.
            If bRetVal Then
                ' calculate chaikin volatility
                For lRec = lStartRec To lEndRec
                    afChaikinVolatility(lRec) = 0
                    ' Percentage change of the smoothed range against its value lPeriods records
                    ' earlier; the index test keeps lRec - lPeriods non-negative. An EMA of 2.0
                    ' now against 1.6 then gives 25. Records before lPeriods, and records whose
                    ' earlier EMA is 0, stay 0.
                    If lRec >= lPeriods Then
                        If afEMADiff(lRec - lPeriods) <> 0 Then
                            afChaikinVolatility(lRec) = (((afEMADiff(lRec) - afEMADiff(lRec - lPeriods)) / afEMADiff(lRec - lPeriods)) * 100)
                        End If
                    End If
                Next lRec
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetails, False)
        End Try

Function_Exit:

        indChaikinVolatility = bRetVal

    End Function

    Public Overrides Function indDetrendedPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afDPO() As Single) As Boolean
    ' Detrended Price Oscillator implementation
    '
    ' lStartRec    I   index of first element to use from input arrays (afVOpen(), afClose()...)
    ' lNumRec      I   number of elements to use from input arrays 
    ' afClose()    I   array containing closing prices
    ' lPeriods     I   number of periods
    ' afDPO()      O   output array (must be dimensioned at least 0 To lEndRec when calling the function)
    '                  lEndRec = lStartRec + lNumRec - 1
    '
    ' returns: True - Ok
    '          False - invalid parameter(s)
        
    Dim bRetVal As Boolean
    Dim afSimpleMovAvg() As Single
    Dim lDisplace As Integer
    Dim lRec As Integer
    Dim sDetails As String

        bRetVal = False
        sDetails = String.Empty

        Try
            ' verify that number of records is positive and period > 0
            If lNumRec <= 0 Then
                GoTo Function_Exit
            End If
            If lPeriods <= 0 Then
                GoTo Function_Exit
            End If
            If lPeriods > lStartRec + lNumRec - 1 Then
                ' more periods requested than data present in input arrays
                GoTo Function_Exit
            End If

            If lStartRec + lNumRec - 1 < 0 Then
                GoTo Function_Exit
            End If
            If lStartRec + lNumRec - 1 > UBound(afClose) Then
                GoTo Function_Exit
            End If

            ReDim afSimpleMovAvg(lStartRec + lNumRec - 1)
            ' The checks above run before these ReDims, so an early failure leaves afDPO exactly
            ' as the caller passed it. A failure of the moving average returns it zero-filled.
            ReDim afDPO(lStartRec + lNumRec - 1)

            ' Displacement is half the period plus one. lPeriods / 2 is a floating division and
            ' Int rounds down, so 20 and 21 both give 11.
            lDisplace = Int(lPeriods / 2) + 1

            bRetVal = indSimpleMovAvg(lStartRec, lNumRec, afClose, lPeriods, afSimpleMovAvg)
            If bRetVal Then
                For lRec = lStartRec To lStartRec + lNumRec - 1
                    ' The first record compared is the one where the displaced index lRec -
                    ' lDisplace reaches lPeriods - 1. With lPeriods 20, record 30 is the first
                    ' nonzero output and uses the average at record 19; earlier records get 0.
                    If lRec >= lPeriods + lDisplace - 1 Then
                        afDPO(lRec) = afClose(lRec) - afSimpleMovAvg(lRec - lDisplace)
                    Else
                        afDPO(lRec) = 0
                    End If
                Next lRec

                bRetVal = True
            End If

            ReDim Preserve afDPO(lStartRec + lNumRec - 1)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetails, False)
        End Try

Function_Exit:

        indDetrendedPriceOscillator = bRetVal

    End Function
    Public Overrides Function indDonchianChannelDirection( _
    ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
    ByRef afClose() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, _
    ByVal nPeriods As Integer, _
    ByVal nOffset As Integer, _
    ByRef afDirection() As Single _
    ) As Boolean

        '''''''''''
        ' PURPOSE:
        ' Calculation of the Donchian channels direction (UP, DOWN, FLAT)
        ' 
        ' INPUTS:
        ' nStartRec   - The index of the first element in the arrays to calculate.
        '               It must be greater than or equal to 0.
        '
        ' nNumRec     - Number of elements to calculate.
        '               It must be greater than or equal to 0.
        '
        ' afClose     - Array containing close values for each index
        ' afHigh      - Array containing high values for each index
        ' afLow       - Array containing low values for each index
        '
        ' nPeriods    - Period for calculation of Donchian channels
        '
        ' nOffset     - Offset for calculation of Donchian channels
        '
        ' OUTPUTS:
        ' afDirection - Array where the UP/DOWN/FLAT values will be stored
        '              (1 = UP, -1 = DOWN, 0 = FLAT)
        '
        ' RETURNS:
        ' True - Calculation successful
        ' False - Calculation failed
        '''''''''''

        Dim bRetVal As Boolean
        Dim sDetails As String
        Dim afUpperBand() As Single
        Dim afLowerBand() As Single
        Dim i As Integer
        Dim fTempDirection As Single

        bRetVal = False
        sDetails = String.Empty

        Try
            If nNumRec <= 0 Then
                bRetVal = False
                GoTo Function_Exit
            End If

            If nPeriods < 1 Then
                bRetVal = False
                GoTo Function_Exit
            End If

            If nOffset < 0 Then
                bRetVal = False
                GoTo Function_Exit
            End If

            ' afDirection is rebuilt zero-based with nNumRec elements, so its earlier contents are
            ' discarded even if the band calculation then fails.
            ReDim afDirection(0 To nNumRec - 1)

            ' The band arrays are passed unallocated; indHighestHigh sizes the upper band itself
            ' with ReDim Preserve.
            bRetVal = indDonchianChannels( _
                nStartRec, nNumRec, _
                afHigh, afLow, _
                nPeriods, nOffset, _
                afUpperBand, afLowerBand _
            )

            If Not bRetVal Then
                ' Error in calculation of helper indicators
                bRetVal = False
                GoTo Function_Exit
            End If

            ' fTempDirection is declared outside the loop, starts at 0 and is set only when a band
            ' is touched. A bar that touches neither band therefore repeats the previous bar's
            ' direction, including a direction that was filtered to 0. When a bar touches both
            ' bands, the upper band wins.
            For i = nStartRec To nStartRec + nNumRec - 1
                'Determination of the direction for current period
                If afHigh(i) = afUpperBand(i) Then
                    fTempDirection = 1
                ElseIf afLow(i) = afLowerBand(i) Then
                    fTempDirection = -1
                End If

                ' A signal is cancelled to 0 when the close lies on the opposite side of the
                ' channel midpoint. With bands 110 and 90 the midpoint is 100, so a new high
                ' closing at 98 gives 0 and a new low closing at 103 gives 0. A close exactly on
                ' the midpoint keeps the signal.
                If fTempDirection = 1 And afClose(i) < ((afLowerBand(i) + afUpperBand(i)) / 2) Then
                    fTempDirection = 0
                ElseIf fTempDirection = -1 And afClose(i) > ((afLowerBand(i) + afUpperBand(i)) / 2) Then
                    fTempDirection = 0
                End If

                'Loading the array with filtered values of fTempDirection
                afDirection(i - nStartRec) = fTempDirection
            Next

            bRetVal = True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetails, False)
        End Try

Function_Exit:

        indDonchianChannelDirection = bRetVal

    End Function

    Public Overrides Function indDonchianChannels( _
    ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
    ByRef afHigh() As Single, ByRef afLow() As Single, _
    ByVal nPeriods As Integer, _
    ByVal nOffset As Integer, _
    ByRef afHighResult() As Single, ByRef afLowResult() As Single _
    ) As Boolean
        '''''''''''
        ' PURPOSE:
        ' Calculation of the Donchian channels
        '
        ' INPUTS:
        ' nStartRec      - The index of the first element in the arrays to calculate.
        '                  It must be greater than or equal to 0.
        '
        ' nNumRec        - Number of elements to calculate.
        '                  It must be greater than or equal to 0.
        '
        ' afHigh         - Array containing high values for each index
        ' afLow          - Array containing low values for each index
        '
        ' nPeriods       - Period for calculation of Donchian channels
        '
        ' nOffset        - Offset for calculation of Donchian channels
        '
        ' OUTPUTS:
        ' afHighResult   - Array where the calculated upper band values will be stored
        ' afLowResult    - Array where the calculated lower band values will be stored
        '
        ' RETURNS:
        ' True - Calculation successful
        ' False - Calculation failed
        '''''''''''

        Dim bRetVal As Boolean
        Dim sDetails As String
        Dim i As Integer

        bRetVal = False
        sDetails = String.Empty

        Try
            If nNumRec <= 0 Then
                bRetVal = False
                GoTo Function_Exit
            End If

            If nPeriods < 1 Then
                bRetVal = False
                GoTo Function_Exit
            End If

            If nOffset < 0 Then
                bRetVal = False
                GoTo Function_Exit
            End If

            'Calculation of the highest high
            bRetVal = indHighestHigh(nStartRec, nNumRec, afHigh, nPeriods, afHighResult)

            If Not bRetVal Then
                'Failure in calculation of highest high
                bRetVal = False
                GoTo Function_Exit
            End If

            'Calculation of the lowest low
            bRetVal = indLowestLow(nStartRec, nNumRec, afLow, nPeriods, afLowResult)

            If Not bRetVal Then
                'Failure in calculation of lowest low
                GoTo Function_Exit
            End If

            'Calculation of the offset
            If nOffset > 0 Then
                ' Shifts both bands nOffset records later. The loop runs from the last index
                ' downward so that each source i - nOffset is read before it is overwritten; an
                ' upward loop would copy values that were already shifted. With nOffset 2, index
                ' 10 receives the value of index 8. When nOffset is at least nNumRec, this loop
                ' runs zero times and the fill below covers every record.
                For i = nStartRec + nNumRec - 1 To nStartRec + nOffset Step -1
                    afHighResult(i) = afHighResult(i - nOffset)
                    afLowResult(i) = afLowResult(i - nOffset)
                Next

                'The elements in the result arrays that lie on the interval [nStartRec, min(nStartRec + nOffset - 1, nStartRec + nNumRec - 1)] are undefined. Thus, they will be filled with a value that can't be a result of the calculation.
                For i = nStartRec To System.Math.Min(nStartRec + nOffset - 1, nStartRec + nNumRec - 1)
                    afHighResult(i) = FLT_FLOOR
                    afLowResult(i) = FLT_FLOOR
                Next
            End If

            bRetVal = True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetails, False)
        End Try

Function_Exit:

        indDonchianChannels = bRetVal

    End Function

    Public Overrides Function indFibonacciRetracements( _
        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
        ByRef afHigh() As Single, ByRef afLow() As Single, _
        ByRef anPeaks() As Integer, ByRef anValleys() As Integer, _
        ByRef afUpperlevel() As Single, ByRef afLowerLevel() As Single, _
        ByRef afThreeEights() As Single, ByRef afFourEights() As Single, _
        ByRef afFiveEights() As Single _
        ) As Boolean
        '''''''''''
        ' PURPOSE:
        ' Calculation of the Fibonacci retracement levels (upper level, 3/8, 4/8 and 5/8, lower level).
        '
        ' INPUTS:
        ' lStartRec     - The index of the first element in the arrays to calculate
        '                 It must be less than or equal with lNumRec - 1 and greater than or equal with 0
        ' lNumRec       - Number of elements to calculate
        '                 It must be greater than 0
        ' afHigh        - Array containing high values for each index
        ' afLow         - Array containing low values for each index
        ' anPeaks       - Array containing indexes of peaks (calculated by indPivotPoints())
        ' anValleys     - Array containing indexes of valleys (calculated by indPivotPoints())
        '
        ' OUTPUTS:
        ' afUpperlevel  - Array where the calculated upper level values will be stored
        '                 Dimensions must be at least (lStartRec + lNumRec - 1) + 1
        ' afLowerLevel  - Array where the calculated lower level values will be stored
        '                 Dimensions must be at least (lStartRec + lNumRec - 1) + 1
        ' afThreeEights - Array where the calculated 3/8 values will be stored
        '                 Dimensions must be at least (lStartRec + lNumRec - 1) + 1
        ' afFourEights  - Array where the calculated 4/8 values will be stored
        '                 Dimensions must be at least (lStartRec + lNumRec - 1) + 1
        ' afFiveEights  - Array where the calculated 5/8 values will be stored
        '                 Dimensions must be at least (lStartRec + lNumRec - 1) + 1
        '
        ' RETURNS:
        ' True - Calculation successful
        ' False - Calculation failed
        '''''''''''

        Dim bRetVal As Boolean
        Dim sDetails As String
        Dim i As Integer
        Dim dBaseLevel As Single

        bRetVal = False
        sDetails = String.Empty

        Try
            If lNumRec <= 0 Then
                'Invalid input - number of records must be greater than 0
                GoTo Function_Exit
            End If

            If lStartRec + lNumRec - 1 < 0 Then
                'Invalid input - last index must be greater or equal than 0
                GoTo Function_Exit
            End If

            ReDim afUpperlevel(lStartRec + lNumRec - 1)
            ReDim afLowerLevel(lStartRec + lNumRec - 1)
            ReDim afThreeEights(lStartRec + lNumRec - 1)
            ReDim afFourEights(lStartRec + lNumRec - 1)
            ReDim afFiveEights(lStartRec + lNumRec - 1)

            'Calculation of upper and lower level
            bRetVal = GetLevels(afHigh, afLow, anPeaks, anValleys, afUpperlevel, afLowerLevel)

            If Not bRetVal Then
                'Failure in calculation of levels
                GoTo Function_Exit
            End If

            For i = lStartRec To lStartRec + lNumRec - 1
                'Calculation for 3/8, 4/8 and 5/8
                dBaseLevel = afUpperlevel(i) - afLowerLevel(i)
                ' Levels lie at 3/8, 1/2 and 5/8 of the distance above the lower level, so an
                ' upper level of 120 and a lower level of 100 give 107.5, 110 and 112.5.
                afThreeEights(i) = afLowerLevel(i) + 0.375 * dBaseLevel
                afFourEights(i) = afLowerLevel(i) + 0.5 * dBaseLevel
                afFiveEights(i) = afLowerLevel(i) + 0.625 * dBaseLevel
            Next

            bRetVal = True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetails, False)
        End Try

Function_Exit:

        indFibonacciRetracements = bRetVal
    End Function

    Public Overrides Function indForceIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByRef afClose() As Single, ByRef afVolume() As Single, _
                                ByRef afForceIndex() As Single) As Boolean
    ' indForceIndex calculates Force Index
    '
    ' lStartRec     I   index of first element to use from input arrays (afClose...)
    ' lNumRec       I   number of elements to use from input arrays
    ' afClose       I   array containing closing prices
    ' afVolume      I   array containing volume
    ' afForceIndex  O   output array
    '
    '
    ' returns: True - Ok
    '          False - invalid parameter(s)      
    Dim bRetVal As Boolean
    Dim lEndRec As Integer
    Dim lRec As Integer
    Dim sDetails As String
    Dim lLowerLimit As Integer

        bRetVal = False
        sDetails = String.Empty

        Try
            ' verify that number of records is positive 
            If lNumRec <= 0 Then
                GoTo Function_Exit
            End If

            lEndRec = lStartRec + lNumRec - 1
            If lEndRec < 0 Then
                GoTo Function_Exit
            End If

            If (lEndRec > UBound(afClose)) Or (lEndRec > UBound(afVolume)) Then
                GoTo Function_Exit
            End If

            ReDim afForceIndex(lStartRec + lNumRec - 1)

            ' adjust the lower limit of the output array
            If lStartRec < 1 Then
                ' Record 0 has no previous close, so the calculation never starts below 1 and
                ' afForceIndex(0) stays 0 from the ReDim. A negative lStartRec is accepted as long
                ' as lEndRec is not negative.
                lLowerLimit = 1
            Else 'lStartRec >= 1 Then
                lLowerLimit = lStartRec
            End If

            For lRec = lLowerLimit To lEndRec
                ' check whether price is institutionaly available for this date
                If afClose(lRec) = FLT_FLOOR Then
                    afForceIndex(lRec) = 0
                Else
                    ' Price change times volume: a close of 50.5 after 50 with volume 1000 gives
                    ' 500.
                    afForceIndex(lRec) = (afClose(lRec) - afClose(lRec - 1)) * afVolume(lRec)
                End If
            Next lRec

            bRetVal = True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetails, False)
        End Try
Function_Exit:
        indForceIndex = bRetVal

    End Function
    
    Public Overrides Function indHighestHigh(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByVal nPeriods As Integer, ByRef afHighestHigh() As Single) As Boolean
    ' indHighestHigh determines the highest price (high) over a given number of periods.
    '
    ' nStartRec I   Start record 
    ' nNumRec   I   Number of records
    ' afHigh    I   high price data
    ' nPeriods  I   period (number of periods)
    ' afHighestHigh() - O   result - highest high
    ' returns: True - Ok
    '          False - Failure (error occured)

    Dim bRetVal As Boolean
    Dim sDetails As String
    Dim nCount As Integer
    Dim i As Integer
    Dim j As Integer
    Dim fHighestHigh As Single

        bRetVal = False
        sDetails = String.Empty

        Try
            ' limit periods?
            nCount = System.Math.Min(nPeriods, nNumRec)

            If (nNumRec <= 0) Or (nPeriods < 1) Or (nStartRec < 0) Then
                ' invalid parameters
                GoTo Function_Exit
            End If

            'if result arrays are not big enough, resize them
            ReDim Preserve afHighestHigh(0 To nStartRec + nNumRec - 1)

            ' The ReDim Preserve above sizes the output to exactly nStartRec + nNumRec elements,
            ' shrinking a longer array, while entries below nStartRec keep the caller's values.
            ' The running maximum is seeded with the first record.
            fHighestHigh = afHigh(nStartRec)

            ' During warm-up, the first nCount outputs are the running maximum from nStartRec, so
            ' they cover fewer than nPeriods records. nCount is nPeriods capped at nNumRec; when
            ' nPeriods exceeds nNumRec, the sliding loop below runs zero times.
            For i = nStartRec To nStartRec + nCount - 1
                If afHigh(i) > fHighestHigh Then
                    fHighestHigh = afHigh(i)
                End If
                afHighestHigh(i) = fHighestHigh
            Next

            ' Sliding window of nPeriods records ending at i. The element leaving the window is
            ' afHigh(i - nPeriods). Only when it equals the current maximum is the rest of the
            ' window (i - nPeriods + 1 to i - 1) rescanned; otherwise the old maximum still holds.
            ' The new element is compared after that. Reads never go below nStartRec, because i
            ' starts at nStartRec + nPeriods. Example with nPeriods 3 and highs 5, 9, 4, 3, 2: at
            ' the fourth record 5 leaves and 9 stays the maximum. At the fifth record 9 leaves,
            ' the rescan of 4 and 3 gives 4, and 2 does not exceed it.
            For i = nStartRec + nPeriods To nStartRec + nNumRec - 1
                If afHigh(i - nPeriods) = fHighestHigh Then
                    fHighestHigh = afHigh(i - nPeriods + 1)
                    For j = i - nPeriods + 2 To i - 1
                        If afHigh(j) > fHighestHigh Then
                            fHighestHigh = afHigh(j)
                        End If
                    Next j
                End If
                If afHigh(i) > fHighestHigh Then
                    fHighestHigh = afHigh(i)
                End If
                afHighestHigh(i) = fHighestHigh
            Next

            bRetVal = True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetails, False)
        End Try

Function_Exit:
        indHighestHigh = bRetVal

    End Function

    Public Overrides Function indHistoricalVolatility(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef afClose() As Single, ByRef afHistoricalVolatility() As Single) As Boolean
    ' indHistoricalVolatility calculates the 10-day historical volatility
    ' 
    ' nStartRec                     I  index of first element to use from input array (afClose)
    ' nEndRec                       I  index of last element to use from input array (afClose)
    ' afClose                       I  array containing closing prices
    ' afHistoricalVolatility        O  output array
    '
    '      Returns: true in case of success
    '               false otherwise (error code will be set)

    Dim bRetVal As Boolean
    Dim afPriceROC() As Single
    Dim fSqrt250 As Single
    Dim lRec As Integer
    Dim lCalcStart As Integer
    Dim sDetails As String

        bRetVal = False
        sDetails = String.Empty

        Try
            ' verify that range is positive
            If nEndRec < nStartRec Then
                GoTo Function_Exit
            End If

            ' The output is zero-based up to nEndRec. Only nEndRec < nStartRec is rejected here.
            ReDim afHistoricalVolatility(nEndRec)

            ' HV = square root of 260 * (standard deviation of (today's closing price/yesterday's today's closing price))

            ReDim afPriceROC(nEndRec)
            ' calculate price in rate of change format for the whole date range
            bRetVal = indPriceRateOfChange(0, nEndRec + 1, afClose, 1, afPriceROC)
            If Not bRetVal Then GoTo Function_Exit

            ' convert ROC to proper form (i.e. 12.27% => 0.1227)
            For lRec = 0 To nEndRec
                ' The rate of change is computed and scaled from record 0, not from nStartRec,
                ' because the deviation window below reaches back up to 10 records before
                ' nStartRec. nStartRec 25 gives lCalcStart 15; nStartRec 4 gives 0.
                afPriceROC(lRec) = afPriceROC(lRec) / 100
            Next lRec

            ' calculate the range for which the std. dev. is to be calculated
            lCalcStart = System.Math.Max(nStartRec - 10, 0)
            ' standard deviation of (today's closing price/yesterday's today's closing price)
            bRetVal = indStdDev(lCalcStart, nEndRec - lCalcStart + 1, afPriceROC, 10, afHistoricalVolatility)
            If Not bRetVal Then GoTo Function_Exit

            ' multiply by square root of 260 (approximate number of working days in a year)
            fSqrt250 = System.Math.Sqrt(260)
            ' Only nStartRec to nEndRec are scaled, so anything indStdDev left in entries below
            ' nStartRec stays unscaled. fSqrt250 holds the square root of 260, about 16.12, so a
            ' daily deviation of 0.0124 becomes about 0.20.
            For lRec = nStartRec To nEndRec
                afHistoricalVolatility(lRec) = afHistoricalVolatility(lRec) * fSqrt250
            Next lRec

            bRetVal = True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetails, False)
        End Try

Function_Exit:

        indHistoricalVolatility = bRetVal

    End Function

    Public Overrides Function indGapCounter(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriod As Integer, ByVal fValue As Single, ByVal enuUnits As EldeLin.enuPriceUnit, ByVal nATRPeriod As Integer, ByVal bCountGapUp As Boolean, ByVal bCountGapDown As Boolean, ByRef afCount() As Single) As Boolean
        '**********************************************************************
        'This function counts the number of gaps in a given range
        '
        'Input parameters:
        '   nStartRec  - The index of the first element in the array
        '                to calculate
        '              - It must be greater than or equal to 0
        '   nNumRec    - Number of elements to calculate
        '              - It must be greater than or equal to 0
        '   afOpen     - Array containing open values for each index
        '   afHigh     - Array containing high values for each index
        '   afLow      - Array containing low values for each index
        '   afClose    - Array containing close values for each index
        '   nPeriod    - Number of periods under which a gap is sure to close
        '   fValue     - Percentage of ATR value, pips count or points count
        '   enuUnits   - Unit of price change
        '              - It must be enuAbsolute, enuPercentage or enuPoints
        '   nATRPeriod - Number of periods for calculation of ATR
        '              - It must be greater than 0
        '   bCountGapUp   - Flag that indicates whether gap ups are counted
        '   bCountGapDown - Flag that indicates whether gap downs are counted
        '
        'Output parameters:
        '   afCount    - Array where the counted gaps will be stored
        '                (element with index nStartRec + nPeriod will store
        '                 the number of gaps for the first nPeriod records)
        '
        'Returns: True - Processing success
        '         False - Processing failure
        '**********************************************************************
        Dim bRetVal As Boolean
        Dim sDetails As String
        Dim afATR() As Single
        Dim i As Integer
        Dim lCountN As Integer
        Dim abGap() As Boolean
        Dim nLowerBound As Integer
        Dim fGap As Single

        bRetVal = False
        sDetails = String.Empty

        Try
            'Check for valid parameter values
            If nNumRec > 0 Then
                If nStartRec >= 0 Then
                    If fValue >= 0 Then
                        ' Any enuUnits value numerically between enuPoints and enuAbsolute passes
                        ' this test. A value that matches no Case below leaves every abGap flag
                        ' False, so all counts are 0. Any failed check in this nested chain leaves
                        ' bRetVal False and afCount untouched.
                        If enuUnits >= EldeLin.enuPriceUnit.enuPriceUnitATR And _
                            enuUnits <= EldeLin.enuPriceUnit.enuPriceUnitPoints Then
                            If nPeriod >= 1 And nATRPeriod >= 1 Then

                                'Make sure that the afCount array is large enough
                                ReDim Preserve afCount(0 To nStartRec + nNumRec - 1)
                                ' afCount was resized with Preserve, so entries before the first
                                ' written index (nLowerBound + nPeriod) keep the caller's values.
                                ' abGap starts all False and afATR starts all 0.
                                ReDim abGap(0 To nStartRec + nNumRec - 1)
                                ReDim afATR(0 To nStartRec + nNumRec - 1)

                                'Calculation of the lower boundary index
                                nLowerBound = nStartRec - nPeriod

                                ' The scan starts nPeriod records before nStartRec so that the
                                ' first counts already include earlier gaps. It is clamped to 1
                                ' because each gap test reads the previous bar at i - 1. nStartRec
                                ' 50 with nPeriod 10 gives 40; nStartRec 5 with nPeriod 10 gives
                                ' 1.
                                If nLowerBound <= 1 Then
                                    nLowerBound = 1
                                End If

                                'Loop that calculates the gap ups and downs for
                                'the given units
                                Select Case enuUnits
                                    Case EldeLin.enuPriceUnit.enuPriceUnitATR
                                        'Calculation of the Average True Range
                                        If indWildersVolatility(nStartRec, nNumRec, _
                                             afHigh, afLow, afClose, nATRPeriod, afATR) Then
                                            ' The threshold uses the previous bar's ATR. A value
                                            ' outside ±1E+38, which excludes FLT_FLOOR, or a value
                                            ' not above 0 is not used, and the threshold falls
                                            ' back to fValue * 0.01 (fValue 50 gives 0.5).
                                            For i = nLowerBound To nStartRec + nNumRec - 1
                                                'Calculation of the gap value using
                                                'Average True Range
                                                If afATR(i - 1) > -1E+38 And _
                                                    afATR(i - 1) < 1E+38 And _
                                                    afATR(i - 1) > 0 Then
                                                    fGap = fValue * afATR(i - 1)
                                                Else
                                                    fGap = fValue * 0.01
                                                End If

                                                'Check for gap up
                                                abGap(i) = (bCountGapUp And (afOpen(i) > afHigh(i - 1) + fGap) And (afClose(i) > afHigh(i - 1))) Or (bCountGapDown And (afOpen(i) < afLow(i - 1) - fGap) And (afClose(i) < afLow(i - 1)))
                                            Next
                                        Else
                                            bRetVal = False
                                            GoTo Function_Exit
                                        End If
                                    Case EldeLin.enuPriceUnit.enuPriceUnitPercent
                                        'Calculation of the percentage value as used
                                        fGap = fValue / 100

                                        'Check for gap up
                                        For i = nLowerBound To nStartRec + nNumRec - 1
                                            ' Relational operators bind tighter than And, and And
                                            ' binds tighter than Or, so this groups the same way
                                            ' as the other two cases. Example: a previous high of
                                            ' 100 and fValue 2 (fGap 0.02) require an open above
                                            ' 102 and a close above 100 for a gap up.
                                            abGap(i) = (bCountGapUp And (afOpen(i) - afHigh(i - 1)) > (afHigh(i - 1) * fGap)) And (afClose(i) > afHigh(i - 1)) Or (bCountGapDown And (afLow(i - 1) - afOpen(i)) > (afLow(i - 1) * fGap)) And (afClose(i) < afLow(i - 1))
                                        Next
                                    Case EldeLin.enuPriceUnit.enuPriceUnitPoints
                                        fGap = fValue

                                        'Check for gap up
                                        For i = nLowerBound To nStartRec + nNumRec - 1
                                            ' With a previous low of 50 and fValue 0.5, a gap down
                                            ' needs an open below 49.5 and a close below 50.
                                            abGap(i) = (bCountGapUp And (afOpen(i) > afHigh(i - 1) + fGap) And (afClose(i) > afHigh(i - 1))) Or (bCountGapDown And (afOpen(i) < afLow(i - 1) - fGap) And (afClose(i) < afLow(i - 1)))
                                        Next
                                End Select

                                'Loop that calculates the number of gap ups and downs
                                'in the given period
                                For i = nLowerBound To System.Math.Min(nLowerBound + nPeriod, nStartRec + nNumRec - 1) - 1
                                    If abGap(i) Then
                                        lCountN = lCountN + 1
                                    End If
                                Next

                                'Loop that calculates the number of gap ups and downs
                                'with the given number of periods
                                For i = nLowerBound + nPeriod To nStartRec + nNumRec - 1
                                    'Some gaps that were counted in the previous period
                                    'now don't have conditions to be calculated
                                    If abGap(i - nPeriod) Then
                                        ' Removing the flag at i - nPeriod and adding the flag at
                                        ' i keeps lCountN equal to the number of gaps in the
                                        ' nPeriod records ending at i. With nPeriod 5, afCount(20)
                                        ' counts the gaps at records 16 to 20.
                                        lCountN = lCountN - 1
                                    End If

                                    'Check whether there is a new gap in the period
                                    If abGap(i) Then
                                        lCountN = lCountN + 1
                                    End If

                                    'Store the number of gap ups and downs in the array
                                    afCount(i) = lCountN
                                Next

                                'Processing success
                                bRetVal = True
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetails, False)
        End Try

Function_Exit:

        indGapCounter = bRetVal

    End Function

    Public Overrides Function indInertia(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nRVIPeriods As Integer, ByVal nStdDevs As Integer, ByVal nMovAvgPeriods As Integer, ByRef afInertia() As Single) As Boolean
        '''''''''''
        ' PURPOSE:
        ' Calculate RVI (relative volatility index) based on the high and low prices of a security. After that, a simple moving average is taken of the relative volatility index.
        '
        ' INPUTS:
        ' nStartRec           - The index of the first element in the arrays to calculate.
        '                     - It must be greater than or equal with 0 and less than or equal with nNumRec - 1.
        '
        ' nNumRec             - Number of elements to calculate.
        '                     - It must be strictly positive.
        '
        ' afHigh              - Array containing high values for each index.
        '
        ' afLow               - Array containing low values for each index.
        '
        ' nRVIPeriods         - Number of periods for calculation of Relative Volatility Index (RVI).
        '                     - It must be strictly positive.
        '
        ' nStdDevs            - Number of standard deviations used in calculation of relative volatility index.
        '                     - It must be strictly positive.
        '
        ' nMovAvgPeriods      - Number of periods of the simple moving average(SMA) taken in calculation of Inertia indicator.
        '                     - It must be strictly positive.
        '
        ' OUTPUTS:
        ' afInertia           - Array where the calculated values will be stored.
        '
        ' RETURNS:
        ' True  - Calculation successful
        ' False - Calculation failed
        '''''''''''
        Dim bRetVal As Boolean
        Dim sDetails As String
        Dim afRVIHigh() As Single
        Dim afRVILow() As Single
        Dim afPriceRelativeVolatility() As Single
        Dim i As Integer
        Dim nCurentPeriod As Integer

        bRetVal = False
        sDetails = String.Empty

        Try
            'Check for valid parameter values
            If nNumRec > 0 Then
                If nRVIPeriods >= 1 Then
                    If nMovAvgPeriods >= 1 Then
                        If nStdDevs >= 1 Then

                            ' Length of the lead-in excluded from the average: the larger of
                            ' nRVIPeriods + 1 and nStdDevs. nRVIPeriods 14 and nStdDevs 10 give
                            ' 15.
                            nCurentPeriod = System.Math.Max(nRVIPeriods + 1, nStdDevs)

                            ' There must be strictly more records than the lead-in plus the
                            ' average period. A lead-in of 15 with nMovAvgPeriods 20 needs at
                            ' least 36 records. Otherwise the method returns False and leaves
                            ' afInertia untouched.
                            If nCurentPeriod + nMovAvgPeriods < nNumRec Then

                                ' Calculation of the relative volatility index of the high prices
                                bRetVal = indRelativeVolatilityIndex(nStartRec, nNumRec, afHigh, nRVIPeriods, nStdDevs, afRVIHigh)

                                If Not bRetVal Then
                                    'Failure in the calculation
                                    GoTo Function_Exit
                                End If

                                ' Calculation of the relative volatility index of the low prices
                                bRetVal = indRelativeVolatilityIndex(nStartRec, nNumRec, afLow, nRVIPeriods, nStdDevs, afRVILow)

                                If Not bRetVal Then
                                    'Failure in the calculation
                                    GoTo Function_Exit
                                End If

                                ReDim afPriceRelativeVolatility(0 To nStartRec + nNumRec - 1)

                                ' The lead-in is marked with FLT_FLOOR. The moving average below
                                ' starts at nStartRec + nCurentPeriod and uses nNumRec -
                                ' nCurentPeriod records, so these sentinels never enter the
                                ' average.
                                For i = nStartRec To nStartRec + nCurentPeriod - 1
                                    afPriceRelativeVolatility(i) = FLT_FLOOR
                                Next

                                ' Take an average of the relative volatility indexes of the high and low prices
                                For i = nStartRec + nCurentPeriod To nStartRec + nNumRec - 1
                                    ' RVI values of 60 for the highs and 50 for the lows give 55.
                                    afPriceRelativeVolatility(i) = (afRVIHigh(i) + afRVILow(i)) / 2
                                Next

                                ' Getting the Inertia Indicator by taking
                                ' a simple moving average of the relative volatility index
                                bRetVal = indSimpleMovAvg(nStartRec + nCurentPeriod, nNumRec - nCurentPeriod, afPriceRelativeVolatility, nMovAvgPeriods, afInertia)

                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetails, False)
        End Try

Function_Exit:

        indInertia = bRetVal

    End Function

    Public Overrides Function indKeltnerChannelClassic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lATRPeriods As Integer, ByVal fWidth As Single, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean
    ' indKeltnerChannelClassic implements the Classic option for Keltner Channels
    ' Calculates the Keltner Channels
    '            or Keltner Bands
    '
    ' Uses indSimpleMovAvg() and indTrueRange() and indSimpleMovAvg()
    '
    ' lStartRec         I    index of first element to use from input arrays (afVOpen(), afHigh()...)
    ' lNumRec           I    number of elements to use from input arrays 
    ' afHigh()          I    array containing high prices
    ' afLow()           I    array containing low prices
    ' afClose()         I    array containing closing prices
    ' lPeriods          I    number of periods for the Moving Average
    ' lATRPeriods       I    number of periods for the Average True Range
    ' fWidth            I    multiplier of the Average True Range
    ' afKeltnerChUp()   O    output array for the upper channel
    ' afKeltnerChDown() O    output array for the lower channel
    '
    ' Returns: True if success, false otherwise

    Dim bRetVal As Boolean
    Dim afSimpleMovAvg() As Single
    Dim afTRange() As Single
    Dim afAvgTRange() As Single
    Dim lRec As Integer
    Dim lEndRec As Integer
    Dim sDetails As String

        bRetVal = False
        sDetails = String.Empty

        Try
            ' verify that number of records is positive and periods positive
            If lNumRec <= 0 Then
                GoTo Function_Exit
            End If
            If lPeriods <= 0 Then
                GoTo Function_Exit
            End If

            lEndRec = lStartRec + lNumRec - 1

            If lEndRec < 0 Then
                GoTo Function_Exit
            End If
            ' Both outputs are reallocated before the bounds and period checks, so those failures
            ' return zero-filled arrays, not FLT_FLOOR.
            ReDim afKeltnerChUp(lEndRec)
            ReDim afKeltnerChDown(lEndRec)

            If lEndRec > UBound(afClose) Or lEndRec > UBound(afHigh) Or lEndRec > UBound(afLow) Then
                GoTo Function_Exit
            End If

            If lPeriods > lEndRec Then
                ' more periods requested than data present in input arrays
                GoTo Function_Exit
            End If

            ' calculate the moving average for the closing price
            bRetVal = indSimpleMovAvg(0, lEndRec + 1, afClose, lPeriods, afSimpleMovAvg)
            ' exit in case of failure
            If Not bRetVal Then
                bRetVal = False
                GoTo Function_Exit
            End If

            ' calculate True Range
            bRetVal = indTrueRange(0, lEndRec + 1, afHigh, afLow, afClose, afTRange)
            ' exit in case of failure
            If Not bRetVal Then
                bRetVal = False
                GoTo Function_Exit
            End If

            ' calculate average True Range
            bRetVal = indSimpleMovAvg(0, lEndRec + 1, afTRange, lATRPeriods, afAvgTRange)
            ' exit in case of failure
            If Not bRetVal Then
                bRetVal = False
                GoTo Function_Exit
            End If

            ' construct the output for the valid indexes
            For lRec = lStartRec To lEndRec
                If lRec > lPeriods Then
                    ' Bands are the moving average plus and minus fWidth times the averaged true
                    ' range. An average of 100, an ATR of 2 and fWidth 1.5 give 103 and 97.
                    afKeltnerChUp(lRec) = afSimpleMovAvg(lRec) + (fWidth * afAvgTRange(lRec))
                    afKeltnerChDown(lRec) = afSimpleMovAvg(lRec) - (fWidth * afAvgTRange(lRec))
                Else
                    afKeltnerChUp(lRec) = FLT_FLOOR
                    afKeltnerChDown(lRec) = FLT_FLOOR
                End If
            Next lRec

            ' output is ok
            bRetVal = True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sDetails, False)
        End Try

Function_Exit:

        indKeltnerChannelClassic = bRetVal

    End Function

End Class
