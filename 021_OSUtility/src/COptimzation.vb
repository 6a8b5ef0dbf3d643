''' <summary>
''' Counts how many parameter combinations an optimization would try, from a DataView of rows with
''' Optimize, Min, Max and Increment columns. Each optimized row adds its count of stepped values as
''' a factor, so counts of 6 and 3 give 18. If no row is marked Optimize, the result is 1.
''' </summary>
Public Class COptimzation
    Public Shared Function NumIterations(ByVal dvParameters As DataView) As Integer

        Dim nNumParm, nNumIterations As Integer
        Dim fNumIterations, fValue As Single
        Dim fMin, fMax, fIncrement As Single
        Dim sTrace As String = String.Empty

        Try

            fNumIterations = 1
            For nNumParm = 0 To (dvParameters.Count - 1)
                If CBool(dvParameters(nNumParm)("Optimize")) Then
                    fMin = CSng(dvParameters(nNumParm)("Min"))
                    fMax = CSng(dvParameters(nNumParm)("Max"))
                    fIncrement = CSng(dvParameters(nNumParm)("Increment"))
                    If fIncrement = 0 OrElse fMin > fMax Then
                        Return Int32.MinValue
                    End If

                    ' Values tried: Min, Min + Increment, ... up to Max (10 to 20 by 2 is 6 values).
                    fValue = Int((fMax - fMin) / fIncrement) + 1
                    ' A negative increment still reaches here: 10 to 20 by -2 gives Int(-5) + 1 =
                    ' -4, and that is rejected the same way.
                    If fValue < 0 Then
                        Return Int32.MinValue
                    End If

                    fNumIterations = fNumIterations * fValue
                End If
            Next

            ' The product is kept in Single so it can pass the Int32 range before this cap
            ' applies.
            If fNumIterations > Int32.MaxValue Then
                Return Int32.MaxValue
            Else
                nNumIterations = CInt(fNumIterations)
            End If

        Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try

        Return nNumIterations
    End Function

End Class
