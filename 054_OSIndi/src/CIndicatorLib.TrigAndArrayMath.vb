' Performs bar-by-bar math over Single arrays indexed by bar: trigonometric, inverse and
' hyperbolic functions, base-10 logarithm, the four arithmetic operations and remainder, each
' applied from nStartBar to nEndBar into a caller-supplied output array. The element-wise
' functions share one shape: invalid ranges leave the default False result, ReDim Preserve resizes
' the output, the range is filled, and True is set last. indMode computes a rolling mode by
' sorting each window of afData in place and then restoring it. The two money-zone functions
' validate their inputs and hand the work to CalculateMarketProfile and CalculateValueArea, or to
' CalculateVolumeProfile.
Option Explicit On

Imports EldeLin

Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase

    '#####################################################################################################################
    '#####################################################################################################################
    '              TRIGONOMETRIC INDICATORS
    '#####################################################################################################################
    '#####################################################################################################################


    Public Overrides Function indCoSine(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afCoSine() As Single) As Boolean
        ' Stores the cosine of each afData value, read as radians, for bars nStartBar to nEndBar.
        ' The function result starts as the Boolean default False, so each early Exit Try reports
        ' failure before afCoSine is touched.
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ' ReDim Preserve keeps values already stored below nStartBar, so a caller can extend a
            ' series bar by bar. It allocates the array if afCoSine is Nothing and drops any
            ' elements past nEndBar.
            ReDim Preserve afCoSine(0 To nEndBar)

            indCoSine = False

            ' Calc CoSine
            For nBar = nStartBar To nEndBar
                ' Math.Cos works in Double, and the result is narrowed back to Single on
                ' assignment. afData must reach index nEndBar; otherwise an
                ' IndexOutOfRangeException is raised and caught only if FilterNativeException
                ' accepts it.
                afCoSine(nBar) = Math.Cos(afData(nBar))
            Next

            indCoSine = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Stores the tangent of each value, read as radians. Inputs close to odd multiples of π/2 give
    ''' very large magnitudes rather than an error.
    ''' </summary>
    Public Overrides Function indTan(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afTan() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afTan(0 To nEndBar)

            indTan = False

            ' Calc Tan
            For nBar = nStartBar To nEndBar
                afTan(nBar) = Math.Tan(afData(nBar))
            Next

            indTan = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Stores the bar-wise sum of the two inputs; both must cover nStartBar to nEndBar. A Single
    ''' sum that overflows becomes Infinity instead of raising an exception.
    ''' </summary>
    Public Overrides Function indAddArrays(nStartBar As Integer, nEndBar As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afAddition() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afAddition(0 To nEndBar)

            indAddArrays = False

            For nBar = nStartBar To nEndBar
                afAddition(nBar) = afData1(nBar) + afData2(nBar)
            Next

            indAddArrays = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Stores afData1 minus afData2, so argument order matters: 5 and 3 give 2, while 3 and 5 give
    ''' -2.
    ''' </summary>
    Public Overrides Function indSubtractArrays(nStartBar As Integer, nEndBar As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afSubtract() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afSubtract(0 To nEndBar)

            indSubtractArrays = False

            For nBar = nStartBar To nEndBar
                afSubtract(nBar) = afData1(nBar) - afData2(nBar)
            Next

            indSubtractArrays = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Stores the bar-wise product; as with the sum, overflow yields Infinity, not an exception.
    ''' </summary>
    Public Overrides Function indMultiplyArrays(nStartBar As Integer, nEndBar As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMultiply() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afMultiply(0 To nEndBar)

            indMultiplyArrays = False

            For nBar = nStartBar To nEndBar
                afMultiply(nBar) = afData1(nBar) * afData2(nBar)
            Next

            indMultiplyArrays = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    Public Overrides Function indDivideArrays(nStartBar As Integer, nEndBar As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afDivide() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afDivide(0 To nEndBar)

            indDivideArrays = False

            For nBar = nStartBar To nEndBar
                ' A zero divisor stores 0 instead of the Infinity or NaN that Single division
                ' would give. For example, 6 / 0 stores 0, while 6 / 4 stores 1.5.
                If afData2(nBar) = 0 Then
                    afDivide(nBar) = 0
                Else
                    afDivide(nBar) = afData1(nBar) / afData2(nBar)
                End If
            Next

            indDivideArrays = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Stores the remainder of afData1 divided by afData2, using the same zero-divisor rule as
    ''' indDivideArrays.
    ''' </summary>
    Public Overrides Function indRemainder(nStartBar As Integer, nEndBar As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMod() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afMod(0 To nEndBar)

            indRemainder = False

            For nBar = nStartBar To nEndBar
                If afData2(nBar) = 0 Then
                    afMod(nBar) = 0
                Else
                    ' Mod on Single keeps the sign of the dividend and allows fractions: 7.5 Mod 2
                    ' gives 1.5, and -7 Mod 3 gives -1. A zero divisor would give NaN, which the
                    ' branch above replaces with 0.
                    afMod(nBar) = afData1(nBar) Mod afData2(nBar)
                End If
            Next

            indRemainder = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Computes the most frequent value in each window of nPeriods bars and writes it at the
    ''' window's last bar. When runs tie in length, nType 1 keeps the highest tied value and nType
    ''' -1 keeps the lowest; any other nType returns False.
    ''' </summary>
    Public Overrides Function indMode(nStartBar As Integer, nEndBar As Integer, nPeriods As Integer, nType As Integer, ByRef afData() As Single, ByRef afMode() As Single) As Boolean
        Dim nBar As Integer
        Dim nItem As Integer
        Dim nModeItem As Integer
        Dim nCurrentItem As Integer
        Dim fCurrentVal As Single
        Dim fTempVal() As Single
        Dim fMaxVal As Single
        Dim nModeCount As Integer
        Dim nComputedCount As Integer
        Dim I As Integer
        Dim sSource As String = String.Empty

        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try
            If nPeriods <= 0 Then Exit Try

            ' Both afMode and the scratch copy are sized to afData's full length, not to nEndBar,
            ' because the copy must mirror every index that a window can reach.
            ReDim Preserve afMode(0 To Microsoft.VisualBasic.UBound(afData, 1))
            ReDim Preserve fTempVal(0 To Microsoft.VisualBasic.UBound(afData, 1))

            indMode = False

            ' Only do Nearest Highest (1) and Nearest Lowest (-1) Mode.
            ' Do Not do the 0 Nearest &  KNN.
            ' 0 = Lowest or Highest Mode Value.
            If nType = 1 Or nType = -1 Then

                ' Make a temp copy.
                For I = LBound(afData, 1) To UBound(afData, 1)
                    ' The original order is snapshotted here because the sort below reorders
                    ' afData, the caller's array, in place.
                    fTempVal(I) = afData(I)
                Next I

                ' nBar is each window's first bar, so the last bar, nBar + nPeriods - 1, never
                ' passes nEndBar. For example, with start 0, end 9 and 5 periods, nBar runs from 0
                ' to 5 and fills afMode(4) to afMode(9). If nPeriods is larger than the range, the
                ' loop never runs and True is returned with afMode only resized.
                For nBar = nStartBar To nEndBar - nPeriods + 1
                    ' Array.Sort with an index and a length sorts only that slice, in ascending
                    ' order, so equal values become adjacent runs that can be counted in one pass.
                    System.Array.Sort(afData, nBar, nPeriods)

                    ' nCurrentItem marks where the current run starts and nComputedCount is its
                    ' length. nModeCount starts at 0, so the first completed run always becomes
                    ' the mode.
                    nCurrentItem = nBar
                    nComputedCount = 1
                    nModeCount = 0

                    For nItem = nBar + 1 To nBar + nPeriods - 1
                        If afData(nItem) = afData(nCurrentItem) Then
                            nComputedCount = nComputedCount + 1
                        Else
                            ' A longer run replaces the mode. On a tie with nType 1, the larger
                            ' value wins. With nType -1 the earlier run is kept, and after an
                            ' ascending sort that is the lower value.
                            If nComputedCount > nModeCount Then
                                afMode(nBar + nPeriods - 1) = afData(nCurrentItem)
                                nModeCount = nComputedCount
                            ElseIf nComputedCount = nModeCount And nType = 1 Then
                                fCurrentVal = afMode(nBar + nPeriods - 1)
                                fMaxVal = afData(nCurrentItem)
                                ' Nearest Highest Mode.
                                afMode(nBar + nPeriods - 1) = Math.Max(fCurrentVal, fMaxVal)
                            End If
                            ' A different value starts a new run of length one at this position.
                            nCurrentItem = nItem
                            nComputedCount = 1
                        End If
                    Next nItem

                    ' The final run never meets a changing value inside the loop, so it is
                    ' compared here. Example: the window 3,1,3,1,2 sorts to 1,1,2,3,3. The run of
                    ' 1s (length 2) becomes the mode and the lone 2 loses. The final 3s tie at 2,
                    ' so nType 1 gives 3 and nType -1 keeps 1.
                    If nComputedCount > nModeCount Then
                        afMode(nBar + nPeriods - 1) = afData(nCurrentItem)
                    ElseIf nComputedCount = nModeCount And nType = 1 Then
                        fCurrentVal = afMode(nBar + nPeriods - 1)
                        fMaxVal = afData(nCurrentItem)
                        ' Nearest Highest Mode.
                        afMode(nBar + nPeriods - 1) = Math.Max(fCurrentVal, fMaxVal)
                    End If

                    ' The sorted slice is restored from the snapshot. Without this, the next
                    ' window, shifted by one bar, would lose the slice's smallest value instead of
                    ' the original afData(nBar), and the caller would get afData back reordered.
                    ' The sort touched only this slice, so restoring it is enough.
                    For I = nBar To nBar + nPeriods - 1
                        afData(I) = fTempVal(I)
                    Next I
                Next nBar

                indMode = True
            Else
                ' An unsupported nType returns False, with afMode already resized.
                indMode = False
                Exit Try
            End If

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Math.Acos returns NaN, not an exception, for inputs outside -1 to 1; valid results lie
    ''' between 0 and π.
    ''' </summary>
    Public Overrides Function indACoSine(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afACoSine() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afACoSine(0 To nEndBar)

            indACoSine = False

            For nBar = nStartBar To nEndBar
                afACoSine(nBar) = Math.Acos(afData(nBar))
            Next

            indACoSine = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Math.Asin also returns NaN outside -1 to 1; valid results lie between -π/2 and π/2.
    ''' </summary>
    Public Overrides Function indASine(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afASine() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afASine(0 To nEndBar)

            indASine = False

            For nBar = nStartBar To nEndBar
                afASine(nBar) = Math.Asin(afData(nBar))
            Next

            indASine = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Math.Atan accepts any input, and its result lies strictly between -π/2 and π/2.
    ''' </summary>
    Public Overrides Function indATan(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afATan() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afATan(0 To nEndBar)

            indATan = False

            For nBar = nStartBar To nEndBar
                afATan(nBar) = Math.Atan(afData(nBar))
            Next

            indATan = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    Public Overrides Function indATan2(nStartBar As Integer, nEndBar As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afATan2() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afATan2(0 To nEndBar)

            indATan2 = False

            For nBar = nStartBar To nEndBar
                ' afData1 is the y argument and afData2 the x argument, so the quadrant comes from
                ' both signs: Atan2(1, -1) is about 2.356 (3π/4), whereas Atan of -1 alone would
                ' be -0.785.
                afATan2(nBar) = Math.Atan2(afData1(nBar), afData2(nBar))
            Next

            indATan2 = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Math.Cosh is at least 1 and grows fast: Cosh(100) is about 1.3e43, which exceeds the Single
    ''' maximum of about 3.4e38, so Infinity is stored.
    ''' </summary>
    Public Overrides Function indCoSineH(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afCoSineH() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afCoSineH(0 To nEndBar)

            indCoSineH = False

            For nBar = nStartBar To nEndBar
                afCoSineH(nBar) = Math.Cosh(afData(nBar))
            Next

            indCoSineH = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Math.Sinh keeps the sign of its input and overflows to positive or negative Infinity in the
    ''' same way as Cosh.
    ''' </summary>
    Public Overrides Function indSineH(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afSineH() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afSineH(0 To nEndBar)

            indSineH = False

            For nBar = nStartBar To nEndBar
                afSineH(nBar) = Math.Sinh(afData(nBar))
            Next

            indSineH = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Math.Tanh stays between -1 and 1 and flattens toward them for large inputs, so it never
    ''' overflows.
    ''' </summary>
    Public Overrides Function indTanH(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afTanH() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afTanH(0 To nEndBar)

            indTanH = False

            For nBar = nStartBar To nEndBar
                afTanH(nBar) = Math.Tanh(afData(nBar))
            Next

            indTanH = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Math.Log10 of 1000 is 3. An input of 0 gives negative Infinity and a negative input gives
    ''' NaN, with no exception raised.
    ''' </summary>
    Public Overrides Function indLog10(nStartBar As Integer, nEndBar As Integer, ByRef afData() As Single, ByRef afLog10() As Single) As Boolean
        Dim nBar As Integer
        Dim sSource As String = String.Empty
        Try
            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Try
            If nEndBar < 0 Then Exit Try

            ReDim Preserve afLog10(0 To nEndBar)

            indLog10 = False

            For nBar = nStartBar To nEndBar
                afLog10(nBar) = Math.Log10(afData(nBar))
            Next

            indLog10 = True

        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    '***********************************************************************
    ' Procedure : indMoneyZoneData
    ' DateTime  : Jan 2014
    ' Purpose   : for off-line, VB only.
    '***********************************************************************
    Public Overrides Function indMoneyZoneData(oDP As CNSDPBase, nStartRec As Integer, nEndRec As Integer, afTPOPriceScale() As Single, ByRef afTPOCount() As Single, _
                                               ByRef fValueAreaLow As Single, ByRef fPointOfControl As Single, ByRef fValueAreaHigh As Single, ByRef nValueAreaLowIndex As Integer, _
                                               ByRef nPOCIndex As Integer, ByRef nValueAreaHighIndex As Integer) As Boolean
        ' nNumVal is a local that starts at 0 and is passed to both profile calls, so it is the
        ' only state carried from the profile step to the value-area step.
        Dim nNumVal As Integer
        Dim sSource As String = String.Empty
        Try
            ' These checks run before any output is written, so when one fails, every ByRef output
            ' keeps the value the caller passed.
            If nStartRec < 0 OrElse nEndRec < 0 OrElse nStartRec > nEndRec Then
                indMoneyZoneData = False
                Exit Try
            End If
            ' The data provider must exist and hold at least one record before any profile is
            ' built.
            If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
                indMoneyZoneData = False
                Exit Try
            End If
            ' afTPOPriceScale is passed ByVal. The callees receive the same array object, but they
            ' cannot replace the caller's reference.
            If afTPOPriceScale Is Nothing Then
                indMoneyZoneData = False
                Exit Try
            End If

            ' Calculate Market Profile (a.k.a. TPO Profile).
            If CalculateMarketProfile(oDP, nStartRec, nEndRec, afTPOPriceScale, fPointOfControl, afTPOCount, nPOCIndex, nNumVal) Then
                ' Calculate Value Area for this profile
                CalculateValueArea(afTPOPriceScale, afTPOCount, nPOCIndex, nNumVal, fValueAreaLow, fValueAreaHigh, nValueAreaLowIndex, nValueAreaHighIndex)
            Else
                indMoneyZoneData = False
                Exit Try
            End If
            ' True is returned only when CalculateMarketProfile succeeded. When it fails, False is
            ' returned and the value-area outputs are left as the caller passed them.
            indMoneyZoneData = True
        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    '***********************************************************************
    ' Procedure : indMoneyZoneVolumeData
    ' DateTime  : Jan 2014
    ' Purpose   : for off-line, VB only.
    '***********************************************************************
    Public Overrides Function indMoneyZoneVolumeData(oDP As CNSDPBase, nStartRec As Integer, nEndRec As Integer, afTPOPriceScale() As Single, ByRef afTPOVolume() As Single,
                                                     ByRef fMaxVolumePrice As Single, ByRef nMVPIndex As Integer, ByRef fMaxVolume As Single) As Boolean
        ' Applies the same validation as indMoneyZoneData and then builds only a volume profile,
        ' with no value-area step after it.
        Dim sSource As String = String.Empty
        Try
            If nStartRec < 0 OrElse nEndRec < 0 OrElse nStartRec > nEndRec Then
                indMoneyZoneVolumeData = False
                Exit Try
            End If
            If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
                indMoneyZoneVolumeData = False
                Exit Try
            End If
            If afTPOPriceScale Is Nothing Then
                indMoneyZoneVolumeData = False
                Exit Try
            End If

            ' Calculate Volume Profile.
            indMoneyZoneVolumeData = CalculateVolumeProfile(oDP, nStartRec, nEndRec, afTPOPriceScale, fMaxVolumePrice, afTPOVolume, nMVPIndex, fMaxVolume)
        Catch excp As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
            LogError(excp, Err.Number, Err.Description, excp.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function


End Class
