' Computes trade statistics over the order data held in maoOrderData, such as counts, averages,
' hit rate, standard deviation and kurtosis, and prunes stored orders against the symbols recorded
' by a dynamic scan. Most statistics pass a symbol, test period and trade type to FilterOrderData
' or FilterByOrderType, then walk each COrderData entry and its aoOrders array. StandardDeviation
' and Kurtosis reuse NumberofTrades, AverageNetProfitPct and StandardDeviation, so the same data
' is filtered several times per call. maoOrderData must already be loaded by LoadOrders, and when
' it is Nothing or empty the statistics return 0. FilterDynamicScansOrders reloads maoOrderData
' through InitializeDB and LoadOrders for every strategy and period before filtering and saving
' it.
Option Strict Off
Option Explicit On

Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports EldeLin
Imports EldeLin.modLocalize
Imports EldeLin.modMain
Imports EldeLin.modOTError
Imports OSDataStoreAPI
Imports MiviVio.modReportGen
Imports OSUtility.modDBUtils
Imports OSUtility.modLimitsAPI
Imports OSUtility.modUtilityMain

Partial Public Class COrders

#Region "Class Variables"

#End Region

    ''' <summary>
    ''' Keeps only the stored orders whose next trading day after entry appears in the
    ''' DynamicScanSymbols rows for the scan, for every strategy and period pair passed in. The
    ''' recordset opened here is shared by all inner passes. The Finally below closes it after a
    ''' normal finish, a cancel or the early exit.
    ''' </summary>
    Public Sub FilterDynamicScansOrders(ByVal dbProfile As dao.Database, ByVal sScanId As String, ByVal dStartDate As Date, ByVal bForceAll As Boolean, ByRef asStrategies() As String, ByRef aoPeriods() As OSUtility.CPeriod)
        Const sPROC As String = "COrders.FilterDynamicScansOrders"
        Dim sMessage As String
        Dim rsDynamicSymbols As dao.Recordset
        Dim oTPBackTest As INSTradePeriodPC

        sMessage = String.Empty
        Try
            '   Finalyze dynamic scans
            goProcess.ProcessMajor = TL("Finalyzing Dynamic Scans analysis...")

            '   This can only be done if the scan was performed during Realtime
            '   otherwise it would result in a lookahead bias
            '
            If goGlobals.gdbProfile Is Nothing OrElse goProfile Is Nothing Then
                goProcess.ProcessMajor = TL("Error: Can't finalyze Dynamic Scans analysis - profile not set.")
                Exit Sub
            End If

            ' With bForceAll every row for the scan list is loaded; otherwise only rows dated on
            ' or after the calendar day of dStartDate. The scan id goes through SQLFixup before it
            ' is placed in the quoted literal, and the date is written in US order between # signs
            ' as a Jet/DAO date literal.
            If bForceAll Then
                rsDynamicSymbols = dbProfile.OpenRecordset("SELECT [Date],[Symbol] " & "FROM [DynamicScanSymbols] WHERE [List]='" & SQLFixup(sScanId) & "'")
            Else
                rsDynamicSymbols = dbProfile.OpenRecordset("SELECT [Date],[Symbol] " & "FROM [DynamicScanSymbols] WHERE [List]='" & SQLFixup(sScanId) & "' AND [Date] >=#" & DateFormatToUS(dStartDate.Date) & "#")
            End If

            Try
                ' An empty result ends the run without filtering. With bForceAll, all orders are
                ' first removed through DeleteAllOrders, since no scan row could match any order.
                ' Exit Sub still runs the Finally that closes the recordset.
                If rsDynamicSymbols.EOF Then
                    '    Nothing to delete - everything should be deleted by the cleanup / backtest tools
                    If bForceAll Then
                        DeleteAllOrders()
                    End If
                    goProcess.ProcessMajor = TL("Dynamic Scans analysis completed.")
                    Exit Sub
                End If

                ' A daily trade period with compression 1 is used for every period in aoPeriods.
                ' Entry dates are therefore always mapped to the next daily trading date, whatever
                ' periodicity is being filtered.
                oTPBackTest = goTradePeriodMgr.DefaultTP(enuPeriodicity.enuPeriodDaily, 1)

                ' The Using block disposes the form even if a pass throws. The bar runs from 0 to
                ' 100, and each pass adds its share to wherever the previous pass stopped.
                Using oProgressForm As New OSUtility.frmProgress
                    oProgressForm.StartPosition = FormStartPosition.CenterScreen
                    oProgressForm.Initialize(0, 100, New IntPtr(goMainWindow.Handle), TL("Finalizing dynamic scan analysis..."), True)
                    oProgressForm.Show()

                    For Each sStrategy In asStrategies
                        For Each oPeriod In aoPeriods
                            ' Exit For leaves only the period loop. After a cancel, each later
                            ' strategy hits the same check on its first period, so no further pass
                            ' runs.
                            If oProgressForm.ProcessCanceled Then
                                Exit For
                            End If
                            ' Each strategy/period pair gets an equal share of the progress. With
                            ' 2 strategies and 3 periods, each gets 100/6 of the 0-100 range.
                            FilterDynamicScansOrdersInternal(rsDynamicSymbols, sScanId, sStrategy, oPeriod, oTPBackTest, oProgressForm, 100 / (asStrategies.Length * aoPeriods.Length))
                        Next
                    Next

                    ' The canceled or completed status is read from the form's flag before the
                    ' form is closed.
                    goProcess.ProcessMajor = TL("Dynamic scans analysis %1.", If(oProgressForm.ProcessCanceled, "canceled", "completed"))
                    oProgressForm.Close()
                End Using

            Finally
                rsDynamicSymbols.Close()
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            ' Only exceptions that FilterNativeException accepts are caught here, and the native
            ' details it writes into sMessage are appended to the logged stack trace. Any other
            ' exception reaches the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' Loads the orders for one strategy and period into maoOrderData, then goes symbol by symbol,
    ''' keeps only orders with a matching scan row and saves the result. It relies on the caller's
    ''' recordset being open and non-empty and on oProgressForm already being shown. dProcessSlice
    ''' is this pass's share of the 0-100 progress range.
    ''' </summary>
    Private Sub FilterDynamicScansOrdersInternal(ByVal rsDynamicSymbols As dao.Recordset, ByVal sScanId As String, ByVal sStrategy As String, ByVal oPeriod As OSUtility.CPeriod, ByVal oTPBackTest As INSTradePeriodPC, ByVal oProgressForm As OSUtility.frmProgress, ByVal dProcessSlice As Double)
        Dim oOrderData As COrderData
        Dim oOrderRecord As COrderRecord
        Dim aoOrdersFiltered() As COrderRecord
        Dim lOrderIdx As Integer
        Dim lIdx As Integer
        Dim dDate As Date
        Dim lCurProgress As Integer

        ' InitializeDB must run before LoadOrders. Together they replace maoOrderData with this
        ' strategy's orders for the scan at the given periodicity and compression, so data from
        ' earlier passes is no longer in it.
        Call InitializeDB(sStrategy, sScanId)
        Call LoadOrders(oPeriod.Periodicity, oPeriod.Compression)
        '   No orders?  Abort the filtering process
        If maoOrderData.Length = 0 Then
            Exit Sub

        End If

        oProgressForm.Message = TL("Running dynamic scan analysis for %1 / %2", sScanId, oPeriod.ShortDescriptionTL)

        '   Loop through all the orders and delete the orders
        '   that are not meeting the dynamic scan symbol requirement
        '
        lCurProgress = oProgressForm.CurrentProgress

        For lOrderIdx = 0 To maoOrderData.Length - 1
            oOrderData = maoOrderData(lOrderIdx)
            ' The kept array starts at the full size of the symbol's order list. lIdx counts how
            ' many of its slots have been filled.
            ReDim aoOrdersFiltered(oOrderData.aoOrders.Length - 1)
            lIdx = 0

            For Each oOrderRecord In oOrderData.aoOrders
                ' An order is kept only when the scan list holds this symbol on the trading day
                ' that NextTradeDate returns for the entry day, not on the entry day itself.
                dDate = oTPBackTest.NextTradeDate(oOrderRecord.dEntryDate.Date)
                '   Mark the selected order for saving
                rsDynamicSymbols.MoveFirst()
                rsDynamicSymbols.FindFirst(String.Format("Symbol='{0}' AND [Date]=#{1}#", SQLFixup(oOrderData.sSymbol), DateFormatToUS(dDate.Date)))
                If Not rsDynamicSymbols.NoMatch Then
                    '   The order will be saved
                    aoOrdersFiltered(lIdx) = oOrderRecord
                    lIdx += 1
                End If
            Next
            '   Compress the array - get rid of deleted orders
            If aoOrdersFiltered.Length <> lIdx Then
                ReDim Preserve aoOrdersFiltered(lIdx - 1)
            End If
            '   Save only filtered orders
            oOrderData.aoOrders = aoOrdersFiltered
            ' Every symbol's entry is saved, whether none, some or all of its orders were dropped.
            Call SaveOrderData(oOrderData)
            ' Progress grows within the slice by symbol index. With a slice of 50 and 4 symbols,
            ' after index 2 the bar shows lCurProgress + CInt(50 * 0.5) = lCurProgress + 25.
            ' Because the index starts at 0, the last symbol reaches CInt(37.5) = 38 rather than
            ' the full 50.
            oProgressForm.UpdateProgress(lCurProgress + CInt(dProcessSlice * (lOrderIdx / maoOrderData.Length)))
            ' DoEvents lets the form repaint and handle a cancel click before the flag is tested.
            Application.DoEvents()
            If oProgressForm.ProcessCanceled Then
                Exit For
            End If

        Next lOrderIdx

    End Sub

#Region "Calculate Standard Deviation"

    ''' <summary>
    ''' Returns the sample standard deviation, dividing by n - 1, of the percent net profit of the
    ''' trades that FilterOrderData selects. For trades of 1% and 3%, the mean is 2, the squared
    ''' deviations sum to 2, and the result is sqrt(2 / 1), about 1.414.
    ''' </summary>
    Public Function StandardDeviation(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Single
        Const sPROC As String = "StandardDeviation"
        Dim aoFilteredData() As COrderData
        Dim lNumberOfTrades As Integer
        Dim oOrderRecord As COrderRecord
        Dim oOrderData As COrderData
        Dim sMessage As String
        Dim sum As Double
        Dim dMean As Single

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                GoTo CleanExit
            End If

            ' Filter the order data
            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)

            If Not aoFilteredData Is Nothing Then
                lNumberOfTrades = NumberofTrades(sSymbol, nTestPeriod, nOrderType)
                ' Fewer than 2 trades returns 0, because n - 1 would then be 0 or negative.
                If lNumberOfTrades < 2 Then
                    '   math error -- return standard deviation of 0
                    Return 0
                End If
                ' The mean comes from a separate call that filters the data again and returns a
                ' Single. Each deviation is therefore taken from a single-precision mean, although
                ' the squares are summed as Double.
                dMean = AverageNetProfitPct(sSymbol, nTestPeriod, nOrderType)
                For Each oOrderData In aoFilteredData
                    For Each oOrderRecord In oOrderData.aoOrders
                        sum += (oOrderRecord.PctNetProfit(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange, oOrderData.nSymbolType, oOrderData.dPriceFactor) - dMean) ^ 2
                    Next oOrderRecord
                Next oOrderData
            End If

            StandardDeviation = CSng(Math.Sqrt(sum / (lNumberOfTrades - 1)))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try

' CleanExit is reached from the empty-data guard and after a logged error, and the function then
' returns its default of 0.
CleanExit:
        Exit Function
    End Function
#End Region

#Region "Calculate Kurtosis"

    ''' <summary>
    ''' Returns the sample excess kurtosis of percent net profit: n(n+1)·Σ(x−mean)^4 /
    ''' ((n−1)(n−2)(n−3)·s^4) − 3(n−1)^2 / ((n−2)(n−3)), where n is the trade count and s comes from
    ''' StandardDeviation. Data shaped like a normal distribution gives a value near 0.
    ''' </summary>
    Public Function Kurtosis(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Double
        Const sPROC As String = "Kurtosis"
        Dim aoFilteredData() As COrderData
        Dim lNumberOfTrades As Integer
        Dim oOrderRecord As COrderRecord
        Dim oOrderData As COrderData
        Dim sMessage As String
        Dim sum As Double
        Dim dMean As Single

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                GoTo CleanExit
            End If

            ' Filter the order data
            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)

            If Not aoFilteredData Is Nothing Then
                lNumberOfTrades = NumberofTrades(sSymbol, nTestPeriod, nOrderType)

                ' At least four trades are needed, because the formula divides by (n − 1)(n − 2)(n
                ' − 3), and with n = 3 that product is 0.
                If lNumberOfTrades < 4 Then
                    '   math error -- return kurtosis of 0
                    Return 0
                End If

                dMean = AverageNetProfitPct(sSymbol, nTestPeriod, nOrderType)
                For Each oOrderData In aoFilteredData
                    For Each oOrderRecord In oOrderData.aoOrders
                        sum += (oOrderRecord.PctNetProfit(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange, oOrderData.nSymbolType, oOrderData.dPriceFactor) - dMean) ^ 4
                    Next oOrderRecord
                Next oOrderData
            End If

            ' Above 50000 trades the result is 0. Only the count decides this, and the
            ' fourth-power sum has already been built by then.
            If lNumberOfTrades > 50000 Then ' returns zero if condition is met according to stat standards 
                Return 0
            End If
            Dim dStDev4 As Double
            ' StandardDeviation filters the data once more and returns a Single, which is widened
            ' to Double before it is raised to the fourth power.
            dStDev4 = CDbl(StandardDeviation(sSymbol, nTestPeriod, nOrderType)) ^ 4

            ' With n = 4, the first term's factor is 4·5 / (3·2·1) = 20/6 and the correction is
            ' 3·9 / (2·1) = 13.5. CDbl before the second product keeps (n − 2)(n − 3) out of
            ' Integer arithmetic, where 49998·49997 would exceed the Integer range.
            Kurtosis = (sum * lNumberOfTrades * (lNumberOfTrades + 1) / (dStDev4 * (lNumberOfTrades - 1) * (lNumberOfTrades - 2) * (lNumberOfTrades - 3))) - 3 * (lNumberOfTrades - 1) ^ 2 / (CDbl(lNumberOfTrades - 2) * (lNumberOfTrades - 3))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try

CleanExit:
        Exit Function
    End Function
#End Region

#Region "Order Counts"

    ''' <summary>
    ''' Counts every order of the given trade type across all symbols, without the symbol and
    ''' test-period selection the other statistics apply.
    ''' </summary>
    Public Function NumOrders(ByVal nOrderType As enuTradeTypes) As Integer
        Const sPROC As String = "NumOrders"
        Dim aoFilteredData() As COrderData
        Dim oOrderData As COrderData
        Dim lIdx As Integer
        Dim lNumOrders As Integer
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                Return 0
            End If

            '   Work on a copy of the order data
            ReDim aoFilteredData(maoOrderData.Length)
            For lIdx = 0 To maoOrderData.Length - 1
                aoFilteredData(lIdx) = maoOrderData(lIdx).Clone()
            Next lIdx

            aoFilteredData = FilterByOrderType(nOrderType, aoFilteredData)
            If Not aoFilteredData Is Nothing Then
                For Each oOrderData In aoFilteredData
                    If Not oOrderData Is Nothing Then
                        lNumOrders += oOrderData.aoOrders.Length
                    End If
                Next oOrderData
            End If

            NumOrders = lNumOrders

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when no results database is open. Otherwise the list comes from the symbol
    ''' manager for the given periodicity and compression, using this object's order table name and
    ''' the symbols filter table.
    ''' </summary>
    Public Function GetSymbols(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String()
        Const sPROC As String = "GetSymbols"
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If moDBResults Is Nothing Then
                Return Nothing
            End If

            GetSymbols = moSymbolMgr.GetOrderSymbols(nPeriodicity, nCompression, msTableName, SYMBOLS_FILTER_TABLE)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try
    End Function

    ''' <summary>
    ''' The result is the number of COrderData entries the filter returns, or 0 when it returns
    ''' Nothing. Entries are not checked here for empty order lists.
    ''' </summary>
    Public Function UniqueSymbolCount(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Integer
        Const sPROC As String = "UniqueSymbolCount"
        Dim aoFilteredData() As COrderData
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                GoTo CleanExit
            End If

            ' Filter the order data
            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)

            If Not aoFilteredData Is Nothing Then
                UniqueSymbolCount = aoFilteredData.Length
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try

CleanExit:
        Exit Function
    End Function

    ''' <summary>
    ''' Reads nNumBarsPerYear only from the first entry that survives the trade-type filter, and
    ''' returns 0 when none survives.
    ''' </summary>
    Public Function BarsPerYear(ByVal nOrderType As enuTradeTypes) As Integer
        Const sPROC As String = "BarsPerYear"
        Dim aoFilteredData() As COrderData
        Dim lIdx As Integer
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                GoTo CleanExit
            End If

            '   Work on a copy of the order data
            ReDim aoFilteredData(maoOrderData.Length)
            For lIdx = 0 To maoOrderData.Length - 1
                aoFilteredData(lIdx) = maoOrderData(lIdx).Clone()
            Next lIdx

            aoFilteredData = FilterByOrderType(nOrderType, aoFilteredData)
            If Not aoFilteredData Is Nothing AndAlso aoFilteredData.Length > 0 Then
                BarsPerYear = aoFilteredData(0).nNumBarsPerYear
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try

CleanExit:
        Exit Function
    End Function

    ''' <summary>
    ''' Total number of trades selected by symbol, test period and trade type, where entries whose
    ''' aoOrders is Nothing add nothing. StandardDeviation, Kurtosis and AverageHitRate use this
    ''' count as n.
    ''' </summary>
    Public Function NumberofTrades(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Integer
        Const sPROC As String = "NumberofTrades"
        Dim aoFilteredData() As COrderData
        Dim oOrderData As COrderData
        Dim lTrades As Integer
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                GoTo CleanExit
            End If

            ' Filter the order data
            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)

            If Not aoFilteredData Is Nothing Then
                For Each oOrderData In aoFilteredData
                    If Not oOrderData.aoOrders Is Nothing Then
                        lTrades += oOrderData.aoOrders.Length
                    End If
                Next oOrderData
            End If

            NumberofTrades = lTrades

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try

CleanExit:
        Exit Function
    End Function

    ''' <summary>
    ''' Gives the same count as the overload above, but selects trades by a date range, an advisor
    ''' level filter and a simulation flag instead of a test period.
    ''' </summary>
    Public Function NumberofTrades(ByVal sSymbol As String, ByVal dMinDate As Date, ByVal dMaxDate As Date, ByVal nOrderType As enuTradeTypes, ByVal bAdvisorFilter As Boolean, ByVal nAdvisorLevel As Integer, ByVal bSimulation As Boolean) As Integer
        Const sPROC As String = "NumberofTrades"
        Dim aoFilteredData() As COrderData
        Dim oOrderData As COrderData
        Dim lTrades As Integer
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                GoTo CleanExit
            End If

            ' Filter the order data
            aoFilteredData = FilterOrderData(sSymbol, dMinDate, dMaxDate, nOrderType, bAdvisorFilter, nAdvisorLevel, bSimulation)

            If Not aoFilteredData Is Nothing Then
                For Each oOrderData In aoFilteredData
                    If Not oOrderData.aoOrders Is Nothing Then
                        lTrades += oOrderData.aoOrders.Length
                    End If
                Next oOrderData
            End If

            NumberofTrades = lTrades

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try

CleanExit:
        Exit Function
    End Function

    ''' <summary>
    ''' Sums BarsInTrade over each selected symbol entry, so the total covers all trades of all
    ''' matching symbols. Entries with no order array are skipped.
    ''' </summary>
    Public Function NumberOfBarsInTrade(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Integer
        Const sPROC As String = "NumberOfBarsInTrade"
        Dim aoFilteredData() As COrderData
        Dim oOrderData As COrderData
        Dim lBars As Integer
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                GoTo CleanExit
            End If

            ' Filter the order data
            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)

            If Not aoFilteredData Is Nothing Then
                For Each oOrderData In aoFilteredData
                    If Not oOrderData.aoOrders Is Nothing Then
                        lBars += oOrderData.BarsInTrade()
                    End If
                Next oOrderData
            End If

            NumberOfBarsInTrade = lBars

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try

CleanExit:
        Exit Function
    End Function

    ''' <summary>
    ''' Converts the configured backtest and forward-test lengths, measured in bars, into years.
    ''' With nLenBT = 504 and 252 bars per year, the backtest gives 2.0. Any test period other than
    ''' backtest or forward test gets the sum of both lengths.
    ''' </summary>
    Public Function NumberOfYearsInTestPeriod(ByVal nTestPeriod As enuTestPeriod, ByVal nNumBarsPerYear As Integer) As Single
        Const sPROC As String = "NumberOfYearsInTestPeriod"
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If nTestPeriod = enuTestPeriod.enuBackTest Then
                Return CSng(mtSettings.nLenBT / nNumBarsPerYear)
            End If

            If nTestPeriod = enuTestPeriod.enuForwardTest Then
                Return CSng(mtSettings.nLenFT / nNumBarsPerYear)
            End If

            NumberOfYearsInTestPeriod = CSng((mtSettings.nLenFT + mtSettings.nLenBT) / nNumBarsPerYear)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try
    End Function

    ''' <summary>
    ''' A trade counts as profitable only when CalculateProfit on its trade plan is strictly above
    ''' 0, so breakeven trades are not counted. This uses CalculateProfit, while the averages use
    ''' PctNetProfit or NetProfit.
    ''' </summary>
    Public Function ProfitableTrades(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Integer
        Const sPROC As String = "ProfitableTrades"
        Dim aoFilteredData() As COrderData
        Dim oOrderData As COrderData
        Dim lProfitable As Integer
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                GoTo CleanExit
            End If

            ' Filter the order data
            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)

            If Not aoFilteredData Is Nothing Then
                For Each oOrderData In aoFilteredData
                    If Not oOrderData.aoOrders Is Nothing Then
                        For Each oOrderRecord As COrderRecord In oOrderData.aoOrders
                            If CalculateProfit(oOrderRecord.aoOrderTradePlan, oOrderData.nSymbolType, oOrderData.dPriceFactor, True, True) > 0 Then
                                lProfitable += 1
                            End If
                        Next oOrderRecord
                    End If
                Next oOrderData
            End If

            ProfitableTrades = lProfitable

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try

CleanExit:
        Exit Function
    End Function
#End Region

#Region "Averages"

    ''' <summary>
    ''' Returns the hit rate as a percentage from 0 to 100. With 3 profitable trades out of 12, 3 /
    ''' 12 = 0.25 and the result is 25.
    ''' </summary>
    Public Function AverageHitRate(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Single
        Const sPROC As String = "AverageHitRate"
        Dim lNumberOfTrades As Integer
        Dim lProfitableTrades As Integer
        Dim sHitRate As Single
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                GoTo CleanExit
            End If

            lNumberOfTrades = NumberofTrades(sSymbol, nTestPeriod, nOrderType)
            lProfitableTrades = ProfitableTrades(sSymbol, nTestPeriod, nOrderType)
            ' With no trades the rate stays 0, so there is no division by zero.
            If lNumberOfTrades > 0 Then
                sHitRate = CSng(lProfitableTrades / lNumberOfTrades)
            End If

            AverageHitRate = sHitRate * 100

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try

CleanExit:
        Exit Function
    End Function

    ''' <summary>
    ''' A plain mean of percent net profit over every selected trade, where each trade weighs the
    ''' same whatever its symbol. The total is kept in a Single, and the result is 0 when no trade
    ''' is found. StandardDeviation and Kurtosis use this value as their mean.
    ''' </summary>
    Public Function AverageNetProfitPct(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Single
        Const sPROC As String = "AverageNetProfitPct"
        Dim aoFilteredData() As COrderData
        Dim oOrderData As COrderData
        Dim oOrderRecord As COrderRecord
        Dim sTotal As Single
        Dim sAverage As Single
        Dim lCount As Integer
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                GoTo CleanExit
            End If

            ' Filter the order data
            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)

            If Not aoFilteredData Is Nothing Then
                For Each oOrderData In aoFilteredData
                    If Not oOrderData.aoOrders Is Nothing Then
                        For Each oOrderRecord In oOrderData.aoOrders
                            sTotal += oOrderRecord.PctNetProfit(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange, oOrderData.nSymbolType, oOrderData.dPriceFactor)
                            lCount += 1
                        Next oOrderRecord
                    End If
                Next oOrderData
                If lCount > 0 Then
                    sAverage = sTotal / lCount
                End If
            End If

            AverageNetProfitPct = sAverage

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try

CleanExit:
        Exit Function
    End Function

    ''' <summary>
    ''' Divides the total percent net profit by the number of distinct symbols with at least one
    ''' trade, not by the trade count. For example, AAA with trades of 4% and 6% and BBB with one
    ''' trade of 2% give 12 / 2 = 6, where AverageNetProfitPct would give 4.
    ''' </summary>
    Public Function AverageNetProfitPctSymbol(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Single
        Const sPROC As String = "AverageNetProfitPctSymbol"
        Dim colSymbols As StringCollection
        Dim aoFilteredData() As COrderData
        Dim oOrderData As COrderData
        Dim oOrderRecord As COrderRecord
        Dim sTotal As Single
        Dim sAverage As Single
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                GoTo CleanExit
            End If

            ' Filter the order data
            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)

            If Not aoFilteredData Is Nothing Then
                colSymbols = New StringCollection
                For Each oOrderData In aoFilteredData
                    If Not oOrderData.aoOrders Is Nothing AndAlso oOrderData.aoOrders.Length > 0 Then
                        For Each oOrderRecord In oOrderData.aoOrders
                            sTotal += oOrderRecord.PctNetProfit(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange, oOrderData.nSymbolType, oOrderData.dPriceFactor)
                        Next oOrderRecord
                        '   Count each symbol once
                        If Not colSymbols.Contains(oOrderData.sSymbol) Then
                            colSymbols.Add(oOrderData.sSymbol)
                        End If
                    End If
                Next oOrderData
                If colSymbols.Count > 0 Then
                    sAverage = sTotal / colSymbols.Count
                End If
            End If

            AverageNetProfitPctSymbol = sAverage

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try

CleanExit:
        Exit Function
    End Function

    ''' <summary>
    ''' Mean net profit per trade across all selected trades, using NetProfit with only the symbol
    ''' type and price factor. Returns 0 when no trade is found.
    ''' </summary>
    Public Function AverageNetProfit(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Single
        Const sPROC As String = "AverageNetProfit"
        Dim aoFilteredData() As COrderData
        Dim oOrderData As COrderData
        Dim oOrderRecord As COrderRecord
        Dim sTotal As Single
        Dim sAverage As Single
        Dim lCount As Integer
        Dim sMessage As String

        '   Store the error message
        sMessage = String.Empty
        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                GoTo CleanExit
            End If

            ' Filter the order data
            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)

            If Not aoFilteredData Is Nothing Then
                For Each oOrderData In aoFilteredData
                    If Not oOrderData.aoOrders Is Nothing Then
                        For Each oOrderRecord In oOrderData.aoOrders
                            sTotal += oOrderRecord.NetProfit(oOrderData.nSymbolType, oOrderData.dPriceFactor)
                            lCount += 1
                        Next oOrderRecord
                    End If
                Next oOrderData
                If lCount > 0 Then
                    sAverage = sTotal / lCount
                End If
            End If

            AverageNetProfit = sAverage

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, False)
        End Try

CleanExit:
        Exit Function
    End Function
#End Region

End Class
