''' <summary>
''' The mode of leveraging a portfolio.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("5BC1F167-DAFB-412F-BC3E-1CC1B655CBD5")> _
Public Enum enuLeverageMode

    ''' <summary>
    ''' Two sentinels come before the usable modes: -1 for invalid and 0 for unset. Only 1 and 2
    ''' select a way to leverage, so code that reads this value must reject both sentinels before
    ''' acting on it.
    ''' </summary>
    enuInvalid = -1

    ' Leverage mode is not set.
    enuNotSet = 0

    ''' <summary>
    ''' This is the preferred method currently (1999) for increasing portfolio
    ''' risk, i.e., leveraging a portfolio.  In this method, the size of each trade is
    ''' not increased, but more trades are entered in the portfolio to increase its
    ''' risks/return.  In other words, both capital and portfolio heat are concentrated
    ''' equally over a greater number of trades, to increase their effect on equity
    ''' variability.
    ''' </summary>
    enuIncreaseNumberOfTrades = 1

    ''' <summary>
    ''' Increase trade size to increase portfolio risk.  In increasing trade size, three options
    ''' need to be considered; by increasing shares, by increasing dollars, or by increasing
    ''' portfolio percent.
    ''' When increasing the number of shares in each trade, portfolio heat remains a constant
    ''' percentage of the portfolio for each trade.  However, when measured in shares, the
    ''' number of shares of a proportionately more expensive stock will be always smaller
    ''' than those of a less expensive stock.  Similarly, when set as a mathematical constant,
    ''' such as a constant number of shares or a constant number of dollars for each trade,
    ''' portfolio heat becomes non-systematically variable over time, since it is being affected
    ''' variably by price fluxuations in the course of time.
    ''' </summary>
    enuIncreaseTradeSize = 2
End Enum
