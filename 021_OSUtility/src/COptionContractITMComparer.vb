''' <summary>
''' Sorts option contracts by expiration date, earlier first. Within one date, it sorts by how far
''' each strike lies in the money against a stock price fixed at construction.
''' </summary>
Public Class COptionContractITMComparer
    Implements System.Collections.IComparer

    ''' <summary>
    ''' Stock price that every margin below is measured from.
    ''' </summary>
    Private mfStock As Single

    Public Sub New(ByVal fStock As Single)
        mfStock = fStock
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim oContractX As EldeLin.IOptionContract
        Dim oContractY As EldeLin.IOptionContract
        Dim fCompareX, fCompareY As Single
        Dim bCallOption As Boolean
        Dim bCallOptionY As Boolean
        Dim sTrace As String = String.Empty

        Try

            oContractX = CType(x, EldeLin.IOptionContract)
            oContractY = CType(y, EldeLin.IOptionContract)

            bCallOption = oContractX.Contract.Call
            bCallOptionY = oContractY.Contract.Call

            If oContractX.Contract.ExpirationDate > oContractY.Contract.ExpirationDate Then
                Return 1
            ElseIf oContractX.Contract.ExpirationDate < oContractY.Contract.ExpirationDate Then
                Return -1
            End If

            ' Only x's Call flag picks the formula, and the same formula is used for y; with stock
            ' 50, call strikes 45 and 55 give margins 5 and -5.
            If oContractX.Contract.Call Then
                fCompareX = mfStock - oContractX.Contract.StrikePrice
                fCompareY = mfStock - oContractY.Contract.StrikePrice
            Else
                fCompareX = oContractX.Contract.StrikePrice - mfStock
                fCompareY = oContractY.Contract.StrikePrice - mfStock
            End If

            ' Margins are compared exactly, so equal strikes on one date rank as equal.
            If fCompareX = fCompareY Then Return 0

            Return TIIf(fCompareX < fCompareY, 1, -1)

        Catch ex As Exception When EldeLin.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            ' After a logged exception no Return runs, so the result is 0.
            EldeLin.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Function
End Class
