' Tracks one position leg (symbol identity, entry and quote prices, quantity, margin and option
' settings) bound to a daily data provider and a historical-or-live flag given at construction.
' OptionLast, IV and Interest resolve the same way: by mode they ask the provider's OptionData for
' the historical or live contract keyed by the stored symbol, then read the value for a record
' index. In live mode IV short-circuits to the streamed IVActual on the newest record. Clone
' rebuilds an instance on the same provider and copies the state fields.
Option Strict On
Option Explicit On

Imports PortfolioSystem2011
Public Class CPositionInfo
    ''' <summary>
    ''' Daily provider used by OptionLast(nDailyRec), IV and Interest; it stays Nothing if the
    ''' constructor received Nothing, and those methods then throw NullReferenceException.
    ''' </summary>
    Private moDP As CNSDPBase
    ''' <summary>
    ''' True selects GetHistOptionContract, False selects GetOptionContract in every option lookup.
    ''' </summary>
    Private mbHistorical As Boolean

    Private mbOpen As Boolean
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    Private mnLegID As Integer

    Private mfEntryPrice As Single
    Private mfStockPriceAtEntry As Single
    Private mfQuantity As Single

    Private mfBid As Single
    Private mfAsk As Single
    Private mfLast As Single
    Private mfVolume As Single
    Private mfIV As Single

    Private mdMargin As Double

    'only set for OptionUnderlyers
    Private moContract As IOption

    'options only
    Private mnOrderClass As IOrder.enuOrderClass
    Private mbOptionITM As Boolean
    Private mnOptionExpiration As Integer
    Private mfOptionOffsetAmount As Single
    Private mnOptionRoll As Integer

    'pairs only
    Private mfPairPrice1 As Single
    Private mfPairPrice2 As Single
    Private mfPairWt1 As Single
    Private mfPairWt2 As Single

    ''' <summary>
    ''' A Nothing provider is accepted and leaves the instance unbound with mbHistorical False. Any
    ''' other provider must be daily with compression 1, so record indexes given to the lookups are
    ''' daily bar numbers; a weekly or compressed provider raises ArgumentException.
    ''' </summary>
    Public Sub New(ByVal oDP As CNSDPBase, ByVal bHistorical As Boolean)
        If oDP Is Nothing Then Exit Sub
        If oDP.Periodicity <> enuPeriodicity.enuPeriodDaily OrElse oDP.Compression <> 1 Then Throw New ArgumentException("CPosition Info needs to receive a daily DP!")
        moDP = oDP
        mbHistorical = bHistorical
    End Sub

    ''' <summary>
    ''' The clone shares the provider and the Contract object rather than copying them. IVActual and
    ''' the pair fields are not carried over, so the clone starts with zero for them.
    ''' </summary>
    Public Function Clone() As CPositionInfo
        ' Passing moDP back through the constructor re-runs its checks; because Nothing is
        ' accepted there, cloning an unbound instance also works.
        Dim oClone As New CPositionInfo(moDP, mbHistorical)

        oClone.Open = mbOpen
        oClone.Symbol = msSymbol
        oClone.Country = msCountry
        oClone.Exchange = msExchange
        oClone.SymbolType = mnSymbolType
        oClone.LegID = mnLegID
        oClone.EntryPrice = mfEntryPrice
        oClone.StockPriceAtEntry = mfStockPriceAtEntry
        oClone.Quantity = mfQuantity
        oClone.Ask = mfAsk
        oClone.Bid = mfBid
        oClone.Last = mfLast
        oClone.Volume = mfVolume
        oClone.Margin = mdMargin
        oClone.Contract = moContract

        oClone.OrderClass = mnOrderClass
        oClone.OptionITM = mbOptionITM
        oClone.OptionExpiration = mnOptionExpiration
        oClone.OptionOffsetAmount = mfOptionOffsetAmount
        oClone.OptionRoll = mnOptionRoll

        Return oClone
    End Function

    Public Property Symbol() As String
        Get
            Return msSymbol
        End Get
        Set(ByVal value As String)
            msSymbol = value
        End Set
    End Property

    Public Property Country() As String
        Get
            Return msCountry
        End Get
        Set(ByVal value As String)
            msCountry = value
        End Set
    End Property

    Public Property Exchange() As String
        Get
            Return msExchange
        End Get
        Set(ByVal value As String)
            msExchange = value
        End Set
    End Property

    Public Property SymbolType() As enuSymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal value As enuSymbolType)
            mnSymbolType = value
        End Set
    End Property

    Public Property LegID() As Integer
        Get
            Return mnLegID
        End Get
        Set(ByVal value As Integer)
            mnLegID = value
        End Set
    End Property

    Public Property Open() As Boolean
        Get
            Return mbOpen
        End Get
        Set(ByVal value As Boolean)
            mbOpen = value
        End Set
    End Property

    Public Property EntryPrice() As Single
        Get
            Return mfEntryPrice
        End Get
        Set(ByVal value As Single)
            mfEntryPrice = value
        End Set
    End Property

    Public Property StockPriceAtEntry() As Single
        Get
            Return mfStockPriceAtEntry
        End Get
        Set(ByVal value As Single)
            mfStockPriceAtEntry = value
        End Set
    End Property

    Public Property Quantity() As Single
        Get
            Return mfQuantity
        End Get
        Set(ByVal value As Single)
            mfQuantity = value
        End Set
    End Property

    Public Property Bid() As Single
        Get
            Return mfBid
        End Get
        Set(ByVal value As Single)
            mfBid = value
        End Set
    End Property

    Public Property Ask() As Single
        Get
            Return mfAsk
        End Get
        Set(ByVal value As Single)
            mfAsk = value
        End Set
    End Property

    Public Property Last() As Single
        Get
            Return mfLast
        End Get
        Set(ByVal value As Single)
            mfLast = value
        End Set
    End Property

    Public Property Volume() As Single
        Get
            Return mfVolume
        End Get
        Set(ByVal value As Single)
            mfVolume = value
        End Set
    End Property

    ''' <summary>
    ''' live streaming information - only for use with CLiveBB's
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IVActual() As Single
        Get
            Return mfIV
        End Get
        Set(ByVal value As Single)
            mfIV = value
        End Set
    End Property

    Public Property Margin() As Double
        Get
            Return mdMargin
        End Get
        Set(ByVal value As Double)
            mdMargin = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 when no contract matches the symbol, because the function then ends without
    ''' assigning a value. Both branches read from the provider given at construction.
    ''' </summary>
    Public Function OptionLast(ByVal nDailyRec As Integer) As Single
        'this function serves both for historical and live backtester
        'in live, optionlast info is retrieved from the oOption
        'in backtest, optionlast info is retrieved from the dailybar

        Dim oOC As IOptionContract = Nothing
        If mbHistorical = True Then
            oOC = moDP.OptionData.GetHistOptionContract(msSymbol)
        Else
            oOC = moDP.OptionData.GetOptionContract(msSymbol)
        End If
        If Not oOC Is Nothing Then
            Return oOC.Last(moDP, nDailyRec)
        End If
    End Function

    ''' <summary>
    ''' Same lookup as the other overload but against a caller-supplied provider and record index;
    ''' this provider is not checked for daily periodicity, so nRec indexes whatever bars oDP holds.
    ''' </summary>
    Public Function OptionLast(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Single
        'this function serves both for historical and live backtester
        'in live, optionlast info is retrieved from the oOption
        'in backtest, optionlast info is retrieved from the dailybar

        Dim oOC As IOptionContract = Nothing
        If mbHistorical = True Then
            oOC = oDP.OptionData.GetHistOptionContract(msSymbol)
        Else
            oOC = oDP.OptionData.GetOptionContract(msSymbol)
        End If
        If Not oOC Is Nothing Then
            Return oOC.Last(oDP, nRec)
        End If
    End Function


    ''' <summary>
    ''' In live mode a request for the newest bar returns the streamed IVActual instead of contract
    ''' history: with NumRec 250, nDailyRec 249 gives IVActual while 248 goes to HistIV. Historical
    ''' mode never takes this shortcut. Returns 0 if no contract is found.
    ''' </summary>
    Public Function IV(ByVal nDailyRec As Integer) As Single
        'this function serves both for historical and live backtester
        'in live, iv info is retrieved from the oOption
        'in backtest, iv info is retrieved from the dailybar
        Dim oOC As IOptionContract = Nothing

        If mbHistorical = True Then
            oOC = moDP.OptionData.GetHistOptionContract(msSymbol)
        Else
            If moDP.NumRec - 1 = nDailyRec Then Return IVActual

            oOC = moDP.OptionData.GetOptionContract(msSymbol)
        End If
        If Not oOC Is Nothing Then
            Return oOC.HistIV(moDP, nDailyRec)
        End If
    End Function

    ''' <summary>
    ''' Unlike IV there is no live shortcut, so live mode also reads HistInterest from the live
    ''' contract; a missing contract yields 0.
    ''' </summary>
    Public Function Interest(ByVal nDailyRec As Integer) As Single
        'this function serves both for historical and live backtester
        'in live, interest info is not available (only ivactual)
        'in backtest, interest info is retrieved from the dailybar

        Dim oOC As IOptionContract = Nothing
        If mbHistorical = True Then
            oOC = moDP.OptionData.GetHistOptionContract(msSymbol)
        Else
            oOC = moDP.OptionData.GetOptionContract(msSymbol)
        End If
        If Not oOC Is Nothing Then
            Return oOC.HistInterest(moDP, nDailyRec)
        End If
    End Function

    Public Property OrderClass() As IOrder.enuOrderClass
        Get
            Return mnOrderClass
        End Get
        Set(ByVal value As IOrder.enuOrderClass)
            mnOrderClass = value
        End Set
    End Property

    Public Property OptionExpiration() As Integer
        Get
            Return mnOptionExpiration
        End Get
        Set(ByVal value As Integer)
            mnOptionExpiration = value
        End Set
    End Property

    Public Property OptionITM() As Boolean
        Get
            Return mbOptionITM
        End Get
        Set(ByVal value As Boolean)
            mbOptionITM = value
        End Set
    End Property

    Public Property OptionOffsetAmount() As Single
        Get
            Return mfOptionOffsetAmount
        End Get
        Set(ByVal value As Single)
            mfOptionOffsetAmount = value
        End Set
    End Property

    Public Property OptionRoll() As Integer
        Get
            Return mnOptionRoll
        End Get
        Set(ByVal value As Integer)
            mnOptionRoll = value
        End Set
    End Property

    ''' <summary>
    ''' Held by reference; Clone hands the same IOption to the copy, so changes made through either
    ''' position show in both.
    ''' </summary>
    Public Property Contract() As IOption
        Get
            Return moContract
        End Get
        Set(ByVal value As IOption)
            moContract = value
        End Set
    End Property

End Class
