' Holds the per-symbol figures used to turn price moves into profit, margin and transaction
' values: price factor, lot size, leverage, pip, spread, and a margin and an exchange rate that
' each have a default and a current value. SetProfitData (or the shared GetProfitData) resets
' everything to defaults and then reads symbol settings for futures and forex; for forex pairs
' with no currency indicator it also locates two USD cross-rate data series through
' GetForexExtraDP. Calculate, SetMargin and SetExchangeRate then find a record date in those
' series to fill the current values. The Margin and ExchangeRate properties prefer those current
' values over the defaults when they are positive. Most members catch errors with On Error, log
' them and leave the member's default return value.
Option Strict Off
Option Explicit On

Imports EldeLin
<ComClass("BFA1F8B8-BE5F-400E-A69A-BB0346278D9D", "9EDACD36-9111-4E23-B9B0-80172F649FB7")> Partial Public Class CProfitData
    ' Part of the Common Databank Library
    ' Need
    ' - currency indicator to indicate the value of the trading currency to the currency that the profit is measured in
    ' - symbol margin - the % of the indicator value needed as deposit
    ' - exchange rate currency to convert from the trading currency to the currency.
    '   used to calculate profit/losses, transaction values
    ' - lot size - used to calculated share quantities

    Implements IComparable
    Implements IProfitData

    ''' <summary>
    ''' Named results used for return values and flags in place of literal True and False.
    ''' </summary>
    Private Const TRUE_RESULT As Boolean = True
    Private Const FALSE_RESULT As Boolean = False

    Private mnSymbolType As enuSymbolType
    Private mnCurrencyIndicator As enuGlobalCurrencyIndicator
    Private msCommodity As String = String.Empty
    Private mdDefaultMargin As Double
    Private mdDefaultExchangeRate As Double
    ''' <summary>
    ''' Filled by SetCalculatedFields or SetMarginInternal; zero or less means no current margin, so
    ''' Margin falls back to mdDefaultMargin.
    ''' </summary>
    Private mdCurrentMargin As Double
    ''' <summary>
    ''' Filled by SetCalculatedFields or SetExchangeRateInternal; zero or less makes ExchangeRate
    ''' fall back to mdDefaultExchangeRate.
    ''' </summary>
    Private mdCurrentExchangeRate As Double
    ''' <summary>
    ''' Multiplier applied to prices: 1 unless the symbol supplies one, and for forex-base symbols
    ''' also multiplied by the price adjustment from CalculateAdjustments.
    ''' </summary>
    Private mdPriceFactor As Double
    Private mdLotSize As Double
    Private mdLeverage As Double
    Private mdPip As Double
    Private mdSpread As Double
    ''' <summary>
    ''' The symbol's typical price, compared with the last close in CalculateAdjustments; zero or
    ''' less disables that adjustment.
    ''' </summary>
    Private mfTypicalPrice As Single
    Private mfPriceAdjustment As Single
    ''' <summary>
    ''' The symbol's own data, and the pair data the margin and exchange rate are read from.
    ''' </summary>
    Private moDPRun As CNSDPBase
    ''' <summary>
    ''' Series of the commodity's first currency against USD, whose closes give the margin when no
    ''' currency indicator is set; Nothing when none was found.
    ''' </summary>
    Private moDPMargin As CNSDPBase
    ''' <summary>
    ''' Series of the commodity's second currency against USD, whose closes give the exchange rate
    ''' when no currency indicator is set.
    ''' </summary>
    Private moDPExchangeRate As CNSDPBase
    ''' <summary>
    ''' True when the pair chosen for the series starts with "USD", so its close is an amount per
    ''' USD and must be read the other way round.
    ''' </summary>
    Private mbDPMarginUSDBase As Boolean
    Private mbDPExchangeRateUSDBase As Boolean
    ''' <summary>
    ''' While False, the next SetMargin or SetExchangeRate repeats the series lookup;
    ''' GetForexExtraDP sets it through its ByRef argument.
    ''' </summary>
    Private mbMarginDPUpdated As Boolean
    Private mbExchangeRateDPUpdated As Boolean

    ''' <summary>
    ''' The error an On Error handler caught, as an exception for LogError.
    ''' </summary>
    Private Shared Function COMErrorHandler() As Exception
        ' Err.GetException turns the current Err state into an exception, so this only has meaning
        ' inside an ErrorHandler block.
        Return Err.GetException()
    End Function

    ''' <summary>
    ''' Reads Err.Number and Err.Description as well, so it must run before Err is cleared, which is
    ''' why every handler calls it first.
    ''' </summary>
    Private Shared Sub LogError(ByVal oException As Exception)
        EldeLin.modOTError.LogError(oException, Err.Number, Err.Description, False)
    End Sub

    Public Property CurrencyIndicator() As enuGlobalCurrencyIndicator Implements EldeLin.IProfitData.CurrencyIndicator
        Get
            On Error GoTo ErrorHandler
            CurrencyIndicator = mnCurrencyIndicator

            Exit Property
ErrorHandler:
            LogError(COMErrorHandler)
        End Get

        Set(ByVal Value As enuGlobalCurrencyIndicator)
            mnCurrencyIndicator = Value
        End Set
    End Property


    Public Property DefaultMargin() As Double Implements EldeLin.IProfitData.DefaultMargin
        Get
            DefaultMargin = mdDefaultMargin
        End Get

        Set(ByVal Value As Double)
            mdDefaultMargin = Value
        End Set
    End Property


    Public Property DefaultExchangeRate() As Double Implements EldeLin.IProfitData.DefaultExchangeRate
        Get
            DefaultExchangeRate = mdDefaultExchangeRate
        End Get

        Set(ByVal Value As Double)
            mdDefaultExchangeRate = Value
        End Set
    End Property

    Public Property PriceFactor() As Double Implements EldeLin.IProfitData.PriceFactor
        Get
            PriceFactor = mdPriceFactor
        End Get
        Set(ByVal Value As Double)
            mdPriceFactor = Value
        End Set
    End Property

    Public Property LotSize() As Double Implements EldeLin.IProfitData.LotSize
        Get
            LotSize = mdLotSize
        End Get
        Set(ByVal Value As Double)
            mdLotSize = Value
        End Set
    End Property

    Public ReadOnly Property PriceAdjustment() As Single Implements EldeLin.IProfitData.PriceAdjustment
        Get
            PriceAdjustment = mfPriceAdjustment
        End Get

    End Property

    Public Property Leverage() As Double Implements EldeLin.IProfitData.Leverage
        Get
            On Error GoTo ErrorHandler
            Leverage = mdLeverage
            Exit Property
ErrorHandler:
            LogError(COMErrorHandler)
        End Get
        Set(ByVal Value As Double)
            mdLeverage = Value
        End Set
    End Property
    Public Property Pip() As Double Implements EldeLin.IProfitData.Pip
        Get
            Pip = mdPip
        End Get
        Set(ByVal Value As Double)
            mdPip = Value
        End Set
    End Property

    Public Property Spread() As Double Implements EldeLin.IProfitData.Spread
        Get
            Spread = mdSpread
        End Get
        Set(ByVal Value As Double)
            mdSpread = Value
        End Set
    End Property

    Public Property SymbolType() As enuSymbolType Implements EldeLin.IProfitData.SymbolType
        Get
            SymbolType = mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property

    ''' <summary>
    ''' A positive current margin wins; otherwise the default is returned, which SetProfitData
    ''' leaves at 1 or the symbol's margin.
    ''' </summary>
    Public ReadOnly Property Margin() As Double Implements EldeLin.IProfitData.Margin
        Get
            If mdCurrentMargin > 0 Then
                Margin = mdCurrentMargin
            Else
                Margin = mdDefaultMargin
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only the current value is checked. Because SetMarginInternal first copies the default into
    ''' the current value, after any SetMargin call this is also True whenever the default is
    ''' positive.
    ''' </summary>
    Public ReadOnly Property IsMarginValid() As Boolean Implements EldeLin.IProfitData.IsMarginValid
        Get
            IsMarginValid = mdCurrentMargin > 0.0#
        End Get
    End Property
    ''' <summary>
    ''' Same rule as Margin: a current rate of zero or less falls back to the default.
    ''' </summary>
    Public ReadOnly Property ExchangeRate() As Double Implements EldeLin.IProfitData.ExchangeRate
        Get
            If mdCurrentExchangeRate > 0 Then
                ExchangeRate = mdCurrentExchangeRate
            Else
                ExchangeRate = mdDefaultExchangeRate
            End If
        End Get
    End Property
    ''' <summary>
    ''' Reports how the exchange-rate series is quoted, so callers can tell whether its closes were
    ''' used directly or inverted.
    ''' </summary>
    Public ReadOnly Property ExchangeRateUSDBase() As Boolean Implements EldeLin.IProfitData.ExchangeRateUSDBase
        Get
            ExchangeRateUSDBase = mbDPExchangeRateUSDBase
        End Get
    End Property

    ''' <summary>
    ''' Returns a new instance filled by SetProfitData; oDP must not be Nothing, as SetProfitData
    ''' reads its symbol type and records.
    ''' </summary>
    Public Shared Function GetProfitData(ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase) As CProfitData
        ' convenience function to give the caller the option
        ' of getting a new object back
        Dim oProfitData As CProfitData

        oProfitData = New CProfitData

        oProfitData.SetProfitData(oSymbol, oDP)

        Return oProfitData

    End Function
    ''' <summary>
    ''' Builds through the first overload and then overrides the current margin and exchange rate;
    ''' on any error it logs and returns Nothing.
    ''' </summary>
    Public Shared Function GetProfitData(ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dMargin As Double, ByVal dExchangeRate As Double) As CProfitData
        ' convenience function to give the caller the option
        ' of getting a new object back, with a set margin
        Dim oProfitData As CProfitData

        On Error GoTo ErrorHandler
        oProfitData = GetProfitData(oSymbol, oDP)
        oProfitData.SetCalculatedFields(dMargin, dExchangeRate)


        '-----------------------------------------
        GetProfitData = oProfitData
        Exit Function
ErrorHandler:
        LogError(COMErrorHandler)

    End Function


    Public Function IsValid() As Boolean
        On Error GoTo ErrorHandler

        ' Only a forex symbol with no currency indicator can fail; forex-base, future and other
        ' types, and forex with an indicator, are always valid.
        If mnSymbolType = enuSymbolType.enuSymbolTypeForex _
           And mnCurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyNotPresent Then
            ' Example: a default margin of 0 with a margin series that is Nothing or empty makes
            ' the symbol invalid, while a default margin of 0.5 alone is enough to pass this
            ' check.
            If mdDefaultMargin = 0 And (moDPMargin Is Nothing OrElse moDPMargin.NumRec = 0) Then
                IsValid = FALSE_RESULT
                Exit Function
            End If
            If mdDefaultExchangeRate = 0 And (moDPExchangeRate Is Nothing OrElse moDPExchangeRate.NumRec = 0) Then
                IsValid = FALSE_RESULT
                Exit Function
            End If
        End If
        IsValid = TRUE_RESULT

        Exit Function
ErrorHandler:
        LogError(COMErrorHandler)
    End Function

    ' IProfitData members to avoid interface implementation clashes in derived classes
    Private Function EldeLin_IProfitDataIsValid() As Boolean Implements EldeLin.IProfitData.IsValid
        Return (Me.IsValid())
    End Function

    ''' <summary>
    ''' Resets every setting, then reads only what the symbol type needs: futures stop after margin
    ''' and price factor, and forex and forex-base go on to currency, spread, pip, leverage and the
    ''' cross-rate series.
    ''' </summary>
    Public Sub SetProfitData(ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase)
        ' oSymbol and oDP should be the same item !

        '--------------------------------------------------------
        ' Record everything related to the profit calculations
        ' separately so we can handle futures, etc more simply
        ' later.
        '--------------------------------------------------------
        On Error GoTo ErrorHandler

        ' Clean any leftovers
        moDPRun = oDP
        ' Series left from an earlier symbol are dropped so they can never be read for the new
        ' one.
        moDPExchangeRate = Nothing
        moDPMargin = Nothing

        ' if no symbol, used default for data point
        If oSymbol Is Nothing Then
            ' Without a symbol the type comes from the data series and the commodity is empty, so
            ' later commodity-length checks find fewer than six characters.
            mnSymbolType = oDP.SymbolType
            msCommodity = String.Empty
        Else
            mnSymbolType = oSymbol.SymbolType
            msCommodity = oSymbol.Commodity
        End If

        ' Baseline values kept by every type that exits early below.
        mdPriceFactor = 1                   ' default of 1 for everything but futures
        mdLotSize = 1000                    ' default to 1000 for everything
        mdDefaultMargin = 0                 ' default of 0 for everything but forex symbols
        mdSpread = 0                        ' default of 0 for everything but forex symbols
        mdDefaultMargin = 1                 ' default of 1 for everything
        mdDefaultExchangeRate = 1           ' default of 1 for everything
        mdPip = 0                           ' default to 0 for everything but forex symbols
        mnCurrencyIndicator = 0             ' default to 0 for everything but forex symbols
        mdLeverage = 1                      ' default to 1 for everything else
        mfPriceAdjustment = 0
        mfTypicalPrice = 0

        ' Symbols that are not futures, forex or forex-base keep the baseline values and get no
        ' price adjustment.
        If mnSymbolType <> enuSymbolType.enuSymbolTypeFuture And mnSymbolType <> enuSymbolType.enuSymbolTypeForexBase And mnSymbolType <> enuSymbolType.enuSymbolTypeForex Then
            Exit Sub
        End If

        ' get profitdata for futures
        ' NOTE: symbol could be NOTHING
        '######################################################
        '### margin
        '--------------------------------------------------------
        mdDefaultMargin = oSymbol.Margin
        ' A future whose symbol gives a margin of 0 keeps price factor 1 and lot size 1000; forex
        ' types carry on even with a 0 margin.
        If mnSymbolType <> enuSymbolType.enuSymbolTypeForex And mnSymbolType <> enuSymbolType.enuSymbolTypeForexBase And mdDefaultMargin = 0 Then
            Exit Sub
        End If

        '######################################################
        ' price factor
        '--------------------------------------------------------
        mdPriceFactor = oSymbol.PriceFactor
        ' A zero price factor becomes 1 and ends setup for futures and forex; a forex-base symbol
        ' keeps the 0 and continues.
        If mdPriceFactor = 0 And mnSymbolType <> enuSymbolType.enuSymbolTypeForexBase Then
            mdPriceFactor = 1
            Exit Sub
        End If

        '######################################################
        mdLotSize = oSymbol.LotSize
        mfTypicalPrice = oSymbol.TypicalPrice

        ' The remaining steps only apply to forex and forex-base symbols.
        If mnSymbolType = enuSymbolType.enuSymbolTypeForex Or mnSymbolType = enuSymbolType.enuSymbolTypeForexBase Then
            mnCurrencyIndicator = oSymbol.GlobalCurrencyIndicator

            ' get forex spread data
            '--------------------------------------------------------
            mdSpread = oSymbol.Spread

            ' get forex exchange rate
            '--------------------------------------------------------
            mdDefaultExchangeRate = oSymbol.CurrencyRate
            ' A zero rate would zero every converted value, so it falls back to 1.
            If mdDefaultExchangeRate = 0 Then mdDefaultExchangeRate = 1 ' make sure we always have an exchange rate

            ' get forex pip data
            '--------------------------------------------------------
            mdPip = oSymbol.Pip

            ' get leverage
            '--------------------------------------------------------
            mdLeverage = oSymbol.Leverage
            ' Zero or negative leverage would divide by zero or flip signs in SetMarginInternal,
            ' so it becomes 100.
            If mdLeverage <= 0 Then mdLeverage = 100

            '--------------------------------------------------------
            If mnCurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyNotPresent Then
                ' Default the exchange rate DPs
                ' these can be set later once the actual record dates are selected
                If oSymbol.Commodity.Length >= 6 Then
                    ' Only set these DPs ff we have a base/quote currency based commodity
                    moDPMargin = GetForexExtraDP(oSymbol.Commodity, TRUE_RESULT, oDP, mbDPMarginUSDBase, mbMarginDPUpdated)
                    moDPExchangeRate = GetForexExtraDP(oSymbol.Commodity, FALSE_RESULT, oDP, mbDPExchangeRateUSDBase, mbExchangeRateDPUpdated)
                Else
                    moDPMargin = Nothing  ' not posisble to set these DPs, so avoid need to ever have to check for them or set them again
                    mbMarginDPUpdated = TRUE_RESULT
                    moDPExchangeRate = Nothing  ' not posisble to set these DPs, so avoid need to ever have to check for them or set them again
                    mbExchangeRateDPUpdated = TRUE_RESULT
                End If
            Else
                ' With a currency indicator, the rates come from the value passed to SetMargin and
                ' SetExchangeRate, so no series is kept.
                moDPMargin = Nothing
                moDPExchangeRate = Nothing
            End If
        End If
        ' The last close is the newest price, which CalculateAdjustments compares with the typical
        ' price; an empty series skips the adjustment.
        If oDP.NumRec > 0 Then CalculateAdjustments(oDP.Close(oDP.NumRec - 1))

        Exit Sub
ErrorHandler:
        LogError(COMErrorHandler)

    End Sub
    ''' <summary>
    ''' Stores both values as given with no checks; zero or negative values make Margin and
    ''' ExchangeRate fall back to their defaults.
    ''' </summary>
    Public Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)
        On Error GoTo ErrorHandler

        ' Setup the static values that relate to currency calculations
        mdCurrentMargin = dMargin
        mdCurrentExchangeRate = dExchangeRate

        Exit Sub
ErrorHandler:
        LogError(COMErrorHandler)
    End Sub
    Private Sub EldeLin_IProfitDataSetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double) Implements EldeLin.IProfitData.SetCalculatedFields
        Me.SetCalculatedFields(dMargin, dExchangeRate)
    End Sub
    ''' <summary>
    ''' Fills both current values for one record of the running series; each half runs on its own,
    ''' so a failed margin lookup does not stop the exchange-rate one.
    ''' </summary>
    Public Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double)
        On Error GoTo ErrorHandler

        SetMargin(nMarginRecord, dMarginPrice)
        SetExchangeRate(nExchangeRateRecord, dExchangeRatePrice)

        Exit Sub
ErrorHandler:
        LogError(COMErrorHandler)
    End Sub
    Private Sub EldeLin_IProfitDataCalculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double) Implements EldeLin.IProfitData.Calculate
        Me.Calculate(nMarginRecord, dMarginPrice, nExchangeRateRecord, dExchangeRatePrice)
    End Sub
    ''' <summary>
    ''' Looks up by record index of the running series; the date passed on is ignored because the
    ''' index is non-negative.
    ''' </summary>
    Public Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
        On Error GoTo ErrorHandler

        SetMargin = SetMarginInternal(nRecord, #12:00:00 AM#, dExchangeRate)

        Exit Function
ErrorHandler:
        LogError(COMErrorHandler)
    End Function
    Private Function EldeLin_IProfitDataSetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean Implements EldeLin.IProfitData.SetMargin
        Return Me.SetMargin(nRecord, dExchangeRate)
    End Function

    ''' <summary>
    ''' Passes index -1 so SetMarginInternal finds the record by this date instead.
    ''' </summary>
    Public Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
        On Error GoTo ErrorHandler

        SetMargin = SetMarginInternal(-1, dDate, dExchangeRate)

        Exit Function
ErrorHandler:
        LogError(COMErrorHandler)
    End Function
    Private Function EldeLin_IProfitDataSetMargin1(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean Implements EldeLin.IProfitData.SetMargin
        Return Me.SetMargin(dDate, dExchangeRate)
    End Function
    ''' <summary>
    ''' Record-index form; the date passed on is ignored because the index is non-negative.
    ''' </summary>
    Public Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
        On Error GoTo ErrorHandler
        SetExchangeRate = SetExchangeRateInternal(nRecord, #12:00:00 AM#, dExchangeRate)

        Exit Function
ErrorHandler:
        LogError(COMErrorHandler)
    End Function
    Private Function EldeLin_IProfitDataSetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean Implements EldeLin.IProfitData.SetExchangeRate
        Return Me.SetExchangeRate(nRecord, dExchangeRate)
    End Function

    ''' <summary>
    ''' Passes index -1 so SetExchangeRateInternal finds the record by this date.
    ''' </summary>
    Public Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
        On Error GoTo ErrorHandler
        SetExchangeRate = SetExchangeRateInternal(-1, dDate, dExchangeRate)

        Exit Function
ErrorHandler:
        LogError(COMErrorHandler)
    End Function
    Private Function EldeLin_IProfitDataSetExchangeRate1(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean Implements EldeLin.IProfitData.SetExchangeRate
        Return Me.SetExchangeRate(dDate, dExchangeRate)
    End Function
    Public Function UseMargin() As Boolean
        ' NOT all instruments (futures, foreign exchange) need an
        ' indicator to calculate profit/losses. Some only need the
        ' price factor AND the share price
        On Error GoTo ErrorHandler

        ' Matches the three types for which SetProfitData reads margin and price factor from the
        ' symbol.
        UseMargin = (mnSymbolType = enuSymbolType.enuSymbolTypeForex Or mnSymbolType = enuSymbolType.enuSymbolTypeForexBase Or mnSymbolType = enuSymbolType.enuSymbolTypeFuture)

        Exit Function
ErrorHandler:
        LogError(COMErrorHandler)
    End Function

    Private Function EldeLin_IProfitDataUseMargin() As Boolean Implements EldeLin.IProfitData.UseMargin
        Return Me.UseMargin()
    End Function
    ''' <summary>
    ''' Only forex-base symbols with a positive typical price and a positive close are adjusted; all
    ''' others keep their price factor.
    ''' </summary>
    Public Sub CalculateAdjustments(ByVal fClose As Single)
        On Error GoTo ErrorHandler

        If mnSymbolType <> enuSymbolType.enuSymbolTypeForexBase OrElse mfTypicalPrice <= 0 OrElse fClose <= 0 Then Exit Sub

        mfPriceAdjustment = CalculatePriceAdjustment(mfTypicalPrice, fClose)
        ' The factor is multiplied, not replaced, so each call scales it again; SetProfitData
        ' resets it to the symbol's value first.
        mdPriceFactor *= mfPriceAdjustment

        Exit Sub
ErrorHandler:
        LogError(COMErrorHandler)    ' Suppress all errors
    End Sub
    Private Sub EldeLin_IProfitDataCalculateAdjustments(ByVal fClose As Single) Implements EldeLin.IProfitData.CalculateAdjustments
        Me.CalculateAdjustments(fClose)
    End Sub
    ''' <summary>
    ''' Returns the power of ten that brings the close to the scale of the typical price, or 0 when
    ''' either price is not positive.
    ''' </summary>
    Public Function CalculatePriceAdjustment(ByVal fTypicalPrice As Single, ByVal fClose As Single) As Single
        On Error GoTo ErrorHandler

        If fTypicalPrice <= 0 OrElse fClose <= 0 Then
            ' safety catch
            CalculatePriceAdjustment = 0
            Exit Function
        End If

        Dim fTypicalLogBase10 As Double
        Dim fCloseLogBase10 As Double
        Dim fDifference As Double
        Dim fAdjustment As Double

        fTypicalLogBase10 = Math.Log10(fTypicalPrice)
        fCloseLogBase10 = Math.Log10(fClose)
        ' Difference of the two prices in orders of magnitude, e.g. typical 100 and close 1 give 2
        ' - 0 = 2.
        fDifference = fTypicalLogBase10 - fCloseLogBase10

        ' A difference within ±1 leaves prices alone. Above 1 it rounds down, so 2.3 gives 100;
        ' below -1 it rounds up, so typical 1 and close 150 give -2.176, rounded to -2, for 0.01.
        If fDifference > 1 Then
            fAdjustment = 10 ^ Math.Floor(fDifference)
        ElseIf fDifference < -1 Then
            fAdjustment = 10 ^ Math.Ceiling(fDifference)
        Else
            fAdjustment = 1
        End If

        ' Five places keep factors down to 0.00001; a difference of -6 or less gives 0.000001 or
        ' smaller, which rounds to 0.
        CalculatePriceAdjustment = Math.Round(fAdjustment, 5) ' limit the returned value to 5 decimal points

        Exit Function
ErrorHandler:
        LogError(COMErrorHandler) ' Suppress all errors

    End Function
    ''' <summary>
    ''' Finds a USD cross-rate series for one currency of a six-character pair, downloading missing
    ''' data in real mode, and returns Nothing if neither symbol form is usable. bDPUSDBase reports
    ''' whether the first form tried starts with "USD", and bDPUpdated reports whether the lookup
    ''' counts as done.
    ''' </summary>
    Private Function GetForexExtraDP(ByVal sCommodity As String, ByVal bBaseCurrency As Boolean, ByVal oDP As CNSDPBase, ByRef bDPUSDBase As Boolean, ByRef bDPUpdated As Boolean) As CNSDPBase
        ' Sericesforex currency pair comprises of 6 characteers
        ' characters 1-3 = currency to be converted FROM
        ' characters 4-6 = currency to be converted TO
        Dim oRTData As IOTRTData
        Dim sCurrency As String
        Dim sSymbol As String

        ' bBaseCurrency selects characters 1-3, otherwise 4-6; for "EURGBP" that is "EUR" or
        ' "GBP".
        sCurrency = TIIf(bBaseCurrency, sCommodity.Substring(0, 3).ToUpper, sCommodity.Substring(3, 3).ToUpper)

        ' JPY is tried as "USDJPY", every other currency as currency plus "USD", for example
        ' "GBPUSD".
        If sCurrency = "JPY" Then
            sSymbol = "USD" & sCurrency
        Else
            sSymbol = sCurrency & "USD"
        End If

        bDPUSDBase = sSymbol.StartsWith("USD")
        ' Resolves the real-time data reference for the pair on the running series' country,
        ' exchange and symbol type.
        oRTData = goIDataServer.GetDataReference(sSymbol, oDP.Country, oDP.Exchange, oDP.SymbolType, Nothing, Nothing)
        With oRTData
            If Not (.InvalidSymbol) Then
                ' A download is attempted only in real mode with a connected server and a
                ' real-time feed, and only if the data for this periodicity and compression is not
                ' fully loaded. Otherwise the flag is set from whether no download could still be
                ' due.
                If goGlobals.Mode = [enuMode].REAL_MODE AndAlso goIDataServer.Connected AndAlso goGlobals.RealTimeDataFeed AndAlso Not .DataLoadDonePC(oDP.Periodicity, oDP.Compression) Then
                    bDPUpdated = True
                    Dim dtLastDownloadError As Date
                    Dim bDownloadOK As Boolean
                    ' gcolDownloadFailures maps a symbol to the time of its last failed download;
                    ' a failure less than 5 minutes ago skips this attempt, and an older one is
                    ' removed so a new failure can be added.
                    If gcolDownloadFailures.TryGetValue(sSymbol, dtLastDownloadError) Then
                        ' Wait 5 minutes before trying to re-download
                        bDownloadOK = Date.Now.Subtract(dtLastDownloadError).TotalMinutes > 5
                        If bDownloadOK Then
                            gcolDownloadFailures.Remove(sSymbol)
                        End If
                    Else
                        bDownloadOK = True
                    End If
                    If bDownloadOK Then
                        goProcess.ProcessMajor = TL("Downloading data for %1...", sSymbol)
                        Try
                            ' Runs in the calling thread, so the process messages and this call
                            ' occur in order before the series is read.
                            .RequestAllMissingData(TRUE_RESULT, 30, True, True)
                            goProcess.ProcessMajor = TL("Download data for %1 completed.", sSymbol)
                        Catch ex As Exception
                            ' Recording the failure time starts the 5-minute wait for this symbol.
                            gcolDownloadFailures.Add(sSymbol, Date.Now)
                            LogException(ex, False)
                            goProcess.ProcessMajor = TL("%1: Download data error.", sSymbol)
                            ' A modal message box, so this point waits for the user before the
                            ' lookup goes on.
                            MessageBox.Show(TL("Failed to download the data for %1%2%3", sSymbol, vbNewLine, ex.Message), TL("Data Download Failure"), MessageBoxButtons.OK)
                        End Try
                    End If
                Else
                    ' Archive Mode, downloading data failed, or the required DataPoint has been completed downloaded
                    bDPUpdated = goGlobals.Mode <> [enuMode].REAL_MODE OrElse Not goGlobals.RealTimeDataFeed OrElse .DataLoadDonePC(oDP.Periodicity, oDP.Compression) OrElse (goProfile IsNot Nothing AndAlso Not goProfile.IsRTProfile)
                End If
                ' Get Exchange Rate DPs to set these rather than just return the DP (to be ssued only once in this function)
                If Not .InvalidSymbol Then
                    ' Same country, exchange, type, periodicity and compression as the running
                    ' series, so that dates found there can be matched by FindRecordByDate.
                    GetForexExtraDP = oDP.GetDPExEx(sSymbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression, True)
                End If
            End If
        End With
        ' An unknown symbol, or a series that came back with no records, makes it try the reversed
        ' pair, e.g. "USDGBP" after "GBPUSD"; a Nothing result from a valid symbol does not
        ' trigger this.
        If oRTData.InvalidSymbol OrElse (GetForexExtraDP IsNot Nothing AndAlso GetForexExtraDP.NumRec = 0) Then
            ' Forex pair didn't work - try expezrimental "inverttng the currencies" approach
            ' This allows us to handle non-US Dollar base currencies
            If sCurrency = "JPY" Then
                sSymbol = sCurrency & "USD"
            Else
                sSymbol = "USD" & sCurrency
            End If
            oRTData = goIDataServer.GetDataReference(sSymbol, oDP.Country, oDP.Exchange, oDP.SymbolType, Nothing, Nothing)
            With oRTData
                If Not (.InvalidSymbol) Then
                    If goGlobals.Mode = [enuMode].REAL_MODE AndAlso goIDataServer.Connected AndAlso goGlobals.RealTimeDataFeed AndAlso Not .DataLoadDonePC(oDP.Periodicity, oDP.Compression) Then
                        bDPUpdated = True
                        Dim dtLastDownloadError As Date
                        Dim bDownloadOK As Boolean
                        If gcolDownloadFailures.TryGetValue(sSymbol, dtLastDownloadError) Then
                            ' Wait 5 minutes before trying to re-download
                            bDownloadOK = Date.Now.Subtract(dtLastDownloadError).TotalMinutes > 5
                            If bDownloadOK Then
                                gcolDownloadFailures.Remove(sSymbol)
                            End If
                        Else
                            bDownloadOK = True
                        End If
                        If bDownloadOK Then
                            goProcess.ProcessMajor = TL("Downloading data for %1...", sSymbol)
                            Try
                                .RequestAllMissingData(TRUE_RESULT, 30, True, True)
                                goProcess.ProcessMajor = TL("Download data for %1 completed.", sSymbol)
                            Catch ex As Exception
                                gcolDownloadFailures.Add(sSymbol, Date.Now)
                                LogException(ex, False)
                                goProcess.ProcessMajor = TL("%1: Download data error.", sSymbol)
                                MessageBox.Show(TL("Failed to download the data for %1%2%3.", sSymbol, vbNewLine, ex.Message), TL("Data Download Failure"), MessageBoxButtons.OK)
                            End Try
                        End If
                    Else
                        ' Archive Mode, downloading data failed, or the required DataPoint has been completed downloaded
                        bDPUpdated = goGlobals.Mode <> [enuMode].REAL_MODE OrElse Not goGlobals.RealTimeDataFeed OrElse .DataLoadDonePC(oDP.Periodicity, oDP.Compression) OrElse (goProfile IsNot Nothing AndAlso Not goProfile.IsRTProfile)
                    End If
                    ' Get Exchange Rate DPs to set these rather than just return the DP (to be ssued only once in this function)
                    If Not .InvalidSymbol Then
                        GetForexExtraDP = oDP.GetDPExEx(sSymbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression, True)
                    End If
                Else
                    ' No form of the pair exists, so the lookup is marked done to stop retries,
                    ' and the result stays Nothing.
                    bDPUpdated = TRUE_RESULT
                End If
            End With
        End If
    End Function
    ''' <summary>
    ''' Sets the current margin from an indicator rule or from a cross-rate close on the matching
    ''' date, scaled by price factor and leverage; it returns False when the series or date cannot
    ''' be found, leaving the default margin as the current one.
    ''' </summary>
    Private Function SetMarginInternal(ByVal nRecord As Integer, ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
        Dim nDPNoDate As Integer
        Dim dMargin As Double
        On Error GoTo ErrorHandler

        ' Set first so every early exit leaves a usable value; non-forex types end here with the
        ' default.
        mdCurrentMargin = mdDefaultMargin  ' use fallback as not yet able to set the actual margin
        If mnSymbolType = enuSymbolType.enuSymbolTypeForex Or mnSymbolType = enuSymbolType.enuSymbolTypeForexBase Then
            If mnCurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter Then
                ' With the counter currency indicator, the caller's rate is the margin rate; with
                ' the base indicator the rate is 1.
                dMargin = dExchangeRate
            ElseIf mnCurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyBase Then
                dMargin = 1
            Else
                ' The series lookup runs lazily here when SetProfitData's attempt left it pending.
                If Not mbMarginDPUpdated Then
                    If msCommodity.Length >= 6 Then
                        moDPMargin = GetForexExtraDP(msCommodity, TRUE_RESULT, moDPRun, mbDPMarginUSDBase, mbMarginDPUpdated)
                    Else
                        moDPMargin = Nothing
                        mbMarginDPUpdated = TRUE_RESULT
                    End If
                    ' Forced True whatever GetForexExtraDP reported, so this method tries the
                    ' lookup at most once per SetProfitData.
                    mbMarginDPUpdated = TRUE_RESULT
                End If
                If moDPMargin Is Nothing Then
                    SetMarginInternal = FALSE_RESULT
                    Exit Function
                End If
                ' A non-negative index is turned into the running series' date at that record;
                ' otherwise dDate is used directly.
                If nRecord >= 0 Then
                    If moDPRun Is Nothing Then
                        SetMarginInternal = FALSE_RESULT
                        Exit Function
                    End If
                    nDPNoDate = moDPMargin.FindRecordByDate(moDPRun.Date(nRecord))
                Else
                    nDPNoDate = moDPMargin.FindRecordByDate(dDate)
                End If
                ' A negative result means the date is not in the cross-rate series, so the default
                ' margin stays in place.
                If nDPNoDate < 0 Then
                    SetMarginInternal = FALSE_RESULT
                    Exit Function
                End If
                ' A USD-first pair is inverted; e.g. a "USDJPY" close of 110 gives 1/110 ≈
                ' 0.00909, while a "EURUSD" close of 1.1 is used as 1.1.
                If mbDPMarginUSDBase Then
                    dMargin = 1 / moDPMargin.Close(nDPNoDate)
                Else
                    dMargin = moDPMargin.Close(nDPNoDate)
                End If
            End If
            ' Example: rate 1.1, price factor 1 and leverage 100 give 0.011; rate 0.00909 gives
            ' 0.0000909, rounded to 0.0001.
            mdCurrentMargin = Math.Round(dMargin * mdPriceFactor / mdLeverage, 4)
        End If
        SetMarginInternal = TRUE_RESULT

        Exit Function
ErrorHandler:
        LogError(COMErrorHandler)
    End Function
    ''' <summary>
    ''' Same flow as SetMarginInternal for the exchange rate, with the indicator cases swapped and
    ''' no leverage or price-factor scaling.
    ''' </summary>
    Private Function SetExchangeRateInternal(ByVal nRecord As Integer, ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
        Dim nDPNoDate As Integer
        On Error GoTo ErrorHandler

        mdCurrentExchangeRate = mdDefaultExchangeRate  ' use fallback as not yet able to set the actual exchange rate
        If mnSymbolType = enuSymbolType.enuSymbolTypeForex Or mnSymbolType = enuSymbolType.enuSymbolTypeForexBase Then
            If mnCurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter Then
                ' With the counter indicator, amounts are already in the counter currency, so the
                ' rate is 1; with the base indicator the caller's rate is used.
                mdCurrentExchangeRate = 1
            ElseIf mnCurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyBase Then
                mdCurrentExchangeRate = dExchangeRate
            Else
                ' Same lazy lookup as for margin, again forced to run at most once.
                If Not mbExchangeRateDPUpdated Then
                    If msCommodity.Length >= 6 Then
                        moDPExchangeRate = GetForexExtraDP(msCommodity, FALSE_RESULT, moDPRun, mbDPExchangeRateUSDBase, mbExchangeRateDPUpdated)
                    Else
                        moDPExchangeRate = Nothing
                        mbExchangeRateDPUpdated = TRUE_RESULT
                    End If
                    mbExchangeRateDPUpdated = TRUE_RESULT
                End If
                If moDPExchangeRate Is Nothing Then
                    SetExchangeRateInternal = FALSE_RESULT
                    Exit Function
                End If
                If nRecord >= 0 Then
                    If moDPRun Is Nothing Then
                        SetExchangeRateInternal = FALSE_RESULT
                        Exit Function
                    End If
                    nDPNoDate = moDPExchangeRate.FindRecordByDate(moDPRun.Date(nRecord))
                Else
                    nDPNoDate = moDPExchangeRate.FindRecordByDate(dDate)
                End If
                If nDPNoDate < 0 Then
                    SetExchangeRateInternal = FALSE_RESULT
                    Exit Function
                End If
                ' Opposite of the margin rule: a USD-first close is used as is, and otherwise it
                ' is inverted, e.g. a "GBPUSD" close of 1.25 gives 0.8.
                If mbDPExchangeRateUSDBase Then
                    mdCurrentExchangeRate = moDPExchangeRate.Close(nDPNoDate)
                Else
                    mdCurrentExchangeRate = 1 / moDPExchangeRate.Close(nDPNoDate)
                End If
            End If
            ' The stored rate is never negative, whichever branch set it.
            mdCurrentExchangeRate = Math.Abs(mdCurrentExchangeRate)
        End If
        SetExchangeRateInternal = TRUE_RESULT

        Exit Function
ErrorHandler:
        LogError(COMErrorHandler)
    End Function

    ''' <summary>
    ''' Orders by type, price factor, default and current margin, default and current exchange rate,
    ''' spread and pip, returning the first non-zero result.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer
        Dim oCompare As CProfitData
        Dim nCompare As Integer

        On Error GoTo ErrorHandler

        ' Under Option Strict Off, this implicit cast fails for an object of another type, and a
        ' Nothing argument fails on the first field read; both go to the handler, which returns 0.
        oCompare = obj

        nCompare = CInt(mnSymbolType).CompareTo(CInt(oCompare.mnSymbolType)) : If nCompare <> 0 Then CompareTo = nCompare : Exit Function
        nCompare = mdPriceFactor.CompareTo(oCompare.mdPriceFactor) : If nCompare <> 0 Then CompareTo = nCompare : Exit Function
        nCompare = mdDefaultMargin.CompareTo(oCompare.mdDefaultMargin) : If nCompare <> 0 Then CompareTo = nCompare : Exit Function
        nCompare = mdCurrentMargin.CompareTo(oCompare.mdCurrentMargin) : If nCompare <> 0 Then CompareTo = nCompare : Exit Function
        nCompare = mdDefaultExchangeRate.CompareTo(oCompare.mdDefaultExchangeRate) : If nCompare <> 0 Then CompareTo = nCompare : Exit Function
        nCompare = mdCurrentExchangeRate.CompareTo(oCompare.mdCurrentExchangeRate) : If nCompare <> 0 Then CompareTo = nCompare : Exit Function
        nCompare = mdSpread.CompareTo(oCompare.mdSpread) : If nCompare <> 0 Then CompareTo = nCompare : Exit Function
        nCompare = mdPip.CompareTo(oCompare.mdPip) : If nCompare <> 0 Then CompareTo = nCompare : Exit Function

        ' All compared fields match; lot size, leverage, commodity and currency indicator are not
        ' part of the ordering.
        CompareTo = 0

        Exit Function
ErrorHandler:
        LogError(COMErrorHandler)
    End Function

    Private Function System_IComparable_CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Return Me.CompareTo(obj)
    End Function
End Class
