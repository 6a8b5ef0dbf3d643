Option Explicit On

Imports System.Runtime.InteropServices

Public Module modBrokerSDK
    Public Const BrokerClient_Interface_GUID As String = "0D5112B4-8851-4E34-AD33-9B9D12DAA592"

    'constants for the stop type to strategy block association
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

    '------------------------------------------------------------------------------------------------------------------------
    Public Function CalculateForexCommissions(oProfitData As IProfitData, fEntryValue As Single) As Double
        '------------------------------------------------------------------------------------------------------------------------
        ' Calculates commissions on forex
        '------------------------------------------------------------------------------------------------------------------------

        Dim sFnName As String = "modBrokerSDK.CalculateForexCommissions"

        ' Each Catch runs FilterNativeException as a filter, before the stack unwinds, so
        ' Marshal.GetExceptionPointers still refers to the live exception. If the filter returns
        ' False the exception goes on to the caller. If it returns True, the error is logged and
        ' the function returns its default value (0, False or Nothing).
        Try

            Dim dRetVal As Double

            ' With a counter currency the commission is spread * pip * price factor, for example 2
            ' * 0.0001 * 100000 = 20. With a base currency that figure is divided by the entry
            ' value, so 20 / 1.25 = 16. Otherwise it is divided by the exchange rate.
            If oProfitData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter Then
                dRetVal = oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor
            ElseIf oProfitData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyBase Then
                ' fEntryValue is widened to Double, so a zero value gives Infinity here, not an
                ' exception.
                dRetVal = oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor / fEntryValue
            Else
                dRetVal = oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor / oProfitData.ExchangeRate
            End If

            Return dRetVal

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)
        End Try

    End Function

    '---------------------------------------------------------------------------------------
    Public Function CalcMarginBasedInvestment(fQuantity As Single, dMargin As Double) As Double
        '---------------------------------------------------------------------------------------
        'Purpose:
        '   Computes the balance investment part of a margin-based transaction
        'Inputs:
        '   fQuantity: Quantity of instruments bought/sold
        '   dMargin:   Margin %
        'Outputs:
        '   Returns balance investment
        '---------------------------------------------------------------------------------------

        Dim sFnName As String = "modBrokerSDK.CalcMarginBasedInvestment"

        Try

            ' The margin is used as a plain multiplier: quantity 1000 with margin 0.02 gives 20.
            CalcMarginBasedInvestment = dMargin * fQuantity
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)

        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Function CalcMarginBasedOpenPL(oPosition As IPosition, dClose As Double, fQuantity As Single, oOTUtility As IOTUtility, oTelvoDexager As ITelvoDexager) As Double
        '------------------------------------------------------------------------------------------------------------------------------------------
        'Purpose:
        '   Computes the open P&L given a close price on a margin-based investment
        'Inputs:
        '   oPosition:      position object
        '   dClose:         price at which we compute the open P&L
        '   fQuantity:      instruments quantity
        '   oOTUtility:     utility object
        '   oTelvoDexager:   data manager
        'Outputs:
        '   Returns margin-based P&L
        '------------------------------------------------------------------------------------------------------------------------------------------

        Dim sFnName As String = "modBrokerSDK.CalcMarginBasedOpenPL"

        Try

            Dim dOpenPL As Double
            Dim oSymbolInfo As INSSymbol
            Dim oDP As CNSDPBase

            If oPosition.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                ' oSymbolInfo is declared without a value, so it is Nothing here unless
                ' GetSymbolInfo fills it.
                oOTUtility.GetSymbolInfo(oPosition.Symbol, oPosition.Country, oSymbolInfo)
                ' And evaluates both sides. That is harmless here because neither side
                ' dereferences oSymbolInfo. Without symbol info or transactions, the price part
                ' stays 0 and only the margin investment is returned.
                If (oSymbolInfo IsNot Nothing) And (oPosition.NumTransactions > 0) Then
                    oDP = oTelvoDexager.GetDP(oSymbolInfo.Symbol, oSymbolInfo.Country, oSymbolInfo.Exchange, oSymbolInfo.SymbolType, oPosition.Periodicity, oPosition.Compression)
                    ' The rate must be set before ExchangeRate is read on the next line. It is
                    ' taken at the date of the last transaction and at the close price.
                    oDP.ProfitData.SetExchangeRate(oPosition.Transactions(oPosition.NumTransactions - 1).dTransDate, dClose)
                    ' Example: entry 1.2000, close 1.2050, rate 1.2050, price factor 100000,
                    ' quantity 1 gives 0.005 / 1.205 * 100000 = 414.94, before the margin is
                    ' added.
                    dOpenPL = (dClose - oPosition.EntryPrice) / oDP.ProfitData.ExchangeRate * oDP.ProfitData.PriceFactor * fQuantity
                End If
            Else
                dOpenPL = (dClose - oPosition.EntryPrice) * oPosition.PriceFactor * fQuantity
            End If

            ' The margin investment is added to the price difference, so the result includes the
            ' margin part as well as the P&L.
            dOpenPL += CalcMarginBasedInvestment(fQuantity, oPosition.Margin)

            ' Rounded with the default 0.01 tick.
            Return RoundPrice(dOpenPL)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)

        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Function CalcMarginBasedOpenPL(oOrder As IOrder, dEntry As Double, fQuantity As Single, oOTUtility As IOTUtility, oTelvoDexager As ITelvoDexager) As Double
        '------------------------------------------------------------------------------------------------------------------------------------------
        'Purpose:
        '   Computes the open P&L given an entry price on a margin-based investment
        'Inputs:
        '   oOrder:         order object
        '   dEntry:         price at which we compute the open P&L
        '   fQuantity:      instruments quantity
        '   oOTUtility:     utility object
        '   oTelvoDexager:   data manager
        'Outputs:
        '   Returns margin-based P&L
        '------------------------------------------------------------------------------------------------------------------------------------------

        Dim sFnName As String = "modBrokerSDK.CalcMarginBasedOpenPL"

        Try

            Dim dOpenPL As Double
            Dim oSymbolInfo As INSSymbol
            Dim oDP As CNSDPBase

            If oOrder.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                oOTUtility.GetSymbolInfo(oOrder.Symbol, oOrder.Country, oSymbolInfo)
                ' Unlike the position overload, there is no transaction count to check. The rate
                ' comes from the order's execution date and dEntry.
                If oSymbolInfo IsNot Nothing Then
                    oDP = oTelvoDexager.GetDP(oSymbolInfo.Symbol, oSymbolInfo.Country, oSymbolInfo.Exchange, oSymbolInfo.SymbolType, oOrder.Periodicity, oOrder.Compression)
                    oDP.ProfitData.SetExchangeRate(oOrder.ExecutionDate, dEntry)
                    ' The subtraction is execution price minus dEntry, the reverse order of the
                    ' position overload's close minus entry.
                    dOpenPL = (oOrder.ExecutionPrice - dEntry) / oDP.ProfitData.ExchangeRate * oDP.ProfitData.PriceFactor * fQuantity
                End If
            Else
                dOpenPL = (oOrder.ExecutionPrice - dEntry) * oOrder.PriceFactor * fQuantity
            End If

            dOpenPL += CalcMarginBasedInvestment(fQuantity, oOrder.Margin)

            Return RoundPrice(dOpenPL)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)

        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Function CalcMarginBasedOpenPL(oPosition As IPosition, dClose As Double, fQuantity As Single) As Double
        '------------------------------------------------------------------------------------------------------------------------------------------
        'Purpose:
        '   Computes the open P&L given a close price on a margin-based investment
        'Inputs:
        '   oPosition:  position object
        '   dClose:     price at which we compute the open P&L
        '   fQuantity:  instruments quantity
        'Outputs:
        '   Returns margin-based P&L
        '------------------------------------------------------------------------------------------------------------------------------------------

        Dim sFnName As String = "modBrokerSDK.CalcMarginBasedOpenPL"

        Try

            ' No exchange rate is applied here, whatever the symbol type; only the price factor
            ' scales the difference.
            Return RoundPrice((dClose - oPosition.EntryPrice) * oPosition.PriceFactor * fQuantity + CalcMarginBasedInvestment(fQuantity, oPosition.Margin))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)

        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Function CalcMarginBasedOpenPL(dEntryPrice As Double, dMargin As Double, dPriceFactor As Double, dClose As Double, fQuantity As Single) As Double
        '------------------------------------------------------------------------------------------------------------------------------------------
        'Purpose:
        '   Computes the open P&L given a close price on a margin-based investment
        'Inputs:
        '   dEntryPrice:    entry price
        '   dMargin:        margin
        '   dPriceFactor:   price factor
        '   dClose:         price at which we compute the open P&L
        '   fQuantity:      instruments quantity
        'Outputs:
        '   Returns margin-based P&L
        '------------------------------------------------------------------------------------------------------------------------------------------

        Dim sFnName As String = "modBrokerSDK.CalcMarginBasedOpenPL"

        Try

            ' Example: entry 10, close 10.5, price factor 100, quantity 3, margin 2 gives 0.5 *
            ' 100 * 3 + 6 = 156.
            Return RoundPrice((dClose - dEntryPrice) * dPriceFactor * fQuantity + CalcMarginBasedInvestment(fQuantity, dMargin))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)

        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Function CalcStocksOpenPL(fQuantity As Single, dClose As Double) As Double
        '------------------------------------------------------------------------------------------------------------------------------------------
        'Purpose:
        '   Computes the open P&L for a stocks position given a close price
        'Inputs:
        '   fQuantity:      quantity
        '   dClose:         price at which we compute the open P&L
        'Outputs:
        '   Returns stocks P&L
        '------------------------------------------------------------------------------------------------------------------------------------------

        Dim sFnName As String = "modBrokerSDK.CalcStocksOpenPL"

        Try

            ' This is quantity times price, not a difference from an entry: 100 * 12.345 = 1234.5,
            ' rounded to 1234.5.
            Return RoundPrice(fQuantity * dClose)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)

        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Function CalcStocksOpenPL(fQuantity As Single, dEntryPrice As Double, dClose As Double) As Double
        '------------------------------------------------------------------------------------------------------------------------------------------
        'Purpose:
        '   Computes the open P&L for a stocks position given a close price
        'Inputs:
        '   fQuantity:      quantity
        '   dEntryPrice:    price at which we bought
        '   dClose:         price at which we compute the open P&L
        'Outputs:
        '   Returns stocks P&L
        '------------------------------------------------------------------------------------------------------------------------------------------

        Dim sFnName As String = "modBrokerSDK.CalcStocksOpenPL"

        Try

            ' Example: 100 * (12.50 - 12.00) = 50.
            Return RoundPrice(fQuantity * (dClose - dEntryPrice))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)

        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------
    Public Function RoundPrice(dLevel As Double, Optional dTickSize As Double = 0.01) As Double
        '------------------------------------------------------------------------------------------------------------------------
        'Purpose:
        '   Rounds a price level to a given tick size
        'Inputs:
        '   dLevel:         price level
        '   dTickSize:    tick size
        'Outputs:
        '   Returns rounded price
        '------------------------------------------------------------------------------------------------------------------------

        Dim sFnName As String = "modBrokerSDK.RoundPrice"

        Try

            Dim iDigits As Integer

            ' A zero level and a zero or negative tick are returned as given. This keeps a zero
            ' tick out of the division below.
            If dLevel = 0 Then
                RoundPrice = dLevel
            ElseIf dTickSize <= 0 Then
                RoundPrice = dLevel
            Else
                ' Decimals are counted from the tick's text after the "." separator: 0.01 gives
                ' "01", so 2 digits, and 0.25 gives 2. With no "." IndexOf returns -1 and the
                ' whole text is counted, so a tick of 1 gives 1 digit.
                iDigits = dTickSize.ToString.Substring(dTickSize.ToString.IndexOf(".") + 1).Length
                ' CLng rounds half to even, so 0.125 at tick 0.01 gives 12 ticks and 0.12, while
                ' 0.135 gives 14 ticks and 0.14. Math.Round then trims float noise from the
                ' multiply: 1235 * 0.01 can come out as 12.350000000000001 and is returned as
                ' 12.35.
                RoundPrice = Math.Round(CLng(dLevel / dTickSize) * dTickSize, iDigits)
            End If
        Catch ex As OverflowException
            RoundPrice = dLevel
        Catch except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(except, Err.Number, Err.Description, except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)
        End Try
    End Function

    '---------------------------------------------------------------------------------------
    Public Function CleanDate(dDate As Date) As Date
        '---------------------------------------------------------------------------------------
        'Purpose:   Accept a date and return a new date, eliminating milliseconds
        'Inputs:    dDate
        'Outputs:   Returns new clean date
        '---------------------------------------------------------------------------------------

        Dim sFnName As String = "modBrokerSDK.CleanDate"

        Try
            '	Return date (and nothing else)
            CleanDate = New Date(dDate.Year, dDate.Month, dDate.Day, dDate.Hour, dDate.Minute, dDate.Second)
        Catch except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(except, Err.Number, Err.Description, except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)
        End Try
    End Function

    ''' <summary>
    ''' This literal has no date part, so it equals the default Date value. A CleanDate that fails
    ''' and is logged returns a value equal to it.
    ''' </summary>
    Public Const DATE_INVALID As Date = #12:00:00 AM#
    Public Const DATE_EARLIEST As Date = #1/2/1970#

End Module

''' <summary>
''' CBaseLib object class
''' </summary>
<ComClass("64CCD3A7-BF33-4612-873D-95D43CE583F5", "0FB1843C-5310-48BF-86B1-ECAF46B3F3F7")>
Public Class CBaseLib

    '------------------------------------------------------------------------------------------------------------------------
    Public Sub InitError(sPath As String, sLogFileName As String, oMouse As INSMouse, oProcess As IOTProcessStatus)
        '------------------------------------------------------------------------------------------------------------------------
        'Purpose:
        '   Initializes error handling
        'Inputs:    sPath: error logfile path
        '           sLogFileName: errors logfile name
        '------------------------------------------------------------------------------------------------------------------------

        Dim sFnName As String = "CBaseLib.InitError"

        Try

            ' The log setup runs first. If it throws, goMouse and goProcess keep their earlier
            ' values.
            modOTError.InitError(sPath, sLogFileName)

            ' The two objects are kept in globals, so a later call replaces them for all users.
            goMouse = oMouse
            goProcess = oProcess

        Catch except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(except, Err.Number, Err.Description, except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)
        End Try
    End Sub

    '-----------------------------------------------------------------
    Public Function ErrorOccurred() As Boolean
        '-----------------------------------------------------------------
        ' Purpose: Returns true if an error has occurred
        ' A loudspeaker button will be displayed on the UI, allowing the
        ' user to trace the error, if TraceErrors is set and 
        ' DeveloperMode is on.
        ' Initialization: None
        ' Arguments: None
        ' Returns: True if an error has occured
        '-----------------------------------------------------------------

        Dim sFnName As String = "CBaseLib.ErrorOccurred"

        Try

            ErrorOccurred = modOTError.ErrorOccurred()

        Catch except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(except, Err.Number, Err.Description, except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)
        End Try
    End Function

    '-----------------------------------------------------------------
    Public Sub ResetError()
        '-----------------------------------------------------------------
        ' Purpose: Reset the error and clean the UI from the loudspeakers. 
        '   This internal function is called by ClearUserInterface
        ' Initialization: None
        ' Arguments: None
        ' Returns: Nothing
        '-----------------------------------------------------------------

        Dim sFnName As String = "CBaseLib.ResetError"

        Try

            modOTError.ResetError()

        Catch except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(except, Err.Number, Err.Description, except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)
        End Try
    End Sub

    '-----------------------------------------------------------------
    Public Function TaskErrorOccurred(ByRef sError As String) As Boolean
        '-----------------------------------------------------------------
        ' Purpose: Returns True if a task's error has occurred.
        ' Arguments: An error message is displayed on the UI if info is set
        '   and DeveloperMode is on. The message is returned as reference.
        ' Returns: True if a task error has occured
        '-----------------------------------------------------------------

        Dim sFnName As String = "CBaseLib.TaskErrorOccurred"

        Try
            ' sError is ByRef and is written only when a task error exists. Otherwise the caller's
            ' value is left as it was.
            If modOTError.TaskErrorOccurred Then
                sError = modOTError.TaskException.Message
                Return True
            Else
                Return False
            End If

        Catch except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(except, Err.Number, Err.Description, except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)
        End Try
    End Function

    '-----------------------------------------------------------------
    Public Sub ResetTaskError()
        '-----------------------------------------------------------------
        ' Purpose: Reset the task error and clean the UI from the loudspeakers. 
        ' This is routine is called externally, from the UI, to clean the
        '   error UI and variables.
        ' Initialization: None
        ' Arguments: None
        ' Returns: Nothing
        '-----------------------------------------------------------------

        Dim sFnName As String = "CBaseLib.ResetTaskError"

        Try

            modOTError.ResetTaskError()

        Catch except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(except, Err.Number, Err.Description, except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)
        End Try
    End Sub

    Public Sub TestErrorHandling(bErrorHasBeenSolved As Boolean)

        Dim sFnName As String = "CBaseLib.TestErrorHandling"

        Try

            ' IIf returns Object, hence the CInt. The number is -1 when bErrorHasBeenSolved is
            ' true and -2 otherwise. The raised error goes through this method's own filtered
            ' Catch.
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CSystemsLib.TestErrorHandling", "Testing error handling")

        Catch except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(except, Err.Number, Err.Description, except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)
        End Try
    End Sub

    Public Sub AddFilterException(sExceptionTypeName As String)

        Dim sFnName As String = "CBaseLib.AddFilterException"

        Try

            modOTError.AddFilterException(sExceptionTypeName)

        Catch except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(except, Err.Number, Err.Description, except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)
        End Try

    End Sub

    ''' <summary>
    ''' COM has no overloading, so COM clients see this overload under a generated name.
    ''' </summary>
    Public Sub AddFilterException(sExceptionTypeName As String, nErrorNr As Integer)

        Dim sFnName As String = "CBaseLib.AddFilterException"

        Try

            modOTError.AddFilterException(sExceptionTypeName, nErrorNr)

        Catch except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(except, Err.Number, Err.Description, except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)
        End Try

    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Public Sub InitSDK(delCreatePlottable As modMain.DelegateCreatePlottable, delLoadPlottableStrategyBlock As modMain.DelegateLoadPlottableStrategyBlock)
        '------------------------------------------------------------------------------------------------------------------------
        'Purpose:
        '   Initializes delegate function
        'Inputs:
        '   delCreatePlottable: delegate function that will create the specified plottable in a plottable collection
        '   delLoadPlottableStrategyBlock: delegate function that will load a strategy block associated to a plottable
        '------------------------------------------------------------------------------------------------------------------------

        Dim sFnName As String = "CBaseLib.InitSDK"

        Try

            ' Both delegates are stored without a check for Nothing, and each call replaces the
            ' earlier pair.
            gdelCreatePlottable = delCreatePlottable
            gdelLoadPlottableStrategyBlock = delLoadPlottableStrategyBlock

        Catch except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sFnName)
            LogError(except, Err.Number, Err.Description, except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFnName, False)
        End Try
    End Sub

End Class
