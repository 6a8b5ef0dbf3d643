''' <summary>
''' Holds the broker SDK's shared constants and helper functions for open profit/loss, price
''' rounding and dates. Margin-based open P/L is the price move times a price factor times quantity,
''' plus the margin times quantity. For forex, the helpers first look up the symbol and fetch its
''' data provider. They then set that provider's exchange rate and divide the price move by it, so
''' setting the rate must happen before it is read. Stock P/L is rounded to 0.01 through RoundPrice,
''' which snaps any value to the nearest multiple of a tick size.
''' </summary>
Public Module modBrokerSDK

#Region "Public constants"
    ' BrokerSDK
    ' GUID for Brokers - IBuySell interfaces
    ' canged to one string  - the Ansi supposes..
    Public Const BrokerClient_Interface_GUID As String = "76D74467-74D0-44A2-A54B-C5CE50BBC68C"

    ' Active Stop Types
    Public Const STOP_FIXED_LOSS As String = "Fixed Loss Stop"
    Public Const STOP_FIXED_PROFIT As String = "Fixed Profit Stop"
    Public Const STOP_POSITION_FIXED_LOSS As String = "Position Fixed Loss Stop"
    Public Const STOP_POSITION_FIXED_PROFIT As String = "Position Fixed Profit Stop"
    Public Const STOP_TRAILING_PROFIT As String = "Simple Trailing Profit Stop"
    Public Const STOP_POSITION_TRAILING_PROFIT As String = "Simple Position Trailing Profit Stop"
    Public Const STOP_FIXED_BELOW_PRICE As String = "Below Price Stop"
    Public Const STOP_FIXED_ABOVE_PRICE As String = "Above Price Stop"
    Public Const STOP_UP_TRAILING As String = "Up Trailing Stop"
    Public Const STOP_DOWN_TRAILING As String = "Down Trailing Stop"
    Public Const STOP_POSITION_TRAILING_PROFIT_FULL As String = "Position Trailing Profit Stop"
    Public Const STOP_POSITION_EXPIRATION As String = "Position Expiration Exit"
    ' Period Stops
    Public Const STOP_N_BAR As String = "N-Bar"
    Public Const STOP_TRADE_SESSION_BOUNDARY As String = "Trade Session Boundary Stop"
#End Region

    ' BrokerSDK
#Region "Open P/L calculations"
    ''' <summary>
    ''' Spread times pip times price factor is left as is when quoted in the counter currency,
    ''' divided by the entry value for the base currency, and otherwise divided by the exchange
    ''' rate; e.g. spread 2, pip 0.0001, factor 100000 gives 20, or 16 with a base-currency entry
    ''' value of 1.25.
    ''' </summary>
    Public Function CalculateForexCommissions(ByVal oProfitData As IProfitData, ByVal fEntryValue As Single) As Double
        If oProfitData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter Then
            Return oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor
        ElseIf oProfitData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyBase Then
            Return oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor / fEntryValue
        Else
            Return oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor / oProfitData.ExchangeRate
        End If
    End Function

    Public Function CalcMarginBasedInvestment(ByVal fQuantity As Single, ByVal dMargin As Double) As Double
        Return dMargin * fQuantity
    End Function


    ''' <summary>
    ''' For a forex position whose symbol is not found or that has no transactions, no branch
    ''' returns, so the result is the Double default of 0.
    ''' </summary>
    Public Function CalcMarginBasedOpenPL(ByVal oPosition As IPosition, ByVal dClose As Double, ByVal fQuantity As Single, ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
        Dim oSymbol As INSSymbol

        If oPosition.SymbolType = enuSymbolType.enuSymbolTypeForex Then

            oOTUtility.GetSymbolInfo(oPosition.Symbol, oPosition.Country, oSymbol)

            If Not oSymbol Is Nothing And oPosition.NumTransactions > 0 Then

                Dim oDP As CNSDPBase = oTelvoDexager.GetDP(oSymbol.Symbol, oSymbol.Country, String.Empty, oSymbol.SymbolType, oPosition.Periodicity, oPosition.Compression)

                ' The exchange rate is set from the last transaction's date and dClose, and must
                ' be set before ProfitData.ExchangeRate is read on the next line.
                oDP.ProfitData.SetExchangeRate(oPosition.Transactions(oPosition.NumTransactions - 1).dTransDate, dClose)


                Return (((dClose - oPosition.EntryPrice) / oDP.ProfitData.ExchangeRate) * oDP.ProfitData.PriceFactor * fQuantity) + CalcMarginBasedInvestment(fQuantity, oPosition.Margin)
            End If

        Else
            Return ((dClose - oPosition.EntryPrice) * oPosition.PriceFactor * fQuantity) + CalcMarginBasedInvestment(fQuantity, oPosition.Margin)
        End If

    End Function

    ''' <summary>
    ''' Order variant: the move is ExecutionPrice minus dEntry, the reverse of the position
    ''' overloads, and the rate is set at the execution date; an unknown forex symbol yields 0.
    ''' </summary>
    Public Function CalcMarginBasedOpenPL(ByVal oOrder As IOrder, ByVal dEntry As Double, ByVal fQuantity As Single, ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
        Dim oSymbol As INSSymbol

        If oOrder.SymbolType = enuSymbolType.enuSymbolTypeForex Then

            oOTUtility.GetSymbolInfo(oOrder.Symbol, oOrder.Country, oSymbol)

            If Not oSymbol Is Nothing Then

                Dim oDP As CNSDPBase = oTelvoDexager.GetDP(oSymbol.Symbol, oSymbol.Country, String.Empty, oSymbol.SymbolType, oOrder.Periodicity, oOrder.Compression)

                oDP.ProfitData.SetExchangeRate(oOrder.ExecutionDate, dEntry)


                Return (((oOrder.ExecutionPrice - dEntry) / oDP.ProfitData.ExchangeRate) * oDP.ProfitData.PriceFactor * fQuantity) + CalcMarginBasedInvestment(fQuantity, oOrder.Margin)
            End If

        Else
            Return ((oOrder.ExecutionPrice - dEntry) * oOrder.PriceFactor * fQuantity) + CalcMarginBasedInvestment(fQuantity, oOrder.Margin)
        End If

    End Function


    ''' <summary>
    ''' No forex conversion or lookups; e.g. entry 100, close 102, factor 50, quantity 2, margin
    ''' 1000 gives 2*50*2 + 2*1000 = 2200.
    ''' </summary>
    Public Function CalcMarginBasedOpenPL(ByVal oPosition As IPosition, ByVal dClose As Double, ByVal fQuantity As Single) As Double
        Return ((dClose - oPosition.EntryPrice) * oPosition.PriceFactor * fQuantity) + CalcMarginBasedInvestment(fQuantity, oPosition.Margin)
    End Function

    Public Function CalcMarginBasedOpenPL(ByVal dEntryPrice As Double, ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal dClose As Double, ByVal fQuantity As Single) As Double
        Return ((dClose - dEntryPrice) * dPriceFactor * fQuantity) + CalcMarginBasedInvestment(fQuantity, dMargin)
    End Function

    ''' <summary>
    ''' Market value rather than a gain: quantity times close, rounded to cents.
    ''' </summary>
    Public Function CalcStocksOpenPL(ByVal fQuantity As Single, ByVal dClose As Double) As Double
        Return RoundPrice(fQuantity * dClose, 0.01)
    End Function

    Public Function CalcStocksOpenPL(ByVal fQuantity As Single, ByVal dEntryPrice As Double, ByVal dClose As Double) As Double
        Return RoundPrice(fQuantity * (dClose - dEntryPrice), 0.01)
    End Function

#End Region

#Region "Price functions"


    ''' <summary>
    ''' Snaps dLevel to the nearest multiple of dTickSize, then rounds to as many decimals as the
    ''' tick's text shows; e.g. level 1.23456 and tick 0.01: "0.01" gives 2 decimals, 123.456
    ''' becomes 123, result 1.23. CLng rounds halves to even.
    ''' </summary>
    Public Function RoundPrice(ByVal dLevel As Double, ByVal dTickSize As Double) As Double
        Try
            ' Comparing a Double with Nothing compares with 0, so a zero level, or a zero or
            ' negative tick below, is returned unchanged.
            If dLevel = Nothing Then
                Return dLevel
            End If
            If dTickSize <= Nothing Then
                Return dLevel
            End If
            Dim sTick As String = dTickSize.ToString("0.###############")
            ' A whole tick such as 5 has no "."; IndexOf gives -1, so the whole string "5" is
            ' taken and 1 decimal is used.
            Dim nDecimals As Integer = sTick.Substring(sTick.IndexOf(".") + 1).Length

            Return Math.Round(CLng(dLevel / dTickSize) * dTickSize, nDecimals)
        Catch oOfError As OverflowException
            ' happens for the mouse not having a value at all
            Return dLevel
        End Try

    End Function

#End Region

#Region "Dates"
    ''' <summary>
    ''' Rebuilds the date from its parts down to seconds, dropping any fraction of a second; the
    ''' result's Kind is Unspecified.
    ''' </summary>
    Public Function CleanDate(ByVal dDate As DateTime) As DateTime
        Return New Date(dDate.Year, dDate.Month, dDate.Day, dDate.Hour, dDate.Minute, dDate.Second)
    End Function

    ''' <summary>
    ''' The DateTime default value, which is also what an uninitialised Date holds.
    ''' </summary>
    Public Const DATE_INVALID As DateTime = Nothing
    Public Const DATE_EARLIEST As DateTime = #1/2/1970#
#End Region

End Module
