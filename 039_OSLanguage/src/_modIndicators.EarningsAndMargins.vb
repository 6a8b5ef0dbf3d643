' Exposes fundamental-data and system-based indicators as language functions that return one
' Single array each. Most functions pass a data source name, the True flag and a two-element
' Single array to PluginData. That array holds a fundamental field code and a quarters-ago value.
' Each field function comes as a pair of overloads that share one CProperty code: the
' parameterless one sends 0 quarters and the other forwards its argument. The system functions
' pack their numeric parameters into an array for SystemAsIndicatorData instead. Every function
' traps native exceptions through the same filter-and-log pattern and then returns whatever
' dValues holds.
Imports EldeLin
Imports VB = Microsoft.VisualBasic
Imports OSEditor.CPropertyHelper
Imports Editor
Imports OSUtility
Imports System.Runtime.InteropServices
Imports OSIndi
Imports OSGraphs
Imports OSGraphs.CPlotType
Imports OSLanguage._modSystems

Partial Public Module _modIndicators

    ''' <summary>
    ''' Fetches field 17 for the requested quarter offset and returns the plugin's Single series
    ''' unchanged. No range check is made on nQuartersAgo here, so negative or large values reach
    ''' PluginData as given.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("EBITDAM", "OSIndi.CFundamental", "Fundamentals", , "EBITDA Margin", , CProperty.enuLongsShorts.Longs)> _
Public Function EBITDAMargin(ByVal nQuartersAgo As Integer) As Single()

        ' Only the Try block assigns this. If the call throws and the filter accepts the
        ' exception, the function returns Nothing, so callers must allow for a missing array.
        Dim dValues() As Single

        ' Starts empty and is the text logged after the NATIVE EXCEPTION INFO/STACK header once
        ' the filter has run.
        Dim sMsg As String = String.Empty

        ' The When clause runs before the stack unwinds, which is why Marshal.GetExceptionPointers
        ' can still describe the faulting exception. If FilterNativeException returns False, the
        ' exception is not caught here and propagates to the caller.
        Try
            ' The array literal is inferred as Single(), so nQuartersAgo is widened to Single. The
            ' first element selects the fundamental field, 17 here. The second is the quarters-ago
            ' value, which the parameterless overloads always send as 0.
            dValues = PluginData("Fundamental", True, {17.0F, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            ' Entering a Visual Basic Catch loads Err from the caught exception, so Err.Number and
            ' Err.Description here describe ex. The managed stack trace and the native detail are
            ' joined with blank lines into one log entry.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        ' Returns the plugin array as is; on a caught exception this is Nothing.
        Return dValues

    End Function

    ''' <summary>
    ''' Requests field 10 at quarter offset 0 and carries the same GRMRG code as the overload below,
    ''' so the two overloads differ only in argument count.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("GRMRG", "OSIndi.CFundamental", "Fundamentals", , "Gross Margin", , CProperty.enuLongsShorts.Longs)> _
Public Function GrossMargin() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' Both literals become Single, so the array sent is {10.0F, 0.0F}.
            dValues = PluginData("Fundamental", True, {10.0F, 0})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Uses the same field as the parameterless GrossMargin but lets the caller choose the quarter
    ''' offset.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("GRMRG", "OSIndi.CFundamental", "Fundamentals", , "Gross Margin", , CProperty.enuLongsShorts.Longs)> _
Public Function GrossMargin(ByVal nQuartersAgo As Integer) As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' With nQuartersAgo = 2 the array becomes {10.0F, 2.0F}; the Integer widens to Single
            ' without a cast.
            dValues = PluginData("Fundamental", True, {10.0F, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            ' Logs with the final argument False, as every handler in this module does, and then
            ' falls through to return dValues.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function


    ''' <summary>
    ''' Requests field 11 for the current quarter, that is offset 0.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("PRMRG", "OSIndi.CFundamental", "Fundamentals", , "Profit Margin", , CProperty.enuLongsShorts.Longs)> _
Public Function ProfitMargin() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            dValues = PluginData("Fundamental", True, {11.0F, 0})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Overload of ProfitMargin that forwards nQuartersAgo as the second element of the array.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("PRMRG", "OSIndi.CFundamental", "Fundamentals", , "Profit Margin", , CProperty.enuLongsShorts.Longs)> _
Public Function ProfitMargin(ByVal nQuartersAgo As Integer) As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' For nQuartersAgo = 1 this sends {11.0F, 1.0F}.
            dValues = PluginData("Fundamental", True, {11.0F, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function


    ''' <summary>
    ''' Requests field 8, the same field code that EBIT uses, so OperatingProfit and EBIT return the
    ''' same plugin data under different CProperty codes.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("OPERPR", "OSIndi.CFundamental", "Fundamentals", , "Earnings before interest and taxes (EBIT)", , CProperty.enuLongsShorts.Longs)> _
Public Function OperatingProfit() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            dValues = PluginData("Fundamental", True, {8.0F, 0})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Quarter-offset overload of OperatingProfit; it sends field 8 exactly as EBIT(nQuartersAgo)
    ''' does.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("OPERPR", "OSIndi.CFundamental", "Fundamentals", , "Earnings before interest and taxes (EBIT)", , CProperty.enuLongsShorts.Longs)> _
Public Function OperatingProfit(ByVal nQuartersAgo As Integer) As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' With nQuartersAgo = 4 the array is {8.0F, 4.0F}, the same array EBIT(4) builds.
            dValues = PluginData("Fundamental", True, {8.0F, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function


    ''' <summary>
    ''' Registered as EBIT with the same description text as OPERPR, and it reads the same field 8
    ''' at offset 0.
    ''' </summary>
    <COTLanguageFunctions()> _
<CProperty("EBIT", "OSIndi.CFundamental", "Fundamentals", , "Earnings before interest and taxes (EBIT)", , CProperty.enuLongsShorts.Longs)> _
Public Function EBIT() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            dValues = PluginData("Fundamental", True, {8.0F, 0})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Quarter-offset form of EBIT, sharing the EBIT code with the parameterless overload.
    ''' </summary>
    <COTLanguageFunctions()> _
        <CProperty("EBIT", "OSIndi.CFundamental", "Fundamentals", , "Earnings before interest and taxes (EBIT)", , CProperty.enuLongsShorts.Longs)> _
    Public Function EBIT(ByVal nQuartersAgo As Integer) As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' Any change to the field code here should be matched in OperatingProfit if the two
            ' are to keep returning the same series.
            dValues = PluginData("Fundamental", True, {8.0F, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function


    ''' <summary>
    ''' Requests field 13 at offset 0.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("EPSEST", "OSIndi.CFundamental", "Fundamentals", , "Earnings Estimate", , CProperty.enuLongsShorts.Longs)> _
Public Function EarningsEstimate() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            dValues = PluginData("Fundamental", True, {13.0F, 0})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Overload of EarningsEstimate that passes nQuartersAgo through unchanged.
    ''' </summary>
    <COTLanguageFunctions()> _
        <CProperty("EPSEST", "OSIndi.CFundamental", "Fundamentals", , "Earnings Estimate", , CProperty.enuLongsShorts.Longs)> _
    Public Function EarningsEstimate(ByVal nQuartersAgo As Integer) As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' For nQuartersAgo = 3 the request array is {13.0F, 3.0F}.
            dValues = PluginData("Fundamental", True, {13.0F, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Unlike the field functions, this uses its own source name and the CDaysToEarnings class and
    ''' takes no quarter argument. It therefore has a single form with no overload.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("DTOE", "OSIndi.CDaysToEarnings", "Fundamentals", , "Days to Earnings Report Date", , CProperty.enuLongsShorts.Longs)> _
    Public Function DaysToEarnings() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' Passes Nothing instead of a field array, so the DaysToEarnings source receives no
            ' field code or offset from here.
            dValues = PluginData("DaysToEarnings", True, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            ' The same native-exception logging applies; a caught failure leaves the result as
            ' Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Requests field 18 at offset 0.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("WASOF", "OSIndi.CFundamental", "Fundamentals", , "Weighted Shares Outstanding (Diluted)", , CProperty.enuLongsShorts.Longs)> _
 Public Function WeightedSharesOutstandingDiluted() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            dValues = PluginData("Fundamental", True, {18.0F, 0})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Quarter-offset overload for field 18, registered under the same WASOF code.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("WASOF", "OSIndi.CFundamental", "Fundamentals", , "Weighted Shares Outstanding (Diluted)", , CProperty.enuLongsShorts.Longs)> _
    Public Function WeightedSharesOutstandingDiluted(ByVal nQuartersAgo As Integer) As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' With nQuartersAgo = 0 this builds the same array as the parameterless overload,
            ' {18.0F, 0.0F}.
            dValues = PluginData("Fundamental", True, {18.0F, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Requests field 19 at offset 0.
    ''' </summary>
    <COTLanguageFunctions()> _
        <CProperty("SHRSQ", "OSIndi.CFundamental", "Fundamentals", , "Shares Outstanding (QuarterlyReport)", , CProperty.enuLongsShorts.Longs)> _
     Public Function SharesOutstandingQuarterlyReport() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            dValues = PluginData("Fundamental", True, {19.0F, 0})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Overload for field 19 that forwards the caller's quarter offset.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("SHRSQ", "OSIndi.CFundamental", "Fundamentals", , "Shares Outstanding (QuarterlyReport)", , CProperty.enuLongsShorts.Longs)> _
        Public Function SharesOutstandingQuarterlyReport(ByVal nQuartersAgo As Integer) As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' For nQuartersAgo = 5 the array sent is {19.0F, 5.0F}.
            dValues = PluginData("Fundamental", True, {19.0F, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function


    ''' <summary>
    ''' Requests field 20 at offset 0. The function name matches its CProperty code, TOTREV.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("TOTREV", "OSIndi.CFundamental", "Fundamentals", , "Total Revenues", , CProperty.enuLongsShorts.Longs)> _
    Public Function TOTREV() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            dValues = PluginData("Fundamental", True, {20.0F, 0})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Quarter-offset overload of TOTREV, resolved by Visual Basic from the single Integer
    ''' argument.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("TOTREV", "OSIndi.CFundamental", "Fundamentals", , "Total Revenues", , CProperty.enuLongsShorts.Longs)> _
    Public Function TOTREV(ByVal nQuartersAgo As Integer) As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' For nQuartersAgo = 2 this sends {20.0F, 2.0F}.
            dValues = PluginData("Fundamental", True, {20.0F, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function


    ''' <summary>
    ''' Requests field 21 at offset 0.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("NEPSD", "OSIndi.CFundamental", "Fundamentals", , "Net Earnings Per Share (Diluted)", , CProperty.enuLongsShorts.Longs)> _
    Public Function NetEarningsPerShareDiluted() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            dValues = PluginData("Fundamental", True, {21.0F, 0})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Overload of NetEarningsPerShareDiluted that forwards nQuartersAgo.
    ''' </summary>
    <COTLanguageFunctions()> _
<CProperty("NEPSD", "OSIndi.CFundamental", "Fundamentals", , "Net Earnings Per Share (Diluted)", , CProperty.enuLongsShorts.Longs)> _
    Public Function NetEarningsPerShareDiluted(ByVal nQuartersAgo As Integer) As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' With nQuartersAgo = 1 the array is {21.0F, 1.0F}.
            dValues = PluginData("Fundamental", True, {21.0F, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Requests field 23 at offset 0, registered under CURRATQ.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("CURRATQ", "OSIndi.CFundamental", "Fundamentals", , "Current Ration (Quartely Report)", , CProperty.enuLongsShorts.Longs)> _
        Public Function CurrentRatioQuarterlyReport() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            dValues = PluginData("Fundamental", True, {23.0F, 0})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Quarter-offset overload for field 23, sharing the CURRATQ code.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("CURRATQ", "OSIndi.CFundamental", "Fundamentals", , "Current Ration (Quartely Report)", , CProperty.enuLongsShorts.Longs)> _
        Public Function CurrentRatioQuarterlyReport(ByVal nQuartersAgo As Integer) As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' For nQuartersAgo = 6 the request is {23.0F, 6.0F}.
            dValues = PluginData("Fundamental", True, {23.0F, nQuartersAgo})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Reads a dedicated ZacksRank source through its own CProperty class instead of the
    ''' Fundamental source, and has no quarter overload.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("ZRANK", "OSIndi.CZacksRank", "Fundamentals", , "Zacks Rank Value", , CProperty.enuLongsShorts.Longs)> _
    Public Function ZacksRank() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' As with DaysToEarnings, Nothing is passed as the argument array, so no field code or
            ' offset is sent.
            dValues = PluginData("ZacksRank", True, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Same pattern as ZacksRank but with the ZacksIndustryRank source name and its matching
    ''' CProperty class.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("ZINDRANK", "OSIndi.CZacksIndustryRank", "Fundamentals", , "Zacks Industry Rank Value", , CProperty.enuLongsShorts.Longs)> _
    Public Function ZacksIndustryRank() As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' Takes no field array; the source name alone selects what PluginData returns.
            dValues = PluginData("ZacksIndustryRank", True, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function


    ''' <summary>
    ''' Runs the named system through SystemAsIndicatorData with ten numeric parameters and returns
    ''' its Single series. Its category is Indicator rather than Fundamentals.
    ''' </summary>
    <COTLanguageFunctions()> _
<CProperty("SYSIND", "OSIndi.CSystemIndicator", "Indicator", , "System As Indicator", , CProperty.enuLongsShorts.Longs)> _
    Public Function SystemAsIndicator(ByVal sSystem As String, ByVal fParam1 As Single, ByVal fParam2 As Single, ByVal fParam3 As Single, ByVal fParam4 As Single, ByVal fParam5 As Single, ByVal fParam6 As Single, ByVal fParam7 As Single, ByVal fParam8 As Single, ByVal fParam9 As Single, ByVal fParam10 As Single) As Single()

        ' Stays Nothing if SystemAsIndicatorData throws and the filter accepts the exception.
        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' The parameters are packed in order, so SystemAsIndicatorData receives a ten-element
            ' array with fParam1 at index 0 and fParam10 at index 9.
            dValues = SystemAsIndicatorData(sSystem, {fParam1, fParam2, fParam3, fParam4, fParam5, fParam6, fParam7, fParam8, fParam9, fParam10})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            ' The handler is identical to the fundamental functions, so system failures are logged
            ' the same way.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function

    ''' <summary>
    ''' Nine-parameter form of SystemAsIndicator. Visual Basic picks this overload by argument
    ''' count, and all three forms share the SYSIND code.
    ''' </summary>
    <COTLanguageFunctions()> _
<CProperty("SYSIND", "OSIndi.CSystemIndicator", "Indicator", , "System As Indicator", , CProperty.enuLongsShorts.Longs)> _
Public Function SystemAsIndicator(ByVal sSystem As String, ByVal fParam1 As Single, ByVal fParam2 As Single, ByVal fParam3 As Single, ByVal fParam4 As Single, ByVal fParam5 As Single, ByVal fParam6 As Single, ByVal fParam7 As Single, ByVal fParam8 As Single, ByVal fParam9 As Single) As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' The array has exactly nine elements, so SystemAsIndicatorData can tell the parameter
            ' count from its length; for example, nine values of 1 give a length of 9.
            dValues = SystemAsIndicatorData(sSystem, {fParam1, fParam2, fParam3, fParam4, fParam5, fParam6, fParam7, fParam8, fParam9})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        Return dValues

    End Function


    ''' <summary>
    ''' Eight-parameter form; as in the other two overloads, the count of values given is the length
    ''' of the array passed on.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("SYSIND", "OSIndi.CSystemIndicator", "Indicator", , "System As Indicator", , CProperty.enuLongsShorts.Longs)> _
    Public Function SystemAsIndicator(ByVal sSystem As String, ByVal fParam1 As Single, ByVal fParam2 As Single, ByVal fParam3 As Single, ByVal fParam4 As Single, ByVal fParam5 As Single, ByVal fParam6 As Single, ByVal fParam7 As Single, ByVal fParam8 As Single) As Single()

        Dim dValues() As Single

        Dim sMsg As String = String.Empty

        Try
            ' For a call with eight values the array sent is {fParam1, ..., fParam8} with upper
            ' bound 7.
            dValues = SystemAsIndicatorData(sSystem, {fParam1, fParam2, fParam3, fParam4, fParam5, fParam6, fParam7, fParam8})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sMsg, False)
        End Try

        ' Returns the system's series, or Nothing when a native exception was filtered and logged.
        Return dValues

    End Function

End Module
