''' <summary>
''' Sorts option contracts by expiration date, earlier first, and then by strike price, lower first.
''' Contracts with the same date and strike count as equal.
''' </summary>
Public Class COptionContractDateStrikeComparer
    Implements System.Collections.IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim oContractX As EldeLin.IOptionContract
        Dim oContractY As EldeLin.IOptionContract
        Dim bCallOption As Boolean
        Dim bCallOptionY As Boolean
        Dim sTrace As String = String.Empty

        Try

            ' Both arguments must be EldeLin.IOptionContract; anything else makes CType throw.
            oContractX = CType(x, EldeLin.IOptionContract)
            oContractY = CType(y, EldeLin.IOptionContract)

            bCallOption = oContractX.Contract.Call
            bCallOptionY = oContractY.Contract.Call

            If oContractX.Contract.ExpirationDate > oContractY.Contract.ExpirationDate Then
                Return 1
            ElseIf oContractX.Contract.ExpirationDate < oContractY.Contract.ExpirationDate Then
                Return -1
            End If

            ' Strike is only checked when expirations match, so an earlier contract sorts first
            ' whatever its strike.
            If oContractX.Contract.StrikePrice > oContractY.Contract.StrikePrice Then
                Return 1
            ElseIf oContractX.Contract.StrikePrice < oContractY.Contract.StrikePrice Then
                Return -1
            End If

            Return 0

        Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            ' When a caught exception is logged, the function ends without a Return and so gives
            ' 0, which ranks the pair as equal.
            EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Function
End Class
