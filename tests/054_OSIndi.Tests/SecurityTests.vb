''' <summary>
''' The product authorization stays locked when no host handler authorizes it.
''' </summary>
Public Class SecurityTests

    <Fact>
    Public Sub TrendStrengthAnalysisIsRefusedWithoutProfitViewAuthorization()
        Dim oLib As New CIndicatorLib()
        oLib.Initialize()
        Dim afData() As Single = {1, 2, 3, 4, 5}
        Dim afTSI() As Single = Nothing
        ' Past the check the call would read the data series; refused, it returns at once.
        Assert.False(oLib.indTSA(Nothing, afData, 0, 1, 0, False, 0, 0, 0, 0, afTSI))
        Assert.Null(afTSI)
    End Sub

End Class
