''' <summary>
''' Calls CBitEncoder and CLeastSquares.LinearFit directly, without the host: a bit-field round trip
''' and two straight-line fits whose slope and fit quality must come out exact.
''' </summary>
Public Class EncoderAndFitTests

    <Fact>
    Public Sub BitEncoderRoundTripsFieldsAndWholeValues()
        Dim oEnc As New CBitEncoder()
        oEnc.OpenBitEncoder(64)
        ' Decoding must read back in the same order and widths: three bits for 5, one bit for
        ' True, then a whole Single.
        oEnc.Encode(3, 5)
        oEnc.Encode(1, True)
        oEnc.Encode(CSng(2.5))
        Dim aBytes() As Byte = oEnc.CloseBitEncoder()
        Assert.False(oEnc.HasError)

        Dim oDec As New CBitEncoder()
        oDec.OpenBitDecoder(aBytes)
        Assert.Equal(5, CInt(oDec.Decode(3, GetType(Integer))))
        Assert.True(CBool(oDec.Decode(1, GetType(Boolean))))
        Assert.Equal(2.5F, CSng(oDec.Decode(GetType(Single))))
        oDec.CloseBitDecoder()
    End Sub

    <Fact>
    Public Sub LinearFitOfALineIsExact()
        Dim afData() As Single = {0, 1, 3, 5, 7}
        Dim fA, fB As Double
        Dim fR As Single
        ' Indices 1 to 4 hold 1, 3, 5 and 7, the line y = 2x - 1; the value at index 0 lies
        ' outside the range passed.
        CLeastSquares.LinearFit(afData, 1, 4, fA, fB, fR)
        Assert.Equal(2.0, fB, 5)
        Assert.Equal(-1.0, fA, 5)
        Assert.Equal(1.0F, fR, 5)
    End Sub

    <Fact>
    Public Sub LinearFitOfRecordsPastFiftyThousandIsExact()
        ' Records 50000 to 50002 hold 1, 3, 5: slope 2 through -99999 at record 0.
        Dim afData(50002) As Single
        afData(50000) = 1 : afData(50001) = 3 : afData(50002) = 5
        Dim fA, fB As Double
        Dim fR As Single
        ' Only the slope and the fit quality are asserted, on indices far from zero.
        CLeastSquares.LinearFit(afData, 50000, 50002, fA, fB, fR)
        Assert.Equal(2.0, fB, 5)
        Assert.Equal(1.0F, fR, 5)
    End Sub

End Class
