Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modOTError
Imports OSDataStoreAPI
Imports OSUtility
Imports OSUtility.modDBUtils

''' <summary>
''' Construction, storage of the per-symbol order blobs, the filters the statistics run through,
''' the trade-plan profit helpers and the statistics the detail report reads.
''' </summary>
Partial Public Class COrders

#Region "  Construction  "

    ''' <summary>
    ''' COM creation needs a public constructor with no parameters; SetResultsDatabase must follow.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal oDBResults As dao.Database)
        MyBase.New()
        SetResultsDatabase(oDBResults)
    End Sub

#End Region

#Region "  Storage  "

    ''' <summary>
    ''' One row per symbol entry of SymbolInfo: its index and the COrderData written as a blob.
    ''' </summary>
    Private Sub CreateOrdersTable(ByVal sTableName As String)
        moDBResults.Execute("CREATE TABLE [" & sTableName & "] ([SymbolIndex] LONG NOT NULL, [OrderData] LONGBINARY, CONSTRAINT [PrimaryKey] PRIMARY KEY ([SymbolIndex]))")
        moDBResults.TableDefs.Refresh()
    End Sub

    ''' <summary>
    ''' Stores one symbol's orders under its SymbolInfo index (periodicity and compression as last
    ''' set on the symbol manager), replacing what was stored for it.
    ''' </summary>
    Private Sub SaveOrderData(ByVal oOrderData As COrderData)
        If moDBResults Is Nothing OrElse oOrderData Is Nothing OrElse oOrderData.sSymbol Is Nothing Then Exit Sub

        moSymbolMgr.SetSymbolInfo(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange, oOrderData.nSymbolType, moSymbolMgr.Periodicity, moSymbolMgr.Compression)

        Dim oStream As New MemoryStream
        Dim oBin As New BinaryWriter(oStream)
        oOrderData.tBTStats.ToBinaryBTOnly(oBin)
        oBin.Write(If(oOrderData.sSymbol, String.Empty))
        oBin.Write(If(oOrderData.sCountry, String.Empty))
        oBin.Write(If(oOrderData.sExchange, String.Empty))
        oBin.Write(CShort(oOrderData.nSymbolType))
        oBin.Write(CShort(oOrderData.nCurrencyIndicator))
        oBin.Write(oOrderData.dPriceFactor)
        oBin.Write(oOrderData.nBTLength)
        oBin.Write(oOrderData.nFTLength)
        oBin.Write(oOrderData.nNumBarsPerYear)
        If oOrderData.aoOrders Is Nothing Then
            oBin.Write(0)
        Else
            oBin.Write(oOrderData.aoOrders.Length)
            For Each oOrder As COrderRecord In oOrderData.aoOrders
                oOrder.ToBinary(oBin, moConditionMgr)
            Next
        End If
        oBin.Flush()

        Dim oRS As dao.Recordset = moDBResults.OpenRecordset(msTableName, dao.RecordsetTypeEnum.dbOpenTable)
        Try
            oRS.Index = "PrimaryKey"
            oRS.Seek("=", moSymbolMgr.SymbolIndex)
            If oRS.NoMatch Then
                oRS.AddNew()
                oRS.Fields("SymbolIndex").Value = moSymbolMgr.SymbolIndex
            Else
                oRS.Edit()
            End If
            oRS.Fields("OrderData").Value = oStream.ToArray()
            oRS.Update()
        Finally
            oRS.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads one symbol's orders back from the blob SaveOrderData wrote.
    ''' </summary>
    Private Function GetOrderData(ByVal oField As dao.Field) As COrderData
        Dim oOrderData As New COrderData
        Dim abData() As Byte = TryCast(oField.Value, Byte())
        If abData Is Nothing OrElse abData.Length = 0 Then Return oOrderData

        Using oBin As New BinaryReader(New MemoryStream(abData))
            oOrderData.FromBinary(oBin, moConditionMgr)
        End Using
        Return oOrderData
    End Function

#End Region

#Region "  Filters  "

    ''' <summary>
    ''' Keeps the entries of one symbol (case-insensitive); an empty symbol keeps them all.
    ''' </summary>
    Private Function FilterBySymbol(ByVal sSymbol As String, ByVal aoOrderData() As COrderData) As COrderData()
        If sSymbol Is Nothing OrElse sSymbol.Length = 0 OrElse aoOrderData Is Nothing Then Return aoOrderData
        Return aoOrderData.Where(Function(o) o IsNot Nothing AndAlso String.Compare(o.sSymbol, sSymbol, True) = 0).ToArray()
    End Function

    ''' <summary>
    ''' Keeps the orders of the back test or the forward test; any other period, or the filter
    ''' switched off by BTFilterDisabled, keeps them all.
    ''' </summary>
    Private Function FilterByBackTest(ByVal nTestPeriod As enuTestPeriod, ByVal aoOrderData() As COrderData) As COrderData()
        If mbBTFilterDisabled Then Return aoOrderData
        If nTestPeriod <> enuTestPeriod.enuBackTest AndAlso nTestPeriod <> enuTestPeriod.enuForwardTest Then Return aoOrderData
        Return FilterOrders(aoOrderData, Function(o) o.nTestPeriod = nTestPeriod)
    End Function

    ''' <summary>
    ''' Keeps the long or the short orders; both keeps them all.
    ''' </summary>
    Private Function FilterByOrderType(ByVal nOrderType As enuTradeTypes, ByVal aoOrderData() As COrderData) As COrderData()
        Select Case nOrderType
            Case enuTradeTypes.enuLongs
                Return FilterOrders(aoOrderData, Function(o) o.bLong)
            Case enuTradeTypes.enuShorts
                Return FilterOrders(aoOrderData, Function(o) Not o.bLong)
            Case Else
                Return FilterOrders(aoOrderData, Function(o) True)
        End Select
    End Function

    ''' <summary>
    ''' Keeps the orders whose advisor score (nADV) reaches the level.
    ''' </summary>
    Private Function FilterByAdvisor(ByVal nAdvisorLevel As Integer, ByVal aoOrderData() As COrderData) As COrderData()
        Return FilterOrders(aoOrderData, Function(o) o.nADV >= nAdvisorLevel)
    End Function

    ''' <summary>
    ''' Keeps the orders entered within the dates (both inclusive); outside a simulation the exit
    ''' must fall within them too.
    ''' </summary>
    Private Function FilterByDateRange(ByVal dMinDate As Date, ByVal dMaxDate As Date, ByVal bSimulation As Boolean, ByVal aoOrderData() As COrderData) As COrderData()
        Return FilterOrders(aoOrderData, Function(o) o.dEntryDate >= dMinDate AndAlso o.dEntryDate <= dMaxDate AndAlso (bSimulation OrElse o.dExitDate <= dMaxDate))
    End Function

    ''' <summary>
    ''' The entries with the orders that pass; entries left without orders (and empty slots) drop out.
    ''' </summary>
    Private Shared Function FilterOrders(ByVal aoOrderData() As COrderData, ByVal fnKeep As Func(Of COrderRecord, Boolean)) As COrderData()
        If aoOrderData Is Nothing Then Return Nothing
        Dim colResult As New List(Of COrderData)
        For Each oOrderData As COrderData In aoOrderData
            If oOrderData Is Nothing OrElse oOrderData.aoOrders Is Nothing Then Continue For
            oOrderData.aoOrders = oOrderData.aoOrders.Where(fnKeep).ToArray()
            If oOrderData.aoOrders.Length > 0 Then colResult.Add(oOrderData)
        Next
        Return colResult.ToArray()
    End Function

#End Region

#Region "  Trade plan profit  "

    ''' <summary>
    ''' Profit of a position from its trade plans: each leg's sells less its buys (quantities are
    ''' signed, buys positive), an open remainder valued at the leg's last price, times the price
    ''' factor; net takes off the commissions. Weighted, the legs are summed as traded and the sum
    ''' is given per unit of the first entry's quantity; unweighted, each leg counts per unit of its
    ''' own first quantity, whatever the ratio between the legs.
    ''' </summary>
    Public Shared Function CalculateProfit(ByVal aoOrderTradePlan() As COrderTradePlan, ByVal nSymbolType As enuSymbolType, ByVal dPriceFactor As Double, ByVal bNet As Boolean, ByVal bWeighted As Boolean) As Single
        If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then Return 0
        If aoOrderTradePlan(0).fQuantity = 0 Then Return 0
        If dPriceFactor = 0 Then dPriceFactor = 1

        Dim dTotal As Double
        For Each aoLeg As COrderTradePlan() In GetOrderTradplanGroupedByLegID(aoOrderTradePlan).Values
            Dim dLeg As Double
            Dim dOpenQuantity As Double
            dLeg = 0
            dOpenQuantity = 0
            For Each oPlan As COrderTradePlan In aoLeg
                dLeg -= CDbl(oPlan.fQuantity) * oPlan.fPrice
                dOpenQuantity += oPlan.fQuantity
                If bNet Then dLeg -= oPlan.fCommissions / dPriceFactor
            Next
            dLeg += dOpenQuantity * aoLeg(aoLeg.Length - 1).fPrice
            If bWeighted Then
                dTotal += dLeg
            ElseIf aoLeg(0).fQuantity <> 0 Then
                dTotal += dLeg / Math.Abs(aoLeg(0).fQuantity)
            End If
        Next

        If bWeighted Then dTotal /= Math.Abs(aoOrderTradePlan(0).fQuantity)
        Return CSng(dTotal * dPriceFactor)
    End Function

    ''' <summary>
    ''' The largest position held: the running quantity after each step, at its highest (in
    ''' absolute size when bAbsolute).
    ''' </summary>
    Public Shared Function LargestInvestment(ByVal aoOrderTradePlan() As COrderTradePlan, ByVal bAbsolute As Boolean) As Single
        If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then Return 0
        Dim fQuantity As Single
        Dim fLargest As Single
        For Each oPlan As COrderTradePlan In aoOrderTradePlan
            fQuantity += oPlan.fQuantity
            If bAbsolute Then
                If Math.Abs(fQuantity) > fLargest Then fLargest = Math.Abs(fQuantity)
            ElseIf fQuantity > fLargest Then
                fLargest = fQuantity
            End If
        Next
        Return fLargest
    End Function

#End Region

#Region "  Detail statistics  "

    '********************************************************************************
    'Call this function to get the percent of the test period spent in trades
    '********************************************************************************
    Public Function PercentInTrade(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod _
                                 , ByVal nOrderType As enuTradeTypes) As Single
        Dim nPeriodLength As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            nPeriodLength = TotalPeriodLength(sSymbol, nTestPeriod, nOrderType)
            If nPeriodLength <= 0 Then Exit Function
            Return CSng(TotalTradeLength(sSymbol, nTestPeriod, nOrderType) / nPeriodLength * 100)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the lowest loss (the losing percent nearest to zero)
    '********************************************************************************
    Public Function LowestLoss(ByVal sSymbol As String _
                             , ByVal nTestPeriod As enuTestPeriod _
                             , ByVal nOrderType As enuTradeTypes) As Single
        Dim aoFilteredData() As COrderData
        Dim nLowest As Single
        Dim nLoss As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            nLowest = HighestLoss(sSymbol, nTestPeriod, nOrderType)
            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Return nLowest
            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        nLoss = oOrder.PctNetProfit(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange _
                                , oOrderData.nSymbolType, oOrderData.dPriceFactor)
                        If nLoss < 0 Then
                            If nLoss > nLowest Then nLowest = nLoss
                        End If
                    Next
                End If
            Next oOrderData

            Return nLowest

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the consecutive losses
    '********************************************************************************
    Public Function ConsecutiveLosses(ByVal sSymbol As String _
                                    , ByVal nTestPeriod As enuTestPeriod _
                                    , ByVal nOrderType As enuTradeTypes) As Integer
        Dim aoFilteredData() As COrderData
        Dim nRtrn As Integer
        Dim nHighest As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function

            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        If oOrder.NetProfit(oOrderData.nSymbolType, oOrderData.dPriceFactor) < 0 Then
                            nRtrn = nRtrn + 1
                            If (nRtrn > nHighest) Then nHighest = nRtrn
                        Else
                            nRtrn = 0
                        End If
                    Next
                End If
            Next oOrderData

            Return nHighest

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the worst drawdown within a trade (percent of entry)
    '********************************************************************************
    Public Function WorstWDD(ByVal sSymbol As String _
                           , ByVal nTestPeriod As enuTestPeriod _
                           , ByVal nOrderType As enuTradeTypes) As Single
        Return LargestOrderValue(sSymbol, nTestPeriod, nOrderType, Function(o) o.WDD())
    End Function

    '********************************************************************************
    'Call this function to get the largest unrealized gain within a trade (percent of entry)
    '********************************************************************************
    Public Function LargestUnrealGain(ByVal sSymbol As String _
                                    , ByVal nTestPeriod As enuTestPeriod _
                                    , ByVal nOrderType As enuTradeTypes) As Single
        Return LargestOrderValue(sSymbol, nTestPeriod, nOrderType, Function(o) o.UnrealizedGain())
    End Function

    '********************************************************************************
    'Call this function to get the average trading efficiency
    '********************************************************************************
    Public Function AverageEfficiency(ByVal sSymbol As String _
                                    , ByVal nTestPeriod As enuTestPeriod _
                                    , ByVal nOrderType As enuTradeTypes) As Single
        Dim aoFilteredData() As COrderData
        Dim nSubTotal As Single
        Dim nNumTrades As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function

            For Each oOrderData As COrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    For Each oOrder As COrderRecord In oOrderData.aoOrders
                        nSubTotal = nSubTotal + oOrder.Efficiency()
                        nNumTrades = nNumTrades + 1
                    Next
                End If
            Next oOrderData

            If nNumTrades > 0 Then Return nSubTotal / nNumTrades

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The largest value one order gives, 0 when there are none.
    ''' </summary>
    Private Function LargestOrderValue(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes, ByVal fnValue As Func(Of COrderRecord, Single)) As Single
        Dim aoFilteredData() As COrderData
        Dim nLargest As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function

            For Each oOrderData As COrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    For Each oOrder As COrderRecord In oOrderData.aoOrders
                        If fnValue(oOrder) > nLargest Then nLargest = fnValue(oOrder)
                    Next
                End If
            Next oOrderData

            Return nLargest

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#End Region

End Class
