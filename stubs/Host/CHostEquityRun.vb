''' <summary>
''' The host's equity run, as it asks a simulation method to size each order in turn. The orders are
''' the lines Date[,Time],Long|Short[,Rating] of NAME.orders.csv beside the bars file NAME.csv, each
''' priced at its bar's close; the rating is the order's advisor rating (CEquityOrder.nADV, 0 where not
''' given). The run starts with SIMULATION_EQUITY in cash; each order first closes the position the
''' order before it opened, at its own price, then opens its own of the size the method gives (money,
''' or shares for a method whose position unit is shares). The run keeps what the methods read
''' (CEquityRunDetails): cash, invested, equity, the equity at the last order, the positions opened,
''' open and closed, the winners and losers (by the trade's price move), their average profit and loss
''' and the largest loss (in money), and the optimal f of the closed trades' moves per share.
''' </summary>
Friend Class CHostEquityRun

    ''' <summary>
    ''' The equity run's starting balance.
    ''' </summary>
    Private Const SIMULATION_EQUITY As Double = 100000

    Public Shared Sub Run(ByVal oMethod As CSimulationMethodBase, ByVal oDP As CBarsDP, ByVal sBars As String)
        Dim sOrders As String = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(sBars)), Path.GetFileNameWithoutExtension(sBars) & ".orders.csv")
        If Not File.Exists(sOrders) Then Throw New HostException("orders file not found: " & sOrders)
        Dim aoOrders As New List(Of CEquityOrder)
        Dim anRecs As New List(Of Integer)
        For Each sLine As String In File.ReadAllLines(sOrders).Where(Function(s) s.Trim() <> "")
            Dim asField() As String = sLine.Split(","c).Select(Function(s) s.Trim()).ToArray()
            Dim nRating As Integer = 0
            If asField.Length >= 3 AndAlso Integer.TryParse(asField(asField.Length - 1), NumberStyles.Integer, CultureInfo.InvariantCulture, nRating) Then
                asField = asField.Take(asField.Length - 1).ToArray()
            End If
            Dim dDate As Date
            Dim sSide As String = asField(asField.Length - 1).ToLowerInvariant()
            If Not Date.TryParse(String.Join(" ", asField.Take(asField.Length - 1)), CultureInfo.InvariantCulture, DateTimeStyles.None, dDate) OrElse (sSide <> "long" AndAlso sSide <> "short") Then
                Throw New HostException(sOrders & ": expected Date[,Time],Long|Short[,Rating], not '" & sLine & "'")
            End If
            Dim nRec As Integer = oDP.FindRecordByDate(dDate)
            If nRec < 0 OrElse oDP.Date(nRec) <> dDate Then Throw New HostException(sOrders & ": no bar at " & DateText(oDP, dDate))
            aoOrders.Add(New CEquityOrder With {.nTradeID = aoOrders.Count + 1, .sSymbol = oDP.Symbol, .nSymbolType = oDP.SymbolType, .dDate = dDate, .dSigDate = dDate,
                                                .bLong = (sSide = "long"), .bNewPosition = True, .fCurrentPrice = oDP.Close(nRec), .nADV = nRating})
            anRecs.Add(nRec)
        Next

        Dim aoAll() As CEquityOrder = aoOrders.ToArray()
        Dim oParameters As New CEquityParameters With {.dblStartingBalance = SIMULATION_EQUITY, .sSymbol = oDP.Symbol, .nPeriodicity = oDP.Periodicity, .nCompression = oDP.Compression}
        Dim oRun As New CEquityRunDetails With {.dCurrentEquity = SIMULATION_EQUITY, .dCurrentCash = SIMULATION_EQUITY, .dCurrentBP = SIMULATION_EQUITY}
        Dim adMoves As New List(Of Double)
        Dim dProfits As Double = 0
        Dim dLosses As Double = 0
        Dim asClosed As New List(Of String)
        Console.WriteLine("CalculateInvestment ({0} orders, equity {1}, position unit {2}):", aoAll.Length, Num(CSng(SIMULATION_EQUITY)), oMethod.PositionUnit)
        For nOrder As Integer = 0 To aoAll.Length - 1
            Dim oOrder As CEquityOrder = aoAll(nOrder)
            If nOrder > 0 Then
                ' The position of the order before closes at this order's price.
                Dim oOpen As CEquityOrder = aoAll(nOrder - 1)
                Dim dMove As Double = (CDbl(oOrder.fCurrentPrice) - oOpen.fCurrentPrice) * If(oOpen.bLong, 1, -1)
                Dim dPL As Double = oOpen.fQuantity * dMove
                oRun.dCurrentCash += oOpen.fInvestment + dPL
                oRun.dCurrentEquity = oRun.dCurrentCash
                oRun.dCurrentInvested = 0
                oRun.dABSInvested = 0
                oRun.nNumOpenPositions = 0 : oRun.nNumOpenPositionsLong = 0 : oRun.nNumOpenPositionsShort = 0
                oRun.nNumPositionsClosed += 1
                If dMove > 0 Then
                    oRun.nNumWinners += 1
                    dProfits += dPL
                    oRun.dAvgProfit = dProfits / oRun.nNumWinners
                ElseIf dMove < 0 Then
                    oRun.nNumLosers += 1
                    dLosses += dPL
                    oRun.dAvgLoss = dLosses / oRun.nNumLosers
                    oRun.dMaximumLoss = Math.Min(oRun.dMaximumLoss, dPL)
                End If
                adMoves.Add(dMove)
                oRun.dOptimalF = OptimalF(adMoves)
                asClosed.Add(String.Format(CultureInfo.InvariantCulture, "  order {0} at {1}: {2} a share, P/L {3}; equity {4}, {5} winners, {6} losers, optimal f {7}", nOrder,
                                           Num(oOrder.fCurrentPrice), Money(dMove), Money(dPL), Money(oRun.dCurrentEquity), oRun.nNumWinners, oRun.nNumLosers, Money(oRun.dOptimalF)))
            End If

            oRun.nEquityIndex = nOrder
            oRun.dPreviousDate = oRun.dCurrentDate
            oRun.dCurrentDate = oOrder.dDate
            Dim dSize As Double = oMethod.CalculateInvestment(oDP, oParameters, oRun, {oOrder}, 0, aoAll)
            Dim dQuantity As Double = If(oMethod.PositionUnit = enuPositionUnit.enuShares, dSize, dSize / oOrder.fCurrentPrice)
            oOrder.fQuantity = CSng(dQuantity)
            oOrder.fInvestment = CSng(Math.Abs(dQuantity) * oOrder.fCurrentPrice)
            oRun.dCurrentCash -= oOrder.fInvestment
            oRun.dCurrentBP = oRun.dCurrentCash
            oRun.dCurrentInvested = oOrder.fInvestment
            oRun.dABSInvested = oOrder.fInvestment
            oRun.dPercentInvested = oOrder.fInvestment / oRun.dCurrentEquity * 100
            oRun.nNumPositionsOpened += 1
            oRun.nNumOpenPositions = 1
            If oOrder.bLong Then oRun.nNumOpenPositionsLong = 1 Else oRun.nNumOpenPositionsShort = 1
            oRun.dEquityAtLastOrder = oRun.dCurrentEquity
            Console.WriteLine("  order {0} {1} {2} at {3}: {4}", nOrder + 1, oDP.DateText(anRecs(nOrder)), If(oOrder.bLong, "long", "short"), Num(oOrder.fCurrentPrice), Money(dSize))
        Next
        Console.WriteLine("closed positions (each at the next order's price):")
        asClosed.ForEach(AddressOf Console.WriteLine)
    End Sub

    ''' <summary>
    ''' The fraction f (in steps of 0.01) whose terminal wealth relative, the product over the trades of
    ''' 1 + f x move / |largest losing move|, is highest; 0 without a losing trade or where no f makes
    ''' wealth grow. Moves +2 and -1 give (1 + 2f)(1 - f), highest at f = 0.25.
    ''' </summary>
    Private Shared Function OptimalF(ByVal adMoves As List(Of Double)) As Double
        Dim dLargestLoss As Double = adMoves.Min()
        If dLargestLoss >= 0 Then Return 0
        Dim dBest As Double = 0
        Dim dBestTWR As Double = 1
        For nStep As Integer = 1 To 100
            Dim dF As Double = nStep / 100
            Dim dTWR As Double = adMoves.Aggregate(1.0, Function(dProduct, dMove) dProduct * (1 + dF * dMove / -dLargestLoss))
            If dTWR > dBestTWR Then
                dBest = dF
                dBestTWR = dTWR
            End If
        Next
        Return dBest
    End Function

    Private Shared Function Money(ByVal dValue As Double) As String
        Return dValue.ToString("0.####", CultureInfo.InvariantCulture)
    End Function

End Class
