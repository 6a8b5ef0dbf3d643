' Holds the money arithmetic shared by broker code: forex commissions, margin-based and stock open
' profit and loss, tick rounding and date trimming, plus the display names of the automatic stop
' types. The open P&L routines multiply a price difference by the price factor and quantity. For
' forex, the difference is first divided by the instrument's exchange rate. They then add the
' margin amount from CalcMarginBasedInvestment and pass the sum through RoundPrice with a 0.01
' step. Each function uses the library's filtered handler, so a caught exception is logged and the
' function returns its type's default, 0 or an empty Date.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Public Module modBrokerSDK

#Region "Broker Constants"

    Public Const BrokerClient_Interface_GUID As String = "A87048E0-965A-4F8F-A1A0-A8538A853E6B"

    ' AUTOSTOP STRINGS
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
    Public Const STOP_N_BAR As String = "N-Bar"
    Public Const STOP_TRADE_SESSION_BOUNDARY As String = "Trade Session Boundary Stop"

#End Region

#Region "Broker Structures"

#End Region

#Region "Broker Functions"

    ''' <summary>
    ''' The commission is spread times pip size times price factor, with the conversion chosen by
    ''' CurrencyIndicator. For example, spread 2, pip 0.0001 and factor 100000 give 20 in the
    ''' counter currency. In the base-currency case with an entry value of 1.25, the result is 20 /
    ''' 1.25 = 16.
    ''' </summary>
    Public Function CalculateForexCommissions(ByVal oProfitData As IProfitData, ByVal fEntryValue As Single) As Double

        Dim sNativeInfo As String = String.Empty

        Try
            Dim dCommissions As Double

            If oProfitData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter Then
                dCommissions = oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor
            ElseIf oProfitData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyBase Then
                dCommissions = oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor / fEntryValue
            Else
                ' Any other indicator value converts through ProfitData.ExchangeRate; because
                ' these are floating-point divisions, a zero divisor here or in the base-currency
                ' case yields Infinity rather than an exception.
                dCommissions = oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor / oProfitData.ExchangeRate
            End If

            CalculateForexCommissions = dCommissions

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' Calculations based on Margin information
    Public Function CalcMarginBasedInvestment(ByVal fQuantity As Single, ByVal dMargin As Double) As Double

        Dim sNativeInfo As String = String.Empty

        Try
            ' Margin per unit times quantity, e.g. 500 × 2 = 1000; a negative quantity gives a
            ' negative amount.
            CalcMarginBasedInvestment = dMargin * fQuantity

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Forex positions are priced through the instrument's data provider, whose exchange rate is
    ''' set from the close at the last transaction's date and then divided out; other symbol types
    ''' use the position's own price factor.
    ''' </summary>
    Public Function CalcMarginBasedOpenPL(ByVal oPosition As IPosition, ByVal dClose As Double, ByVal fQuantity As Single, ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double

        Dim sNativeInfo As String = String.Empty
        Dim oInstrument As DataProvider.CNSDPBase
        Dim oSymbol As INSSymbol
        Dim dPL As Double

        Try
            If oPosition.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                oOTUtility.GetSymbolInfo((oPosition.Symbol), (oPosition.Country), oSymbol)
                ' If oSymbol is still Nothing after the lookup, or the position has no
                ' transactions, dPL stays 0 and only the margin amount is returned; And does not
                ' short-circuit, so NumTransactions is read even when oSymbol is Nothing.
                If (Not oSymbol Is Nothing) And (oPosition.NumTransactions > 0) Then
                    oInstrument = oTelvoDexager.GetDP(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType, oPosition.Periodicity, oPosition.Compression)
                    ' Called before the division on the next line, so ExchangeRate is read after
                    ' being set from the last transaction's date and dClose.
                    Call oInstrument.ProfitData.SetExchangeRate(oPosition.Transactions(oPosition.NumTransactions - 1).dTransDate, dClose)
                    dPL = (dClose - oPosition.EntryPrice) / oInstrument.ProfitData.ExchangeRate * oInstrument.ProfitData.PriceFactor * fQuantity
                End If
            Else
                ' Example: entry 100, close 102, factor 1 and quantity 10 give 20; with margin 5,
                ' the margin amount 50 is added for 70 before rounding.
                dPL = (dClose - oPosition.EntryPrice) * oPosition.PriceFactor * fQuantity
            End If

            dPL = dPL + CalcMarginBasedInvestment(fQuantity, oPosition.Margin)

            CalcMarginBasedOpenPL = RoundPrice(dPL, 0.01)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Order variant in which the difference is ExecutionPrice minus dEntry, and the forex rate is
    ''' set from the order's execution date and dEntry; only the symbol lookup is checked, with no
    ''' transaction count.
    ''' </summary>
    Public Function CalcMarginBasedOpenPL(ByVal oOrder As IOrder, ByVal dEntry As Double, ByVal fQuantity As Single, ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double

        Dim sNativeInfo As String = String.Empty
        Dim oInstrument As DataProvider.CNSDPBase
        Dim oSymbol As INSSymbol
        Dim dPL As Double

        Try
            If oOrder.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                oOTUtility.GetSymbolInfo(oOrder.Symbol, oOrder.Country, oSymbol)
                If (Not oSymbol Is Nothing) Then
                    oInstrument = oTelvoDexager.GetDP(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType, oOrder.Periodicity, oOrder.Compression)
                    Call oInstrument.ProfitData.SetExchangeRate(oOrder.ExecutionDate, dEntry)
                    dPL = (oOrder.ExecutionPrice - dEntry) / oInstrument.ProfitData.ExchangeRate * oInstrument.ProfitData.PriceFactor * fQuantity
                End If
            Else
                dPL = (oOrder.ExecutionPrice - dEntry) * oOrder.PriceFactor * fQuantity
            End If

            dPL = dPL + CalcMarginBasedInvestment(fQuantity, oOrder.Margin)

            CalcMarginBasedOpenPL = RoundPrice(dPL, 0.01)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Same arithmetic as the non-forex branch above without any symbol lookup, so a forex position
    ''' gets no exchange-rate conversion here.
    ''' </summary>
    Public Function CalcMarginBasedOpenPL(ByVal oPosition As IPosition, ByVal dClose As Double, ByVal fQuantity As Single) As Double

        Dim sNativeInfo As String = String.Empty

        Try
            Dim dPL As Double

            dPL = (dClose - oPosition.EntryPrice) * oPosition.PriceFactor * fQuantity
            dPL = dPL + CalcMarginBasedInvestment(fQuantity, oPosition.Margin)

            CalcMarginBasedOpenPL = RoundPrice(dPL, 0.01)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function CalcMarginBasedOpenPL(ByVal dEntryPrice As Double, ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal dClose As Double, ByVal fQuantity As Single) As Double

        Dim sNativeInfo As String = String.Empty

        Try
            Dim dPL As Double

            ' Variant for raw numbers, e.g. entry 1.5, close 1.6, factor 1000 and quantity 2 give
            ' 200 before the margin amount is added.
            dPL = (dClose - dEntryPrice) * dPriceFactor * fQuantity
            dPL = dPL + CalcMarginBasedInvestment(fQuantity, dMargin)

            CalcMarginBasedOpenPL = RoundPrice(dPL, 0.01)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' Calculations based only on Quantity, Entry and Price Factor
    Public Function CalcStocksOpenPL(ByVal fQuantity As Single, ByVal dClose As Double) As Double

        Dim sNativeInfo As String = String.Empty

        ' Returns quantity times close, which is the rounded market value rather than a difference
        ' from entry: 10 × 12.345 gives 123.45.
        Try
            ' Possibility to add dividends to be paid/collected on this investment vehicle

            CalcStocksOpenPL = RoundPrice(fQuantity * dClose, 0.01)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function CalcStocksOpenPL(ByVal fQuantity As Single, ByVal dEntryPrice As Double, ByVal dClose As Double) As Double

        Dim sNativeInfo As String = String.Empty

        ' Rounded gain per unit times quantity, e.g. 10 × (12.5 − 12) = 5.00; a short quantity
        ' below zero flips the sign.
        Try
            ' Possibility to add dividends to be paid/collected on this investment vehicle

            CalcStocksOpenPL = RoundPrice(fQuantity * (dClose - dEntryPrice), 0.01)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Snaps dLevel to the nearest multiple of dTickSize and removes floating-point residue by
    ''' rounding to the tick's decimal count. For example, 123.456 with tick 0.01 gives 12345.6,
    ''' then 12346 ticks, then 123.46.
    ''' </summary>
    Public Function RoundPrice(ByVal dLevel As Double, ByVal dTickSize As Double) As Double

        Dim sNativeInfo As String = String.Empty

        Try
            Dim nDigitPrecision As Integer
            Dim nTickSize As Long

            Try
                ' XOR level price is already in precision range
                If dLevel = 0 Then
                    RoundPrice = dLevel
                    Exit Function
                End If

                ' XOR tick size is not initialized
                If dTickSize <= 0 Then
                    RoundPrice = dLevel
                    Exit Function
                End If

                ' The tick's text keeps up to 15 fractional digits; for 0.01 the part after the
                ' point is "01", so two digits. A whole tick such as 1 prints with no point,
                ' IndexOf returns -1, and the full text "1" counts as one digit.
                Dim sTick As String = dTickSize.ToString("0.###############")
                nDigitPrecision = sTick.Substring(sTick.IndexOf(".") + 1).Length

                ' CLng rounds halves to even, so 2.5 ticks becomes 2; a quotient outside the Long
                ' range throws OverflowException, which is caught below by returning dLevel
                ' unchanged.
                nTickSize = CLng(dLevel / dTickSize)
                RoundPrice = Math.Round(nTickSize * dTickSize, nDigitPrecision)
            Catch Exp As OverflowException
                RoundPrice = dLevel
            End Try

            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function CleanDate(ByVal dDate As Date) As Date

        Dim sNativeInfo As String = String.Empty

        Try
            ' Rebuilds the date from its parts down to whole seconds, dropping fractional seconds
            ' and the Kind, so 10:15:30.789 becomes 10:15:30.000 with Kind Unspecified.
            Dim dCleanedDate As New Date(dDate.Year, dDate.Month, dDate.Day, dDate.Hour, dDate.Minute, dDate.Second)
            CleanDate = dCleanedDate

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#End Region

#Region "Broker Callbacks"

#End Region

#Region "Broker Variables"

    ' Initialized Date
    Public Const DATE_INVALID As Date = #12:00:00 AM#
    ''' <summary>
    ''' A lower bound kept separate from DATE_INVALID above, which is a time-only literal and
    ''' therefore equals an unassigned Date value.
    ''' </summary>
    Public Const DATE_EARLIEST As Date = #1/2/1970#

#End Region

End Module
