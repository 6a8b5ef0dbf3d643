' Exposes per-bar time fields and company fundamentals as functions of the indicator language, and
' each one returns a Single array. The time functions read SymbolData.ArrDate and fill one element
' for each record from 0 to NumRec - 1, so their output lines up index for index with the loaded
' bars. NumBarsSinceOpen also asks SymbolData for a daily trade period and for the chart's own
' trade period, then measures how far each bar sits from the record of its trade date. Every
' fundamental function forwards to PluginData with the source "Fundamental" and a two-element
' Single array; only the first element and the quarters-back value differ. All functions share one
' guard: an exception that passes FilterNativeException is logged with native details, and the
' function then returns Nothing.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.OSDateTime
Imports Editor
Imports System.Windows.Forms
Imports OSIndicators
Imports OSUtility
Imports OSUtility.Enumerations
Imports OSIndicators.OSIndi
Imports OSGraphs
Imports OSEditor.OSEditor

Partial Public Module _modIndicators

    ''' <summary>
    ''' Returns the calendar day of each bar's date. SymbolData must already be loaded, with ArrDate
    ''' holding at least NumRec dates, because every index up to NumRec - 1 is read directly.
    ''' </summary>
    <COTLanguageFunctions(), _
    CProperty("BarDayOfMonth", "", "Time", "", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function BarDayOfMonth() As Single()
        ' Starts empty and is handed to FilterNativeException in the Catch filter; whatever text
        ' it holds afterwards is appended to the log entry under the native-exception heading.
        Dim strErrInfo As String = String.Empty
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    BarDayOfMonth - Day of the Month for each Bar
            ' ==========================================================================
            Dim aryDate() As Date = SymbolData.ArrDate
            ' The upper bound NumRec - 1 gives exactly NumRec slots. With NumRec = 0 the bound is
            ' -1, so the array is empty, the loop body never runs and an empty array is returned.
            Dim aryBarDayOfMonth(SymbolData.NumRec - 1) As Single

            For intIndex As Integer = 0 To SymbolData.NumRec - 1
                ' Date.Day runs from 1 to 31. A bar dated the 15th stores 15, converted to Single
                ' by the assignment.
                aryBarDayOfMonth(intIndex) = aryDate(intIndex).Day
            Next intIndex

            ' The result holds one value per record, in the same order as ArrDate.
            Return aryBarDayOfMonth
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            ' Runs only when the filter returns True. The function then ends without a Return, so
            ' the caller gets Nothing instead of an array. When the filter returns False, the
            ' exception is not caught here and propagates to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Same read-and-convert loop as BarDayOfMonth, but stores the weekday number of each bar's
    ''' date.
    ''' </summary>
    <COTLanguageFunctions(), _
    CProperty("BarDayOfWeek", "", "Time", "", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function BarDayOfWeek() As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    BarDayOfWeek - The Day of the Week for each Bar
            ' ==========================================================================
            Dim aryDate() As Date = SymbolData.ArrDate
            Dim aryBarDayOfWeek(SymbolData.NumRec - 1) As Single

            For intIndex As Integer = 0 To SymbolData.NumRec - 1
                ' DayOfWeek is an enum numbered Sunday = 0 through Saturday = 6. A bar on a
                ' Wednesday stores 3 and one on a Saturday stores 6, so a weekday test compares
                ' against these numbers, not against names.
                aryBarDayOfWeek(intIndex) = aryDate(intIndex).DayOfWeek
            Next intIndex

            Return aryBarDayOfWeek
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            ' Callers get Nothing after a logged failure, not a zero-filled array.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the ordinal day within the year for each bar's date, using the same loop over NumRec
    ''' records.
    ''' </summary>
    <COTLanguageFunctions(), _
    CProperty("BarDayOfYear", "", "Time", "", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function BarDayOfYear() As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    BarDayOfYear - Day of Year for each Bar
            ' ==========================================================================
            Dim aryDate() As Date = SymbolData.ArrDate
            Dim aryBarDayOfYear(SymbolData.NumRec - 1) As Single

            For intIndex As Integer = 0 To SymbolData.NumRec - 1
                ' DayOfYear runs from 1 to 365, or to 366 in leap years. 1 February gives 32,
                ' while 1 March gives 60 in a common year and 61 in a leap year, so the same
                ' calendar date can differ by one between years.
                aryBarDayOfYear(intIndex) = aryDate(intIndex).DayOfYear
            Next intIndex

            Return aryBarDayOfYear
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the hour component of each bar's timestamp.
    ''' </summary>
    <COTLanguageFunctions(), _
    CProperty("BarHour", "", "Time", "", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function BarHour() As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    BarHour - Hour of the bar for each bar
            ' ==========================================================================
            Dim aryDate() As Date = SymbolData.ArrDate
            Dim aryBarHour(SymbolData.NumRec - 1) As Single

            For intIndex As Integer = 0 To SymbolData.NumRec - 1
                ' Hour uses a 24-hour clock from 0 to 23, so a bar stamped 14:30 stores 14. Dates
                ' with no time portion store 0.
                aryBarHour(intIndex) = aryDate(intIndex).Hour
            Next intIndex

            Return aryBarHour
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the minute component of each bar's timestamp.
    ''' </summary>
    <COTLanguageFunctions(), _
    CProperty("BarMinute", "", "Time", "", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function BarMinute() As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    BarMinute - Minute of the bar for each bar
            ' ==========================================================================
            Dim aryDate() As Date = SymbolData.ArrDate
            Dim aryBarMinute(SymbolData.NumRec - 1) As Single

            For intIndex As Integer = 0 To SymbolData.NumRec - 1
                ' Minute runs from 0 to 59 and ignores the hour, so bars at 09:30 and 14:30 both
                ' store 30.
                aryBarMinute(intIndex) = aryDate(intIndex).Minute
            Next intIndex

            Return aryBarMinute
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' For every bar, finds the trade date that a one-unit daily trade period assigns to it, then
    ''' counts the bar's distance from that trade date. It uses record positions when a record for
    ''' that date exists and TBO values otherwise.
    ''' </summary>
    <COTLanguageFunctions(), _
    CProperty("NumBarsSinceOpen", "", "Time", "", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function NumBarsSinceOpen() As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    NumBarsSinceOpen - Number of bars since the last day session open
            '
            ' 20080730: Redefined, use Trade Hours Profile
            ' ==========================================================================

            With SymbolData
                ' Trade period for the chart's current Periodicity and Compression. It is looked
                ' up once before the loop and used only in the fallback branch, to turn a trade
                ' date into a TBO value.
                Dim tpBar As INSTradePeriodPC = .TradePeriod(.Periodicity, .Compression)
                ' One-unit daily trade period. Its MakeTradeDate supplies each bar's reference
                ' date, so bars that map to the same trade date share one reference point.
                Dim tp1 As INSTradePeriodPC = .TradePeriod(enuPeriodicity.enuPeriodDaily, 1)

                Dim aryDate() As DateTime = .ArrDate
                ' One slot per record, sized like the other time functions; NumRec = 0 gives an
                ' empty result.
                Dim aryNumBarsSinceOpen(.NumRec - 1) As Single

                For intI As Integer = 0 To .NumRec - 1
                    ' Recomputed for each bar, so the reference moves forward whenever the bars
                    ' cross into a new trade date.
                    Dim dtDateD As DateTime = tp1.MakeTradeDate(aryDate(intI))
                    ' Index of a record carrying that trade date; the test below treats any
                    ' negative value as not found.
                    Dim intBar1 As Integer = .FindRecordByDate(dtDateD)

                    If intBar1 >= 0 Then
                        ' Distance counted in records. If bar 12 maps to a trade date found at
                        ' record 8, the result is 12 - 8 = 4, and the found record itself gets 0.
                        aryNumBarsSinceOpen(intI) = intI - intBar1
                    Else
                        ' With no matching record, the distance comes from TBO values instead: the
                        ' bar's own TBO minus the TBO that the chart's trade period gives for the
                        ' trade date, e.g. 105 - 100 = 5. The DirectCast needs SymbolData to be a
                        ' COTDPBase or a subclass of it; otherwise it throws InvalidCastException
                        ' inside the Try.
                        aryNumBarsSinceOpen(intI) = DirectCast(SymbolData, COTDPBase).TBO(intI) - tpBar.ConvertDateToTBO(dtDateD)
                    End If
                Next
                ' Returning from inside the With block leaves it normally; the array has one count
                ' per record.
                Return aryNumBarsSinceOpen
            End With
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            ' Same guard as the other functions: a logged failure yields Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    '''<summary>This property has to be here for Excel User Defines Functions to be able to resolve to MetaStock file data.</summary>
    <COTLanguageFunctions(), _
     Editor.CProperty("EPS", "OSIndi.CFundamental", "Fundamentals", "", "Basic EPS", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function BasicEPS() As Single()
        Dim strErrInfo As String = String.Empty
        ' Delegates fully to PluginData with source "Fundamental", True, and the array {1, 0}, so
        ' this is the same call as BasicEPS(0).
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    Basic EPS
            ' ==========================================================================
            Return _modIndicators.PluginData("Fundamental", True, New Single() {1, 0})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            ' After logging, Nothing is returned instead of fundamental data.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Overload that takes the number of quarters back. It carries the same CProperty metadata as
    ''' the parameterless form.
    ''' </summary>
    <COTLanguageFunctions(), _
     Editor.CProperty("EPS", "OSIndi.CFundamental", "Fundamentals", "", "Basic EPS", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function BasicEPS(ByVal nQuartersAgo As Integer) As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' The Integer argument widens into the Single array, so nQuartersAgo = 2 sends {1, 2}.
            ' No range check is made here, so negative or large counts reach PluginData unchanged.
            Return _modIndicators.PluginData("Fundamental", True, New Single() {1, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    '''<summary>This property has to be here for Excel User Defines Functions to be able to resolve to MetaStock file data.</summary>
    <COTLanguageFunctions(), _
     Editor.CProperty("NETINC", "OSIndi.CFundamental", "Fundamentals", "", "Net Income", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function NetIncome() As Single()
        Dim strErrInfo As String = String.Empty
        ' Same delegation as BasicEPS with first element 2; identical to NetIncome(0).
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    Net Income
            ' ==========================================================================
            Return _modIndicators.PluginData("Fundamental", True, New Single() {2, 0})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    <COTLanguageFunctions(), _
     Editor.CProperty("NETINC", "OSIndi.CFundamental", "Fundamentals", "", "Net Income", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function NetIncome(ByVal nQuartersAgo As Integer) As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' nQuartersAgo = 3 sends {2, 3} to PluginData.
            Return _modIndicators.PluginData("Fundamental", True, New Single() {2, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    '''<summary>This property has to be here for Excel User Defines Functions to be able to resolve to MetaStock file data.</summary>
    <COTLanguageFunctions(), _
     Editor.CProperty("OPINC", "OSIndi.CFundamental", "Fundamentals", "", "Operating Income", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function OperatingIncome() As Single()
        Dim strErrInfo As String = String.Empty
        ' Same delegation with first element 3; identical to OperatingIncome(0).
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    Operating Income
            ' ==========================================================================
            Return _modIndicators.PluginData("Fundamental", True, New Single() {3, 0})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    <COTLanguageFunctions(), _
     Editor.CProperty("OPINC", "OSIndi.CFundamental", "Fundamentals", "", "Operating Income", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function OperatingIncome(ByVal nQuartersAgo As Integer) As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' Passes nQuartersAgo through as the second element, after first element 3.
            Return _modIndicators.PluginData("Fundamental", True, New Single() {3, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    '''<summary>This property has to be here for Excel User Defines Functions to be able to resolve to MetaStock file data.</summary>
    <COTLanguageFunctions(), _
     Editor.CProperty("CASHEQ", "OSIndi.CFundamental", "Fundamentals", "", "Cash And Equivalents", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function CashAndEquivalents() As Single()
        Dim strErrInfo As String = String.Empty
        ' Same delegation with first element 4; identical to CashAndEquivalents(0).
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    Cash And Equivalents
            ' ==========================================================================
            Return _modIndicators.PluginData("Fundamental", True, New Single() {4, 0})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    <COTLanguageFunctions(), _
     Editor.CProperty("CASHEQ", "OSIndi.CFundamental", "Fundamentals", "", "Cash And Equivalents", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function CashAndEquivalents(ByVal nQuartersAgo As Integer) As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' The second element carries nQuartersAgo, e.g. 1 gives {4, 1}.
            Return _modIndicators.PluginData("Fundamental", True, New Single() {4, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    '''<summary>This property has to be here for Excel User Defines Functions to be able to resolve to MetaStock file data.</summary>
    <COTLanguageFunctions(), _
     Editor.CProperty("CASHFLW", "OSIndi.CFundamental", "Fundamentals", "", "Free Cash Flow", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function FreeCashFlow() As Single()
        Dim strErrInfo As String = String.Empty
        ' Same delegation with first element 5; identical to FreeCashFlow(0).
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    Free Cash Flow
            ' ==========================================================================
            Return _modIndicators.PluginData("Fundamental", True, New Single() {5, 0})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    <COTLanguageFunctions(), _
     Editor.CProperty("CASHFLW", "OSIndi.CFundamental", "Fundamentals", "", "Free Cash Flow", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function FreeCashFlow(ByVal nQuartersAgo As Integer) As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' Quarters-back form, sending {5, nQuartersAgo}.
            Return _modIndicators.PluginData("Fundamental", True, New Single() {5, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    '''<summary>This property has to be here for Excel User Defines Functions to be able to resolve to MetaStock file data.</summary>
    <COTLanguageFunctions(), _
     Editor.CProperty("CASHOP", "OSIndi.CFundamental", "Fundamentals", "", "Net Cash From Operating Activities", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function NetCashFromOperatingActivities() As Single()
        Dim strErrInfo As String = String.Empty
        ' Same delegation with first element 6; identical to NetCashFromOperatingActivities(0).
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    Net Cash From Operating Activities
            ' ==========================================================================
            Return _modIndicators.PluginData("Fundamental", True, New Single() {6, 0})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    <COTLanguageFunctions(), _
     Editor.CProperty("CASHOP", "OSIndi.CFundamental", "Fundamentals", "", "Net Cash From Operating Activities", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function NetCashFromOperatingActivities(ByVal nQuartersAgo As Integer) As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' Quarters-back form, sending {6, nQuartersAgo}.
            Return _modIndicators.PluginData("Fundamental", True, New Single() {6, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    '''<summary>This property has to be here for Excel User Defines Functions to be able to resolve to MetaStock file data.</summary>
    <COTLanguageFunctions(), _
     Editor.CProperty("DEBTEQ", "OSIndi.CFundamental", "Fundamentals", "", "Total Debt Equity Ratio", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function TotalDebtEquityRatio() As Single()
        Dim strErrInfo As String = String.Empty
        ' Same delegation with first element 7; identical to TotalDebtEquityRatio(0).
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    Total Debt Equity Ratio
            ' ==========================================================================
            Return _modIndicators.PluginData("Fundamental", True, New Single() {7, 0})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    <COTLanguageFunctions(), _
     Editor.CProperty("DEBTEQ", "OSIndi.CFundamental", "Fundamentals", "", "Total Debt Equity Ratio", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function TotalDebtEquityRatio(ByVal nQuartersAgo As Integer) As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' Quarters-back form, sending {7, nQuartersAgo}.
            Return _modIndicators.PluginData("Fundamental", True, New Single() {7, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    '''<summary>This property has to be here for Excel User Defines Functions to be able to resolve to MetaStock file data.</summary>
    <COTLanguageFunctions(), _
     Editor.CProperty("OPINCBD", "OSIndi.CFundamental", "Fundamentals", "", "Earnings Before Interest, Taxes, Depreciation,and Amortization (EBITDA)", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function OperatingIncomeBeforeDepreciation() As Single()
        Dim strErrInfo As String = String.Empty
        ' Uses first element 9, the same array the EBITDA functions below pass, so both names make
        ' the identical PluginData call.
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    Operating Income Before Depreciation
            ' ==========================================================================
            Return _modIndicators.PluginData("Fundamental", True, New Single() {9, 0})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    <COTLanguageFunctions(), _
     Editor.CProperty("OPINCBD", "OSIndi.CFundamental", "Fundamentals", "", "Earnings Before Interest, Taxes, Depreciation,and Amortization (EBITDA)", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function OperatingIncomeBeforeDepreciation(ByVal nQuartersAgo As Integer) As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' Sends {9, nQuartersAgo}, matching the EBITDA overload that takes a quarters-back
            ' value.
            Return _modIndicators.PluginData("Fundamental", True, New Single() {9, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    '''<summary>This property has to be here for Excel User Defines Functions to be able to resolve to MetaStock file data.</summary>
    <COTLanguageFunctions(), _
     Editor.CProperty("EBITDA", "OSIndi.CFundamental", "Fundamentals", "", "Earnings Before Interest, Taxes, Depreciation,and Amortization (EBITDA)", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function EarningsBeforeInterestTaxesDepreciationAndAmortization() As Single()
        Dim strErrInfo As String = String.Empty
        ' Identical call to OperatingIncomeBeforeDepreciation(). Only the first CProperty string
        ' differs (EBITDA versus OPINCBD); the description text is the same.
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    Earnings Before Interest, Taxes, Depreciation,and Amortization
            ' ==========================================================================
            Return _modIndicators.PluginData("Fundamental", True, New Single() {9, 0})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    <COTLanguageFunctions(), _
     Editor.CProperty("EBITDA", "OSIndi.CFundamental", "Fundamentals", "", "Earnings Before Interest, Taxes, Depreciation,and Amortization (EBITDA)", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function EarningsBeforeInterestTaxesDepreciationAndAmortization(ByVal nQuartersAgo As Integer) As Single()
        Dim strErrInfo As String = String.Empty
        Try
            ' Same array as OperatingIncomeBeforeDepreciation(nQuartersAgo), so both return
            ' whatever PluginData yields for {9, nQuartersAgo}.
            Return _modIndicators.PluginData("Fundamental", True, New Single() {9, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

    '''<summary>This property has to be here for Excel User Defines Functions to be able to resolve to MetaStock file data.</summary>
    <COTLanguageFunctions(), _
     Editor.CProperty("EBITDAM", "OSIndi.CFundamental", "Fundamentals", "", "EBITDA Margin", "", Editor.CProperty.enuLongsShorts.NONE)> _
    Public Function EBITDAMargin() As Single()
        Dim strErrInfo As String = String.Empty
        ' Sends first element 17 with the quarters-back value fixed at 0.
        Try
            ' ==========================================================================
            ' Parameters: (None)
            ' Returns:    EBITDA Margin
            ' ==========================================================================
            Return _modIndicators.PluginData("Fundamental", True, New Single() {17, 0})
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strErrInfo)
            ' On a logged failure, Nothing is returned here as well.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrInfo, False)
        End Try
    End Function

End Module
