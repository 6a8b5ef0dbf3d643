''' <summary>
''' The seasonality data base of 027 (and 029, 074, 075, 100, 101) is built once, in EldeLin. The
''' host derives its seasonal curve from it and hands it out with the bars (COTDPBase.SeasonalityData);
''' OSIndi's Seasonality indicator reads the curve through it. The host's bars are a mock here,
''' since the host stand-in's bars files hold no seasonal curve.
''' </summary>
Public Class SeasonalityTests

    ''' <summary>A seasonal curve as the host keeps it for a commodity.</summary>
    Private Class CSeasonCurve
        Inherits CSeasonalityBase

        Private ReadOnly mafData() As Single

        Public Sub New(ByVal afData() As Single)
            mafData = afData
        End Sub

        Public Overrides ReadOnly Property Data() As Single()
            Get
                Return mafData
            End Get
        End Property

        Public Overrides ReadOnly Property NumRecs() As Integer
            Get
                Return mafData.Length
            End Get
        End Property

        Public Overrides ReadOnly Property Commodity() As String
            Get
                Return "CORN"
            End Get
        End Property
    End Class

    Private Shared Function Bars(ByVal oSeason As CSeasonalityBase, ByVal adDates() As Date) As COTDPBase
        Dim oDP As New Mock(Of COTDPBase)
        oDP.Setup(Function(d) d.SeasonalityData()).Returns(oSeason)
        oDP.SetupGet(Function(d) d.NumRec).Returns(adDates.Length)
        oDP.Setup(Function(d) d.ArrDate()).Returns(adDates)
        Return oDP.Object
    End Function

    ''' <summary>
    ''' Each bar takes the curve point of its day of the year: day / year length x (points - 1),
    ''' rounded. With 5 points: 1 Jan 2023 gives 0.01 (point 0), 2 Jul 2023 day 183 gives 2.005
    ''' (point 2), 1 Oct 2023 day 274 gives 3.003 (point 3), 31 Dec 2023 gives 4, and 1 Apr 2024
    ''' (leap year) day 92 gives 92 / 366 x 4 = 1.005 (point 1).
    ''' </summary>
    <Fact>
    Public Sub TheIndicatorReadsTheHostsSeasonalCurveAtEachBarsDayOfTheYear()
        Dim oSeason As New CSeasonCurve({10, 20, 30, 40, 50})
        Dim oDP As COTDPBase = Bars(oSeason, {#1/1/2023#, #7/2/2023#, #10/1/2023#, #12/31/2023#, #4/1/2024#})
        Dim oIndicator As INSIndicator = New OSIndi.CSeasonalityIndicator
        Dim afLong() As Single = Nothing, afShort() As Single = Nothing
        Dim bSeparate As Boolean = True

        Assert.True(oIndicator.GetEntryFilterData(oDP, Nothing, afLong, afShort, bSeparate))

        Assert.Equal({10.0F, 30.0F, 40.0F, 50.0F, 20.0F, 0.0F}, afLong)
        Assert.Same(afLong, afShort)
        Assert.False(bSeparate)
        Dim oData As IOTSeasonalityData = oDP.SeasonalityData()
        Assert.Equal("CORN", oData.Commodity)
        Assert.Equal(5, oData.NumRecs)
    End Sub

    <Fact>
    Public Sub WithoutACurveOrWithAnEmptyOneThereIsNoIndicator()
        Dim adDates() As Date = {#1/3/2023#, #1/4/2023#}
        Dim afLong() As Single = {7}, afShort() As Single = {8}
        Dim oIndicator As INSIndicator = New OSIndi.CSeasonalityIndicator

        Assert.False(oIndicator.GetEntryFilterData(Bars(Nothing, adDates), Nothing, afLong, afShort, False))
        Assert.False(oIndicator.GetEntryFilterData(Bars(New CSeasonCurve({}), adDates), Nothing, afLong, afShort, False))
        Assert.Equal({7.0F}, afLong)
        Assert.Equal({8.0F}, afShort)
    End Sub

End Class
