''' <summary>
''' The host's broker manager (OSUtility's goBrokerManager) and its default broker, a paper broker whose
''' one account, "Host", holds the open positions of NAME.positions.csv beside the bars file NAME.csv:
''' Symbol,Quantity,EntryPrice a line (a header line is allowed; a negative quantity is short). Each is
''' priced at the last close of its symbol's bars (the bars file or SYMBOL.csv beside it), whose type,
''' margin and price factor are the symbol's (SYMBOL.symbol.txt). The positions, their managers and
''' the account are OTBase2021's broker model. The broker places, changes and closes nothing: any other
''' call throws NotSupportedException.
''' </summary>
Public Class CHostBroker
    Inherits RealProxy

    Private Const ACCOUNT As String = "Host"

    ''' <summary>What the proxied object answers: property name to value.</summary>
    Private ReadOnly moAnswers As Dictionary(Of String, Object)

    Private Sub New(ByVal tInterface As Type, ByVal oAnswers As Dictionary(Of String, Object))
        MyBase.New(tInterface)
        moAnswers = oAnswers
    End Sub

    ''' <summary>The broker manager whose default broker holds the positions of sPositions, priced by oDP's bars.</summary>
    Public Shared Function Manager(ByVal oDP As CBarsDP, ByVal sPositions As String) As IBrokerManager
        Dim oAccount As IAccount = New OTBase2021.CAccount()
        oAccount.AccountName = ACCOUNT
        Dim oAccounts As IAccountCollection = New OTBase2021.CAccountCollection()
        oAccounts.AddAccount(ACCOUNT, oAccount)
        oAccounts.SetDefaultAccount(ACCOUNT)
        Dim oPositions As IPositionCollection = New OTBase2021.CPositionCollection()
        Dim nLine As Integer = 0
        For Each sLine As String In File.ReadAllLines(sPositions)
            nLine += 1
            If sLine.Trim() = "" Then Continue For
            Dim asField() As String = sLine.Split(","c).Select(Function(s) s.Trim()).ToArray()
            Dim fQuantity As Single
            Dim dEntry As Double
            Dim bNumbers As Boolean = asField.Length = 3 AndAlso Single.TryParse(asField(1), NumberStyles.Float, CultureInfo.InvariantCulture, fQuantity) AndAlso
                Double.TryParse(asField(2), NumberStyles.Float, CultureInfo.InvariantCulture, dEntry)
            If nLine = 1 AndAlso Not bNumbers Then Continue For
            If Not bNumbers Then Throw New HostException(sPositions & " line " & nLine & ": expected Symbol,Quantity,EntryPrice")
            Dim oBars As CBarsDP = CType(oDP.GetDPEx(asField(0), "", "", enuSymbolType.enuSymbolTypeNotSet, oDP.Periodicity, oDP.Compression), CBarsDP)
            If oBars Is Nothing Then Throw New HostException(sPositions & " line " & nLine & ": no bars of " & asField(0) & " to price it")
            oPositions.AddPosition(PositionManager(asField(0), fQuantity, dEntry, oBars))
        Next

        Dim oBroker As Object = New CHostBroker(GetType(IBrokerClient), New Dictionary(Of String, Object) From {
            {"Name", "Host"}, {"Broker", "Host"}, {"PaperBased", True}, {"Connected", True}, {"Country", "US"},
            {"DefaultAccount", oAccounts.DefaultAccount}, {"AccountCollection", oAccounts}, {"OpenPositionCollection", oPositions}}).GetTransparentProxy()
        Return CType(New CHostBroker(GetType(IBrokerManager), New Dictionary(Of String, Object) From {{"DefaultBroker", oBroker}}).GetTransparentProxy(), IBrokerManager)
    End Function

    ''' <summary>A position opened at dEntry, priced at the last close of oBars.</summary>
    Private Shared Function PositionManager(ByVal sSymbol As String, ByVal fQuantity As Single, ByVal dEntry As Double, ByVal oBars As CBarsDP) As IPositionManager
        Dim oManager As IPositionManager = New OTBase2021.CPositionManager()
        oManager.ID = sSymbol
        oManager.AccountName = ACCOUNT
        oManager.Symbol = sSymbol
        oManager.Country = ""
        oManager.Exchange = ""
        oManager.SymbolType = oBars.SymbolType
        Dim oPosition As IPosition = New OTBase2021.CPosition()
        oPosition.AccountName = ACCOUNT
        oPosition.Symbol = sSymbol
        oPosition.SymbolType = oBars.SymbolType
        oPosition.PriceFactor = oBars.Facts.PriceFactor
        If oBars.Facts.Margin.HasValue Then oPosition.Margin = oBars.Facts.Margin.Value
        oPosition.EntryPrice = dEntry
        oPosition.AddTransaction("1", oBars.Date(oBars.NumRec - 1), If(fQuantity < 0, IOrder.enuOrderAction.enuSellShort, IOrder.enuOrderAction.enuBuy),
                                 IOrder.enuOrderType.enuMarket, False, fQuantity, dEntry, 0, 0, Math.Abs(fQuantity) * dEntry)
        oPosition.AggregateQuantity = fQuantity
        oPosition.CloseableQuantity = fQuantity
        OTBase2021.CPositionUtils.UpdatePositionPL(oPosition, oBars.Close(oBars.NumRec - 1))
        oManager.AddPosition(oPosition)
        Return oManager
    End Function

    Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
        Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
        Dim sName As String = If(oCall.MethodName.StartsWith("get_"), oCall.MethodName.Substring(4), oCall.MethodName)
        If oCall.ArgCount = 0 AndAlso moAnswers.ContainsKey(sName) Then Return New ReturnMessage(moAnswers(sName), Nothing, 0, oCall.LogicalCallContext, oCall)
        If sName = "Dispose" Then Return New ReturnMessage(Nothing, Nothing, 0, oCall.LogicalCallContext, oCall)
        Return New ReturnMessage(New NotSupportedException("the host stand-in's paper broker does not " & oCall.MethodName), oCall)
    End Function

End Class
