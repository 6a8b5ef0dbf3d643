''' <summary>
''' 070's strategy-finder data holder (built once, in EldeLin): the host hands a chart tool its
''' parameter and report lists through it. The signal adapters it also held are tested with
''' EldeLin (tests/066_EldeLin.Tests), its walk-forward contract with 007_OTControl2010.
''' </summary>
Public Class SFDataTests

    <Fact>
    Public Sub TheChartToolSeesTheHostsListsAndTheirLaterChanges()
        Dim oParams As New SortedList From {{"Periods", 14}}
        Dim oHost As New CSFData()
        oHost.SetParameterData(oParams)
        Assert.Null(oHost.GetReportData())

        oParams("Threshold") = 0.5
        Dim oReport As New SortedList From {{"Trades", 40}}
        oHost.SetReportData(oReport)

        Assert.Equal(0.5, oHost.GetParameterData()("Threshold"))
        Assert.Equal(14, oHost.GetParameterData()("Periods"))
        Assert.Same(oReport, oHost.GetReportData())
        oHost.SetReportData(Nothing)
        Assert.Null(oHost.GetReportData())
    End Sub

End Class
