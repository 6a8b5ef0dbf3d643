' Keeps per-strategy trade orders in a DAO results database. Each strategy gets its own table,
' named from the orders prefix and the strategy name, and a linked filter table inside the results
' database points at a symbol list in the profile database. Callers first hand over the database
' with SetResultsDatabase, then call Initialize, which records the settings, creates the strategy
' table if needed and relinks the filter table. Saving runs a strategy's order array through
' ConvertOrders, which keeps only executed orders and stamps each with its test period and dates,
' and passes the result to SaveOrderData. Loading reads stored OrderData fields back into
' maoOrderData, either for every filtered symbol or for one symbol. Every public member logs the
' exceptions its native-exception filter accepts and lets others propagate, so a caught failure
' leaves a function returning its default value.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Xml.XPath
Imports EldeLin
Imports OSDataStoreAPI
Imports OSUtility
Imports OSUtility.modUtilityMain
Imports dao
Imports VB = Microsoft.VisualBasic

<ComClass("1E541143-51E9-4C05-B1AD-1288883FFEFA", "BB37CDAA-1015-44F6-8A9A-6655A04710A0", "47A0757B-C371-45DE-A375-95EA64762E9F")> _
Partial Public Class COrders

#Region "  Constants  "

    ''' <summary>
    ''' Name of the linked table inside the results database that points at the profile database's
    ''' symbol list; InitializeDB recreates it and Dispose removes it.
    ''' </summary>
    Private Const SYMBOLS_FILTER_TABLE As String = "_SymbolsFilter"

    Private Const RESULTS_DB_EXT As String = ".otr"
    Private Const PROFILE_DB_EXT As String = ".otp"

    Private Const RESULTS_FOLDER As String = "\Results\"
    Private Const PROFILE_FOLDER As String = "\Profiles\"

    ''' <summary>
    ''' Prefix of each strategy's orders table; InitializeDB appends the strategy name, or "All
    ''' Strategies" when none is given, and passes the result through SafeTableName.
    ''' </summary>
    Private Const TABLE_NAME_BASE As String = "Orders_"

    ''' <summary>
    ''' Profile tables that can feed the symbol filter link; InitializeDB prefers the analyzed list,
    ''' then the simulation list, and falls back to FocusList.
    ''' </summary>
    Public Const ANALYZED_SYMBOLS_TABLE As String = "_AnalyzedSymbols"
    Public Const SIMULATION_SYMBOLS_TABLE As String = "_SimulationSymbols"

    Private Const CHUNK_SIZE As Integer = 16 * 1024

#End Region  ' Constants

#Region "  Enums  "
#End Region

#Region "  Structures  "
#End Region

#Region "  Variables  "

    ''' <summary>
    ''' Results database set by SetResultsDatabase; InitializeDB, LoadOrders, LoadOrdersForSymbol
    ''' and DeleteAllOrders do nothing while it is Nothing.
    ''' </summary>
    Private moDBResults As Database

    ''' <summary>
    ''' Built on the same database; its TableName and SymbolIndex drive the load queries, and
    ''' Initialize and LoadOrdersForSymbol both change its current symbol.
    ''' </summary>
    Private moSymbolMgr As CResultSymbolMgr

    Private moConditionMgr As CConditionManager

    ''' <summary>
    ''' Orders table for the current strategy, set only by InitializeDB; it is Nothing until then,
    ''' which makes DeleteAllOrders a no-op.
    ''' </summary>
    Private msTableName As String

    ''' <summary>
    ''' Settings last handed to Initialize.
    ''' </summary>
    Private mtSettings As TypeAnalyzeSettings
    Private mbBTFilterDisabled As Boolean

    ''' <summary>
    ''' Filled by LoadOrders, LoadOrdersForSymbol and AddOrderData; each load first sets it to
    ''' Nothing, so it holds only the latest load plus any later appends.
    ''' </summary>
    Private maoOrderData() As COrderData

    Private mnAdvisorCutoff As Integer

#End Region  ' Variables

#Region "  Properties  "

    ''' <summary>
    ''' Binds the results database and builds the symbol and condition managers on it. It must run
    ''' before Initialize, because InitializeDB returns False while no database is set.
    ''' </summary>
    Public Sub SetResultsDatabase(ByVal oDBResults As DAO.Database)

        Dim sEText As String = String.Empty

        Try
            moDBResults = oDBResults
            moSymbolMgr = New CResultSymbolMgr(oDBResults)
            moConditionMgr = New CConditionManager(oDBResults)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            ' The catch runs only when FilterNativeException accepts the exception after filling
            ' sEText with native details; otherwise the exception propagates to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try

    End Sub

#End Region  ' Properties

#Region "  Methods  "


    ''' <summary>
    ''' Disposes the symbol manager and removes the filter link from the results database. A caller
    ''' that clears moDBResults first, as DeleteAllOrders does, keeps the link in place.
    ''' </summary>
    Public Sub Dispose()

        Dim sEText As String = String.Empty

        Try
            If Not moSymbolMgr Is Nothing Then
                moSymbolMgr.Dispose()
                moSymbolMgr = Nothing
            End If


            If Not moDBResults Is Nothing Then
                DAODeleteTable(moDBResults, SYMBOLS_FILTER_TABLE)
                moDBResults = Nothing
            End If

            maoOrderData = Nothing

            GC.SuppressFinalize(Me)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Sub

    ''' <summary>
    ''' Exposes the private link name so other code can query the filter table this class maintains.
    ''' </summary>
    Public Shared Function SymbolFilterTable() As String

        Dim sEText As String = String.Empty

        Try
            SymbolFilterTable = SYMBOLS_FILTER_TABLE

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Function

    ''' <summary>
    ''' Sums each leg's first trade plan entry, price times quantity, and returns the absolute
    ''' total. For example, legs of 50 x 100 and 20 x -100 give 5000 - 2000 = 3000. Signs are summed
    ''' before Math.Abs, so opposing legs offset each other.
    ''' </summary>
    Public Shared Function ProfitPctDivisor(ByVal aoOrderTradePlan() As COrderTradePlan) As Single

        Dim sEText As String = String.Empty

        Try
            Dim fProfitPctDivisor As Single = 0
            Dim lCnt As Integer

            Dim legsList As SortedList(Of Short, COrderTradePlan()) = GetOrderTradplanGroupedByLegID(aoOrderTradePlan)
            ' No trade plan, or no legs after grouping, returns 0.
            If legsList Is Nothing OrElse legsList.Count = 0 Then
                ProfitPctDivisor = fProfitPctDivisor
                Exit Function
            End If

            For lCnt = 0 To legsList.Count - 1
                ' Reuses the parameter to hold the current leg's entries; only the first entry of
                ' each leg is priced.
                aoOrderTradePlan = CType(legsList.Values(lCnt), COrderTradePlan())
                fProfitPctDivisor = fProfitPctDivisor + _
                        CSng(aoOrderTradePlan(0).fPrice * aoOrderTradePlan(0).fQuantity)


            Next

            ProfitPctDivisor = Math.Abs(fProfitPctDivisor)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try

    End Function

    Friend Property AdvisorCutoff() As Integer
        Get
            Return mnAdvisorCutoff
        End Get
        Set(value As Integer)
            mnAdvisorCutoff = value
        End Set
    End Property

    ''' <summary>
    ''' Prepares the database first, then sets the symbol manager's current symbol to the given
    ''' symbol, periodicity and compression.
    ''' </summary>
    Public Sub Initialize(ByVal sStrategyName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sList As String)

        Dim sEText As String = String.Empty

        Try
            mtSettings = tSettings
            InitializeDB(sStrategyName, sList)
            moSymbolMgr.SetSymbolInfo(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same preparation as the other overload, but leaves the symbol manager's current symbol
    ''' unchanged.
    ''' </summary>
    Public Sub Initialize(ByVal sStrategyName As String, ByRef tSettings As TypeAnalyzeSettings, ByVal sList As String)

        Dim sEText As String = String.Empty

        Try
            mtSettings = tSettings
            InitializeDB(sStrategyName, sList)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the strategy's orders table and the symbol filter link. Returns False when either
    ''' database is missing, and also when an exception is caught, since the result then keeps its
    ''' default.
    ''' </summary>
    Public Function InitializeDB(ByVal sStrategyName As String, ByVal sActiveList As String) As Boolean

        Dim sEText As String = String.Empty

        Try
            If moDBResults Is Nothing Or goGlobals.gdbProfile Is Nothing Then
                InitializeDB = False
                Exit Function
            End If

            ' A Nothing or empty strategy name maps to the shared "All Strategies" table.
            If sStrategyName Is Nothing OrElse sStrategyName.Length = 0 Then
                sStrategyName = "All Strategies"
            End If

            msTableName = SafeTableName(TABLE_NAME_BASE & sStrategyName)

            ' Refreshes TableDefs so the existence check sees the database's current table list
            ' before a table is created.
            moDBResults.TableDefs.Refresh()
            If Not DAOTableExists(moDBResults, msTableName) Then
                CreateOrdersTable(msTableName)
            End If

            ' Drops any earlier link before relinking, so a link left by a previous call is
            ' replaced.
            DAODeleteTable(moDBResults, SYMBOLS_FILTER_TABLE)

            ' Links the first profile table found: analyzed symbols, then simulation symbols.
            ' FocusList is the fallback and is linked without an existence check.
            If DAOTableExists(goGlobals.gdbProfile, ANALYZED_SYMBOLS_TABLE) Then
                DAOCreateLinkedTable(moDBResults, SYMBOLS_FILTER_TABLE, ANALYZED_SYMBOLS_TABLE, goGlobals.gdbProfile.Name)
            ElseIf DAOTableExists(goGlobals.gdbProfile, SIMULATION_SYMBOLS_TABLE) Then
                DAOCreateLinkedTable(moDBResults, SYMBOLS_FILTER_TABLE, SIMULATION_SYMBOLS_TABLE, goGlobals.gdbProfile.Name)
            Else
                DAOCreateLinkedTable(moDBResults, SYMBOLS_FILTER_TABLE, "FocusList", goGlobals.gdbProfile.Name)
            End If

            InitializeDB = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Function

    ''' <summary>
    ''' Converts using intervals taken from the data provider, then passes the result to
    ''' SaveOrderData.
    ''' </summary>
    Public Sub SaveOrders(ByVal oDP As CNSDPBase, ByVal aoOrders() As COrderStrategy, ByVal tStats As TSTATS, ByVal tSettings As TypeAnalyzeSettings, ByVal bSaveUpToRightEdge As Boolean)

        Dim sEText As String = String.Empty

        Try
            Dim oOrderData As COrderData = New COrderData()
            oOrderData = ConvertOrders(oDP, aoOrders, tStats, tSettings, bSaveUpToRightEdge)
            SaveOrderData(oOrderData)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Sub

    ''' <summary>
    ''' Variant for callers that supply symbol identity, profit data and test intervals directly.
    ''' </summary>
    Public Sub SaveOrders(ByVal oDP As CNSDPBase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oProfitData As IProfitData, ByVal nBTBegin As Integer, ByVal nBTLen As Integer, ByVal nFTBegin As Integer, ByVal nFTLen As Integer, ByVal aoOrders() As COrderStrategy, ByVal tStats As TSTATS, ByVal tSettings As TypeAnalyzeSettings, ByVal bSaveUpToRightEdge As Boolean)

        Dim sEText As String = String.Empty

        Try
            Dim oOrderData As COrderData = New COrderData()
            oOrderData = ConvertOrders(oDP, sSymbol, sCountry, sExchange, nSymbolType, oProfitData, nBTBegin, nBTLen, nFTBegin, nFTLen, aoOrders, tStats, tSettings, bSaveUpToRightEdge)
            SaveOrderData(oOrderData)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Sub

    ''' <summary>
    ''' GetOptimizationIntervals fills the back-test and forward-test start bars and lengths through
    ''' ByRef arguments. The call then delegates, passing the provider's own symbol fields and
    ''' profit data.
    ''' </summary>
    Public Function ConvertOrders(ByVal oDP As CNSDPBase, ByVal aoOrders() As COrderStrategy, ByVal tStats As TSTATS, ByVal tSettings As TypeAnalyzeSettings, ByVal bSaveUpToRightEdge As Boolean) As COrderData

        Dim sEText As String = String.Empty
        Dim nBTBegin As Integer
        Dim nFTBegin As Integer
        Dim nBTLen As Integer
        Dim nFTLen As Integer

        Try
            CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nBTBegin, nBTLen, nFTBegin, nFTLen)
            ConvertOrders = ConvertOrders(oDP, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData, nBTBegin, nBTLen, nFTBegin, nFTLen, aoOrders, tStats, tSettings, bSaveUpToRightEdge)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds a COrderData header from the symbol and statistics, then copies each qualifying order
    ''' into a COrderRecord. lCount is the write index: every order first gets a fresh record at
    ''' that slot, and a skipped order leaves the slot to be replaced by the next kept one, so kept
    ''' records stay contiguous.
    ''' </summary>
    Public Function ConvertOrders(ByVal oDP As CNSDPBase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oProfitData As IProfitData, ByVal nBTBegin As Integer, ByVal nBTLen As Integer, ByVal nFTBegin As Integer, ByVal nFTLen As Integer, ByVal aoOrders() As COrderStrategy, ByVal tStats As TSTATS, ByVal tSettings As TypeAnalyzeSettings, ByVal bSaveUpToRightEdge As Boolean) As COrderData

        Dim lCount As Integer
        Dim sEText As String = String.Empty

        Try
            Dim oOrderData As COrderData = New COrderData()

            ' Nothing or an empty order array returns a COrderData with no fields set.
            If aoOrders IsNot Nothing AndAlso aoOrders.Length > 0 Then
                oOrderData = New COrderData()
                oOrderData.sSymbol = sSymbol
                oOrderData.sCountry = sCountry
                oOrderData.sExchange = sExchange
                oOrderData.nSymbolType = nSymbolType
                oOrderData.nCurrencyIndicator = oProfitData.CurrencyIndicator
                oOrderData.dPriceFactor = oProfitData.PriceFactor
                oOrderData.nNumBarsPerYear = tStats.BarsPerYear
                oOrderData.tBTStats = tStats
                oOrderData.nBTLength = nBTLen
                oOrderData.nFTLength = nFTLen

                ' Sized for every order; the loop's end trims it to the kept count.
                oOrderData.aoOrders = New COrderRecord(aoOrders.Length - 1) {}

                Dim oOrder As COrderStrategy
                Dim nIdx As Integer
                For nIdx = 0 To aoOrders.Length - 1
                    oOrder = aoOrders(nIdx)
                    oOrderData.aoOrders(lCount) = New COrderRecord()

                    ' Keeps only orders that have an entry execution, an exit execution (unless
                    ' open positions up to the right edge are wanted), and an exit bar not before
                    ' the entry bar.
                    If oOrder.nEntryExecution <> 0 Then
                        If bSaveUpToRightEdge OrElse oOrder.nExitExecution <> 0 Then
                            If oOrder.nExitRec >= oOrder.nEntryRec Then

                                ' Under auto testing, an order entering by the last back-test bar
                                ' and exiting on or after it is dropped. With nBTBegin 100 and
                                ' length 50 that bar is 149, so entry 120 with exit 160 is
                                ' skipped. Kept orders get no test period in this branch.
                                If goGlobals.AutoTesting Then
                                    If oOrder.nEntryRec <= nBTBegin + oOrderData.nBTLength - 1 AndAlso oOrder.nExitRec >= nBTBegin + oOrderData.nBTLength - 1 Then
                                        Continue For
                                    End If
                                Else
                                    ' Classifies by entry bar. With a back test over bars 100 to
                                    ' 149 and a forward test of 30 bars from 150, entry 120 is
                                    ' back test, 160 is forward test and 90 is none.
                                    If oOrder.nEntryRec >= nBTBegin AndAlso oOrder.nEntryRec <= nBTBegin + oOrderData.nBTLength - 1 Then
                                        oOrderData.aoOrders(lCount).nTestPeriod = enuTestPeriod.enuBackTest
                                    ElseIf oOrder.nEntryRec >= nFTBegin And oOrder.nEntryRec <= nFTBegin + oOrderData.nFTLength - 1 Then
                                        oOrderData.aoOrders(lCount).nTestPeriod = enuTestPeriod.enuForwardTest
                                    Else
                                        oOrderData.aoOrders(lCount).nTestPeriod = enuTestPeriod.enuNone
                                    End If
                                End If

                                ' With a data provider, the extremes are computed from its bars
                                ' and the dates are read at the entry, exit and signal records;
                                ' without one, the order's own values are used.
                                If oDP IsNot Nothing Then
                                    oOrderData.aoOrders(lCount).fHighestHigh = HighestHigh(oOrder, oDP)
                                    oOrderData.aoOrders(lCount).fLowestLow = LowestLow(oOrder, oDP)
                                    oOrderData.aoOrders(lCount).dEntryDate = oDP.Date(oOrder.nEntryRec)
                                    oOrderData.aoOrders(lCount).dSigEntryDate = oDP.Date(oOrder.nSigEntryRec)
                                    oOrderData.aoOrders(lCount).dExitDate = oDP.Date(oOrder.nExitRec)
                                    oOrderData.aoOrders(lCount).dSigExitDate = oDP.Date(oOrder.nSigExitRec)
                                Else
                                    oOrderData.aoOrders(lCount).fHighestHigh = oOrder.fHighestHigh
                                    oOrderData.aoOrders(lCount).fLowestLow = oOrder.fLowestLow
                                    ' Without a provider, a non-empty trade plan supplies the
                                    ' entry date from its first entry and the exit date from its
                                    ' last.
                                    If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length = 0 Then
                                        oOrderData.aoOrders(lCount).dEntryDate = oOrder.dEntryDate
                                        oOrderData.aoOrders(lCount).dExitDate = oOrder.dExitDate
                                    Else
                                        oOrderData.aoOrders(lCount).dEntryDate = oOrder.aoOrderTradePlan(0).dDate
                                        oOrderData.aoOrders(lCount).dExitDate = oOrder.aoOrderTradePlan(oOrder.aoOrderTradePlan.Length - 1).dDate
                                    End If
                                    oOrderData.aoOrders(lCount).dSigEntryDate = oOrder.dSigEntryDate
                                    oOrderData.aoOrders(lCount).dSigExitDate = oOrder.dSigExitDate
                                End If

                                oOrderData.aoOrders(lCount).dMargin = oOrder.fMargin
                                oOrderData.aoOrders(lCount).fEntryValue = oOrder.fEntryValue
                                oOrderData.aoOrders(lCount).fExitValue = oOrder.fExitValue
                                oOrderData.aoOrders(lCount).bLong = oOrder.bLong
                                oOrderData.aoOrders(lCount).nADV = oOrder.nADV

                                ' The record gets its own array sized to the plan and filled entry
                                ' by entry, with the count stored alongside.
                                If oOrder.aoOrderTradePlan IsNot Nothing Then
                                    oOrderData.aoOrders(lCount).aoOrderTradePlan = New COrderTradePlan(oOrder.aoOrderTradePlan.Length - 1) {}
                                    oOrderData.aoOrders(lCount).nNumOrderTradePlan = oOrder.aoOrderTradePlan.Length
                                    For nPlan As Integer = 0 To oOrder.aoOrderTradePlan.Length - 1
                                        oOrderData.aoOrders(lCount).aoOrderTradePlan(nPlan) = oOrder.aoOrderTradePlan(nPlan)
                                    Next
                                End If

                                oOrderData.aoOrders(lCount).sSource = oOrder.sSource
                                ' Advances only for kept orders.
                                lCount = lCount + 1
                            End If
                        End If
                    End If
                Next

                ' Trims unused slots; when no order is kept, ReDim Preserve to -1 leaves an empty
                ' array.
                If oOrderData.aoOrders.Length <> lCount Then
                    ReDim Preserve oOrderData.aoOrders(lCount - 1)
                End If
            End If

            ConvertOrders = oOrderData

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Function

    ''' <summary>
    ''' Loads the OrderData of every stored row whose symbol appears in the filter link, matched by
    ''' symbol, country, exchange and type, and has the given periodicity and compression.
    ''' </summary>
    Public Sub LoadOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

        Dim sEText As String = String.Empty
        Dim oRS As DAO.Recordset
        Dim lCount As Integer

        Try
            If moDBResults Is Nothing Then
                Exit Sub
            End If

            maoOrderData = Nothing

            Dim sSymbolTable As String = "[" & SQLFixup(moSymbolMgr.TableName) & "]"
            ' The join maps the symbol table's Exchange and SymbolType onto the filter table's
            ' ExchangeName and Type, and the enums enter the SQL as integer text.
            Dim sSQL As String = String.Format("Select [" & msTableName & "].[OrderData] From [" & msTableName & "] Where [" & msTableName & "].[SymbolIndex] In (Select " & sSymbolTable & ".[SymbolIndex] From " & sSymbolTable & " Inner Join [{0}] On " & sSymbolTable & ".[Symbol] = [{0}].[Symbol] Where " & sSymbolTable & ".[Country] = [{0}].[Country] AND       " & sSymbolTable & ".[Exchange] = [{0}].[ExchangeName] AND       " & sSymbolTable & ".[SymbolType] = [{0}].[Type] AND       " & sSymbolTable & ".[Periodicity] = " & CStr(CInt(nPeriodicity)) & " AND       " & sSymbolTable & ".[Compression] = " & CStr(CInt(nCompression)) & ")", SYMBOLS_FILTER_TABLE)

            oRS = moDBResults.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)
            Try
                ' Moving to the last record makes the dynaset's RecordCount cover all rows before
                ' the array is sized; an empty result gives RecordCount 0 and an empty array.
                If Not oRS.EOF Then
                    oRS.MoveLast()
                    oRS.MoveFirst()
                End If

                ReDim maoOrderData(oRS.RecordCount - 1)

                While Not oRS.EOF
                    ' Grows by 1001 slots if more rows arrive than were counted.
                    If lCount >= maoOrderData.Length Then
                        ReDim Preserve maoOrderData(lCount + 1000)
                    End If
                    maoOrderData(lCount) = GetOrderData(oRS.Fields("OrderData"))
                    lCount = lCount + 1
                    oRS.MoveNext()
                End While

                ' Drops the slots that growth left unused.
                If maoOrderData.Length <> lCount Then
                    ReDim Preserve maoOrderData(lCount - 1)
                End If
            Finally
                oRS.Close()
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Sub

    ''' <summary>
    ''' Points the symbol manager at one symbol, then loads only the first matching row.
    ''' maoOrderData stays Nothing when no row matches, and the symbol manager keeps this symbol
    ''' afterwards.
    ''' </summary>
    Public Sub LoadOrdersForSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

        Dim sEText As String = String.Empty

        Try
            If moDBResults Is Nothing Then
                Exit Sub
            End If

            maoOrderData = Nothing

            moSymbolMgr.SetSymbolInfo(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

            Dim oRS As DAO.Recordset
            ' Filters on the SymbolIndex the symbol manager reports after SetSymbolInfo.
            Dim sSQL As String = "Select [OrderData] From [" & msTableName & "] Where [SymbolIndex] = " & CStr(moSymbolMgr.SymbolIndex)

            oRS = moDBResults.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)
            Try
                If Not oRS.EOF Then
                    ReDim maoOrderData(0)
                    maoOrderData(0) = GetOrderData(oRS.Fields("OrderData"))
                End If
            Finally
                oRS.Close()
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one entry by growing the array by one. For example, with three items, ReDim Preserve
    ''' to upper bound 3 yields four slots and the new data lands at index 3.
    ''' </summary>
    Public Sub AddOrderData(ByVal tOrderData As COrderData)

        Dim sEText As String = String.Empty

        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length < 0 Then
                ReDim maoOrderData(0)
            Else
                ReDim Preserve maoOrderData(maoOrderData.Length)
            End If

            maoOrderData(maoOrderData.Length - 1) = tOrderData

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Sub

    ''' <summary>
    ''' Works through a temporary instance built from this instance's results database. Its
    ''' Initialize resolves the named strategy's table name, and the parameterless overload then
    ''' drops that table, leaving this instance's own table name untouched.
    ''' </summary>
    Public Sub DeleteAllOrders(ByVal sProfileName As String, ByVal sStrategyName As String)

        Dim sEText As String = String.Empty

        Try
            Dim oOrders As COrders = New COrders(moDBResults)
            oOrders.Initialize(sStrategyName, New TypeAnalyzeSettings(), String.Empty)
            oOrders.DeleteAllOrders()
            ' The filter link is shared with this object, so the temporary instance leaves it in place.
            oOrders.moDBResults = Nothing
            oOrders.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the table named by msTableName if it exists. It does nothing before InitializeDB has
    ''' set the name or while no database is set.
    ''' </summary>
    Public Sub DeleteAllOrders()

        Dim sEText As String = String.Empty

        Try
            If msTableName Is Nothing OrElse msTableName.Length = 0 Then
                Exit Sub
            End If

            If moDBResults Is Nothing Then
                Exit Sub
            End If

            ' Refreshes TableDefs so the existence check sees the database's current table list.
            moDBResults.TableDefs.Refresh()
            If DAOTableExists(moDBResults, msTableName) Then
                moDBResults.Execute("DROP TABLE [" & msTableName & "]")
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEText)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEText, False)
        End Try
    End Sub

#End Region  ' Methods


End Class
