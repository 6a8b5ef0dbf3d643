' Holds one symbol's descriptive data, its backtest statistics and its list of traded orders,
' filled from a binary stream by FromBinary. Clone builds a copy whose orders are cloned one by
' one, and BarsInTrade totals the bars spent in trade across all orders.
Imports System.IO
Imports EldeLin.modOTError

Public Class COrderData

    'each instance contains data for one underlying that traded through out the plan

    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As EldeLin.enuSymbolType
    Public nCurrencyIndicator As EldeLin.enuGlobalCurrencyIndicator
    Public dPriceFactor As Double
    Public nBTLength As Integer
    Public nFTLength As Integer
    Public nNumBarsPerYear As Integer

    Public aoOrders As COrderRecord()  'array of (orders that traded) in chronological order

    Public tBTStats As EldeLin.TSTATS 'backtest stats


    ''' <summary>
    ''' Reads fields in a fixed order that must match the writer. The order is backtest stats, three
    ''' strings, two Int16 enum codes, the price factor, three Int32 values and the order count,
    ''' then each order record. A count of zero or less returns with aoOrders unchanged and no
    ''' records read.
    ''' </summary>
    Friend Sub FromBinary(ByVal oBin As BinaryReader, ByVal oConditionMgr As EldeLin.CConditionManager)

        Dim nNumOrders As Integer, nIdx As Integer

        tBTStats.FromBinaryBTOnly(oBin)

        sSymbol = oBin.ReadString
        sCountry = oBin.ReadString
        sExchange = oBin.ReadString
        nSymbolType = CType(oBin.ReadInt16, EldeLin.enuSymbolType)
        nCurrencyIndicator = CType(oBin.ReadInt16, EldeLin.enuGlobalCurrencyIndicator)
        dPriceFactor = oBin.ReadDouble
        nBTLength = oBin.ReadInt32
        nFTLength = oBin.ReadInt32
        nNumBarsPerYear = oBin.ReadInt32

        nNumOrders = oBin.ReadInt32

        If nNumOrders <= 0 Then Exit Sub

        ' Sized to the count, so indexes run from 0 to nNumOrders - 1; each record reads its own
        ' bytes next from the same stream.
        ReDim aoOrders(nNumOrders - 1)

        For nIdx = 0 To nNumOrders - 1
            aoOrders(nIdx) = New COrderRecord

            aoOrders(nIdx).FromBinary(oBin, oConditionMgr)
        Next nIdx

    End Sub

    Friend Function Clone() As COrderData

        Dim oData As COrderData
        Dim nIdx As Integer

        oData = New COrderData
        oData.sSymbol = Me.sSymbol
        oData.sCountry = Me.sCountry
        oData.sExchange = Me.sExchange
        oData.nSymbolType = Me.nSymbolType
        oData.nCurrencyIndicator = Me.nCurrencyIndicator
        oData.dPriceFactor = Me.dPriceFactor
        oData.nBTLength = Me.nBTLength
        oData.nFTLength = Me.nFTLength
        oData.nNumBarsPerYear = Me.nNumBarsPerYear
        oData.tBTStats = Me.tBTStats

        ' A source with no orders, whether Nothing or empty, leaves the copy's aoOrders as
        ' Nothing.
        If Not Me.aoOrders Is Nothing Then
            If Me.aoOrders.Length > 0 Then
                ReDim oData.aoOrders(Me.aoOrders.Length - 1)

                For nIdx = 0 To Me.aoOrders.Length - 1

                    oData.aoOrders(nIdx) = Me.aoOrders(nIdx).Clone
                Next nIdx
            End If
        End If

        Clone = oData
        Exit Function

    End Function

    ''' <summary>
    ''' Sums each order's own BarsInTrade, and no orders gives 0. Example: orders of 3 and 5 bars
    ''' give 8.
    ''' </summary>
    Friend Function BarsInTrade() As Integer

        Dim nBars As Integer
        Dim nIdx As Integer

        If Me.aoOrders Is Nothing Then Return 0
        If Me.aoOrders.Length = 0 Then Return 0

        For nIdx = 0 To Me.aoOrders.Length - 1

            nBars = nBars + Me.aoOrders(nIdx).BarsInTrade
        Next nIdx

        BarsInTrade = nBars

    End Function

    Public Sub SetBTStats(ByVal tStats As EldeLin.TSTATS)

        Dim sNativeStackInfo As String
        sNativeStackInfo = String.Empty

        Try


            tBTStats = tStats


        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            Const br As String = vbCrLf

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & br & br & _
                     "NATIVE EXCEPTION INFO/STACK:" & br & sNativeStackInfo, False)

        End Try

    End Sub

End Class
