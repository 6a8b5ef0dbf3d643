Imports Moq

' The position functions read the default broker of the broker manager that the host hands to
' OSUtility (goBrokerManager); here the host's broker is a mock holding two open positions.
Public Class BrokerPositionTests

    Private Shared Function Position(ByVal sSymbol As String, ByVal fQuantity As Single, ByVal dEntry As Double, ByVal dLast As Double, ByVal dPL As Double) As IPosition
        Dim oPosition As New Mock(Of IPosition)
        oPosition.SetupGet(Function(p) p.Symbol).Returns(sSymbol)
        oPosition.SetupGet(Function(p) p.AggregateQuantity).Returns(fQuantity)
        oPosition.SetupGet(Function(p) p.EntryPrice).Returns(dEntry)
        oPosition.SetupGet(Function(p) p.LastPrice).Returns(dLast)
        oPosition.SetupGet(Function(p) p.CurrentPL).Returns(dPL)
        oPosition.SetupGet(Function(p) p.PriceFactor).Returns(1)
        Return oPosition.Object
    End Function

    Private Shared Sub HostBroker(ByVal oPositions As List(Of IPosition))
        Dim oAccount As New Mock(Of IAccount)
        oAccount.SetupGet(Function(a) a.AccountName).Returns("Main")
        Dim oCollection As New Mock(Of IPositionCollection)
        oCollection.SetupGet(Function(c) c.SubPositionsByAccount("Main")).Returns(oPositions)
        Dim oBroker As New Mock(Of IBrokerClient)
        oBroker.SetupGet(Function(b) b.DefaultAccount).Returns(oAccount.Object)
        oBroker.SetupGet(Function(b) b.OpenPositionCollection).Returns(oCollection.Object)
        Dim oManager As New Mock(Of IBrokerManager)
        oManager.SetupGet(Function(m) m.DefaultBroker).Returns(oBroker.Object)
        OSUtility.modUtilityMain.goBrokerManager = oManager.Object
    End Sub

    <Fact>
    Public Sub PositionFunctionsReadTheHostsDefaultBroker()
        HostBroker(New List(Of IPosition) From {Position("IBM", 100, 50, 52.5, 250), Position("MSFT", -20, 300, 290, 200)})
        Try
            Assert.Equal(2, _modMain.PositionsTotal())
            Assert.Equal(1, _modMain.PositionsLong())
            Assert.Equal(1, _modMain.PositionsShort())
            Assert.Equal("MSFT", _modMain.PositionsSymbol(1))
            Assert.Equal(-20.0F, _modMain.PositionQuantity(1))
            Assert.Equal(50.0#, _modMain.PositionEntryPrice(0))
            Assert.Equal(52.5#, _modMain.PositionLastPrice(0))
            Assert.Equal(250.0#, _modMain.PositionCurrentPL(0))
            ' 250 / 100 / 50 for the long one; the short one's gain of 200 on 20 at 300 stays positive.
            Assert.Equal(0.05#, _modMain.PositionCurrentPLPerc(0), 10)
            Assert.Equal(200.0# / 20 / 300, _modMain.PositionCurrentPLPerc(1), 10)
        Finally
            OSUtility.modUtilityMain.goBrokerManager = Nothing
        End Try
    End Sub
End Class
