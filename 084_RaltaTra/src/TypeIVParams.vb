''' <summary>
''' Holds one record of six IV values and, for the enuOptionableStatsV2 price type, two more totals,
''' and moves it to and from a binary stream. The price type passed to FromBinary, ToBinary, Size,
''' IsEmpty and the rounded CompareTo picks one of two layouts: six Singles normally, eight for V2.
''' Readers and writers must therefore pass the same type to stay aligned on the stream. Every
''' method wraps its body in a filtered catch that logs through modOTError. When that filter accepts
''' an exception, functions fall through and return their type's default (False, 0 or Nothing).
''' </summary>
Public Structure TypeIVParams
    Implements IComparable

    Public fIVA As Single                   'IV used in the proj plot
    Public fIVB As Single                   'IV for NC DVALUE & SCALE
    Public fIVC As Single                   'IV for Tampering
    Public fIVD As Single                   'IV for Pen/Tip display
    Public fIVE As Single                   'Represents current close IV
    Public fIVAvg As Single                 'Average of intervals (A-E)
    ''' <summary>
    ''' Only read, written and tested by IsEmpty and the rounded CompareTo under
    ''' enuOptionableStatsV2; otherwise left as they were.
    ''' </summary>
    Public fVolSum As Single                'Represents the total volume for options on the symbol expiration
    Public fOISum As Single                 'Represents the total open Interest for options on the symbol expiration

    ''' <summary>
    ''' Tests exact equality to zero, so a value such as 0.0001 counts as not empty.
    ''' </summary>
    Public Function IsEmpty(nPriceType As modPrilaVikStorage.enuPriceType) As Boolean
        Dim sEB As String = String.Empty
        Try
            If nPriceType = modPrilaVikStorage.enuPriceType.enuOptionableStatsV2 Then
                Return (fIVA = 0 AndAlso fIVB = 0 AndAlso fIVC = 0 AndAlso fIVD = 0 AndAlso fIVE = 0 AndAlso fIVAvg = 0 AndAlso fVolSum = 0 AndAlso fOISum = 0)
            Else
                ' The totals are skipped here, so a non-V2 record with only fVolSum set still
                ' reports empty, matching the six-field layout.
                Return (fIVA = 0 AndAlso fIVB = 0 AndAlso fIVC = 0 AndAlso fIVD = 0 AndAlso fIVE = 0 AndAlso fIVAvg = 0)
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sEB)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sEB, False)

        End Try
    End Function

    ''' <summary>
    ''' Reads fields in the same order ToBinary writes them, consuming 24 bytes, or 32 for V2. If a
    ''' read fails midway, the fields read before it keep their new values.
    ''' </summary>
    Public Sub FromBinary(oBin As System.IO.BinaryReader, nPriceType As modPrilaVikStorage.enuPriceType)
        Dim sEB As String = String.Empty
        Try
            fIVA = oBin.ReadSingle
            fIVB = oBin.ReadSingle
            fIVC = oBin.ReadSingle
            fIVD = oBin.ReadSingle
            fIVE = oBin.ReadSingle
            fIVAvg = oBin.ReadSingle
            ' The two totals are read only for V2. For any other type they keep whatever the
            ' structure held before the call.
            If nPriceType = modPrilaVikStorage.enuPriceType.enuOptionableStatsV2 Then
                fVolSum = oBin.ReadSingle
                fOISum = oBin.ReadSingle
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sEB)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sEB, False)

        End Try

    End Sub

    ''' <summary>
    ''' Writes the fields as 4-byte Singles in declaration order. The byte count must equal Size for
    ''' the same price type.
    ''' </summary>
    Public Sub ToBinary(oBin As System.IO.BinaryWriter, nPriceType As modPrilaVikStorage.enuPriceType)
        Dim sEB As String = String.Empty
        Try
            oBin.Write(fIVA)
            oBin.Write(fIVB)
            oBin.Write(fIVC)
            oBin.Write(fIVD)
            oBin.Write(fIVE)
            oBin.Write(fIVAvg)
            If nPriceType = modPrilaVikStorage.enuPriceType.enuOptionableStatsV2 Then
                oBin.Write(fVolSum)
                oBin.Write(fOISum)
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sEB)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sEB, False)

        End Try
    End Sub

    ''' <summary>
    ''' Len of a Single is 4, so V2 gives 8 × 4 = 32 bytes and any other type gives 6 × 4 = 24. This
    ''' must match the field count FromBinary and ToBinary handle.
    ''' </summary>
    Public Shared Function Size(nPriceType As modPrilaVikStorage.enuPriceType) As Integer
        Dim sEB As String = String.Empty
        Try
            If nPriceType = modPrilaVikStorage.enuPriceType.enuOptionableStatsV2 Then
                Return 8 * Len(CType(Nothing, Single))
            Else
                Return 6 * Len(CType(Nothing, Single))
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sEB)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sEB, False)

        End Try
    End Function

    ''' <summary>
    ''' Orders two records field by field, in declaration order, after rounding each value to
    ''' nDecimals. The first field that differs decides the result. For example, with nDecimals = 2,
    ''' fIVA values of 0.1234 and 0.1249 both round to 0.12, so the comparison moves on to fIVB.
    ''' Math.Round rounds midpoints to even and rejects nDecimals outside 0–15.
    ''' </summary>
    Public Function CompareTo(tParams As TypeIVParams, nPriceType As modPrilaVikStorage.enuPriceType, nDecimals As Integer) As Integer
        Dim sEB As String = String.Empty
        Try
            Dim nComp As Integer

            nComp = Math.Round(Me.fIVA, nDecimals).CompareTo(Math.Round(tParams.fIVA, nDecimals))
            If nComp <> 0 Then Return nComp

            nComp = Math.Round(Me.fIVB, nDecimals).CompareTo(Math.Round(tParams.fIVB, nDecimals))
            If nComp <> 0 Then Return nComp

            nComp = Math.Round(Me.fIVC, nDecimals).CompareTo(Math.Round(tParams.fIVC, nDecimals))
            If nComp <> 0 Then Return nComp

            nComp = Math.Round(Me.fIVD, nDecimals).CompareTo(Math.Round(tParams.fIVD, nDecimals))
            If nComp <> 0 Then Return nComp

            nComp = Math.Round(Me.fIVE, nDecimals).CompareTo(Math.Round(tParams.fIVE, nDecimals))
            If nComp <> 0 Then Return nComp

            nComp = Math.Round(Me.fIVAvg, nDecimals).CompareTo(Math.Round(tParams.fIVAvg, nDecimals))
            If nComp <> 0 Then Return nComp

            ' Leaves the totals out for non-V2 types, in line with IsEmpty and the stored layout.
            If nPriceType = modPrilaVikStorage.enuPriceType.enuOptionableStatsV2 Then
                nComp = Math.Round(Me.fVolSum, nDecimals).CompareTo(Math.Round(tParams.fVolSum, nDecimals))
                If nComp <> 0 Then Return nComp

                nComp = Math.Round(Me.fOISum, nDecimals).CompareTo(Math.Round(tParams.fOISum, nDecimals))
                If nComp <> 0 Then Return nComp
            End If

            Return 0
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sEB)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sEB, False)

        End Try
    End Function

    ''' <summary>
    ''' Compares all eight fields exactly, without rounding and whatever the price type, so it can
    ''' rank records that the rounded overload treats as equal. An argument of another type makes
    ''' CType throw InvalidCastException, which then goes through the same filtered catch.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim sEB As String = String.Empty
        Try
            Dim tParams As TypeIVParams
            Dim nComp As Integer

            tParams = CType(obj, TypeIVParams)

            nComp = Me.fIVA.CompareTo(tParams.fIVA)
            If nComp <> 0 Then Return nComp

            nComp = Me.fIVB.CompareTo(tParams.fIVB)
            If nComp <> 0 Then Return nComp

            nComp = Me.fIVC.CompareTo(tParams.fIVC)
            If nComp <> 0 Then Return nComp

            nComp = Me.fIVD.CompareTo(tParams.fIVD)
            If nComp <> 0 Then Return nComp

            nComp = Me.fIVE.CompareTo(tParams.fIVE)
            If nComp <> 0 Then Return nComp

            nComp = Me.fIVAvg.CompareTo(tParams.fIVAvg)
            If nComp <> 0 Then Return nComp

            nComp = Me.fVolSum.CompareTo(tParams.fVolSum)
            If nComp <> 0 Then Return nComp

            nComp = Me.fOISum.CompareTo(tParams.fOISum)
            If nComp <> 0 Then Return nComp

            Return 0
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sEB)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sEB, False)

        End Try
    End Function

    ''' <summary>
    ''' Output the tParams structure values as a string
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sEB As String = String.Empty
        Try
            ' Prints all eight fields, whatever the price type, using the current culture's
            ' general format. The labels VolAvg and OIAvg show fVolSum and fOISum.
            Return String.Format("IVA={0},IVB={1},IVC={2},IVD={3},IVE={4},IVAvg={5},VolAvg={6},OIAvg={7}",
                                 Format(Me.fIVA, "G"),
                                     Format(Me.fIVB, "G"),
                                     Format(Me.fIVC, "G"),
                                     Format(Me.fIVD, "G"),
                                     Format(Me.fIVE, "G"),
                                     Format(Me.fIVAvg, "G"),
                                     Format(Me.fVolSum, "G"),
                                     Format(Me.fOISum, "G"))
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sEB)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sEB, False)

        End Try
    End Function

End Structure
