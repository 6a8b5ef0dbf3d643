' Holds one trade's record (signal and fill dates, margin, direction, price extremes, nADV, test
' period, source tag) and an ordered array of COrderTradePlan steps, and derives per-trade
' statistics from it. ToBinary and FromBinary stream every field in one fixed order and hand each
' trade plan the shared condition manager, so the two methods must change together. Profit,
' percentage, largest-investment, WDD, efficiency and unrealized-gain figures come from static
' COrders helpers over the plan array. BarsInTrade, Exposure and Commissions walk the array here,
' and APR combines PctNetProfit with BarsInTrade. Each Public method and property logs exceptions
' accepted by FilterNativeException and then returns 0, False or Nothing.
Option Strict On
Imports EldeLin
Imports OSUtility
Imports System.IO
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports EldeLin.modOTError


Public Class COrderRecord
    Public dEntryDate As DateTime
    Public dSigEntryDate As DateTime
    Public dExitDate As DateTime
    Public dSigExitDate As DateTime
    Public dMargin As Double
    Public bLong As Boolean
    Public fEntryValue As Single
    Public fExitValue As Single
    Public nNumOrderTradePlan As Integer
    ''' <summary>
    ''' Expected to hold exactly nNumOrderTradePlan elements. FromBinary reads that many plans and
    ''' Clone copies that many, while ToBinary writes one plan per array element.
    ''' </summary>
    Public aoOrderTradePlan() As COrderTradePlan
    Public fHighestHigh As Single
    Public fLowestLow As Single
    Public nADV As Integer
    ''' <summary>
    ''' Serialized as a single byte, so ToBinary's CByte throws OverflowException for any value
    ''' outside 0 to 255.
    ''' </summary>
    Public nTestPeriod As EldeLin.enuTestPeriod
    ''' <summary>
    ''' ToBinary writes Nothing as String.Empty, so a record read back from a stream holds an empty
    ''' string here rather than Nothing.
    ''' </summary>
    Public sSource As String

    ''' <summary>
    ''' The order is fixed and is not the declaration order: fEntryValue and fExitValue are written
    ''' after the test period byte. Dates become OLE Automation doubles, so anything finer than a
    ''' millisecond is lost on a round trip.
    ''' </summary>
    Friend Sub ToBinary(ByVal oBin As BinaryWriter, ByVal oConditionMgr As CConditionManager)
        oBin.Write(dEntryDate.ToOADate())
        oBin.Write(dSigEntryDate.ToOADate())
        oBin.Write(dExitDate.ToOADate())
        oBin.Write(dSigExitDate.ToOADate())
        oBin.Write(dMargin)
        oBin.Write(bLong)
        ' The count written here comes from nNumOrderTradePlan, but the loop writes one plan per
        ' array element. FromBinary trusts the count, so the two must agree or every later field
        ' is read at the wrong offset. A Nothing array writes no plans at all.
        oBin.Write(nNumOrderTradePlan)
        If Not aoOrderTradePlan Is Nothing Then
            For nOrderTradePlan As Integer = 0 To aoOrderTradePlan.Length - 1
                aoOrderTradePlan(nOrderTradePlan).ToBinary(oBin, oConditionMgr)
            Next
        End If
        oBin.Write(fHighestHigh)
        oBin.Write(fLowestLow)
        oBin.Write(nADV)
        oBin.Write(CByte(nTestPeriod))
        oBin.Write(fEntryValue)
        oBin.Write(fExitValue)
        oBin.Write(If(sSource Is Nothing, String.Empty, sSource))
    End Sub
    ''' <summary>
    ''' Reads fields in exactly the order ToBinary writes them. Each plan is created fresh and then
    ''' filled by its own FromBinary, using the same condition manager.
    ''' </summary>
    Friend Sub FromBinary(ByVal oBin As BinaryReader, ByVal oConditionMgr As CConditionManager)
        dEntryDate = DateTime.FromOADate(oBin.ReadDouble())
        dSigEntryDate = DateTime.FromOADate(oBin.ReadDouble())
        dExitDate = DateTime.FromOADate(oBin.ReadDouble())
        dSigExitDate = DateTime.FromOADate(oBin.ReadDouble())
        dMargin = oBin.ReadDouble()
        bLong = oBin.ReadBoolean()
        nNumOrderTradePlan = oBin.ReadInt32()
        ' A stored count of 0 gives ReDim(-1), which is an empty array rather than Nothing. As a
        ' result EntryValue and ExitValue report 0 and BarsInTrade returns 0.
        ReDim aoOrderTradePlan(nNumOrderTradePlan - 1)
        For nOrderTradePlan As Integer = 0 To nNumOrderTradePlan - 1
            aoOrderTradePlan(nOrderTradePlan) = New COrderTradePlan()
            aoOrderTradePlan(nOrderTradePlan).FromBinary(oBin, oConditionMgr)
        Next
        fHighestHigh = oBin.ReadSingle()
        fLowestLow = oBin.ReadSingle()
        nADV = oBin.ReadInt32()
        ' The byte is cast back to the enum without a range check.
        nTestPeriod = CType(oBin.ReadByte(), EldeLin.enuTestPeriod)
        fEntryValue = oBin.ReadSingle()
        fExitValue = oBin.ReadSingle()
        sSource = oBin.ReadString()
    End Sub
    ''' <summary>
    ''' Scalars are copied directly. Trade plans are copied through their own Clone, so the copy
    ''' shares no plan objects with this record. When nNumOrderTradePlan is 0, the clone's array
    ''' stays Nothing even if this record holds an empty array.
    ''' </summary>
    Public Function Clone() As COrderRecord
        Dim sFunction As String = String.Empty

        Try
            Dim oOrderRecord As New COrderRecord()
            oOrderRecord.nTestPeriod = Me.nTestPeriod
            oOrderRecord.dEntryDate = Me.dEntryDate
            oOrderRecord.dSigEntryDate = Me.dSigEntryDate
            oOrderRecord.dExitDate = Me.dExitDate
            oOrderRecord.dSigExitDate = Me.dSigExitDate
            oOrderRecord.dMargin = Me.dMargin
            oOrderRecord.bLong = Me.bLong
            oOrderRecord.nNumOrderTradePlan = Me.nNumOrderTradePlan
            oOrderRecord.fEntryValue = Me.fEntryValue
            oOrderRecord.fExitValue = Me.fExitValue
            oOrderRecord.fHighestHigh = Me.fHighestHigh
            oOrderRecord.fLowestLow = Me.fLowestLow
            oOrderRecord.nADV = Me.nADV
            oOrderRecord.sSource = Me.sSource
            If oOrderRecord.nNumOrderTradePlan > 0 Then
                ReDim oOrderRecord.aoOrderTradePlan(oOrderRecord.nNumOrderTradePlan - 1)
                For nOrderTradePlan As Integer = 0 To oOrderRecord.nNumOrderTradePlan - 1
                    oOrderRecord.aoOrderTradePlan(nOrderTradePlan) = Me.aoOrderTradePlan(nOrderTradePlan).Clone()
                Next
            End If

            Return oOrderRecord
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return Nothing
    End Function

    Public ReadOnly Property IsLong() As Boolean
        Get
            Dim sFunction As String = String.Empty

            Try
                Return bLong
            Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
                LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
            End Try
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Returns 0 whenever there are no trade plans, even if fEntryValue holds a value. ExitValue
    ''' applies the same rule to fExitValue.
    ''' </summary>
    Friend ReadOnly Property EntryValue() As Single
        Get
            If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length <= 0 Then
                Return 0
            Else
                Return fEntryValue
            End If
        End Get
    End Property
    Friend ReadOnly Property ExitValue() As Single
        Get
            If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length <= 0 Then
                Return 0
            Else
                Return fExitValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' GrossProfit and NetProfit differ only in the fourth argument passed to CalculateProfit,
    ''' False here and True in NetProfit.
    ''' </summary>
    Public Function GrossProfit(ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dPriceFactor As Double) As Single
        Dim sFunction As String = String.Empty

        Try
            Return COrders.CalculateProfit(Me.aoOrderTradePlan, nSymbolType, dPriceFactor, False, True)
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return 0
    End Function
    Public Function NetProfit(ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dPriceFactor As Double) As Single
        Dim sFunction As String = String.Empty

        Try
            Return COrders.CalculateProfit(Me.aoOrderTradePlan, nSymbolType, dPriceFactor, True, True)
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' CalculateProfitPercent returns a fraction that is scaled to a percentage here; for example,
    ''' 0.025 becomes 2.5. The record's own dMargin is passed along with the caller's symbol
    ''' details.
    ''' </summary>
    Public Function PctGrossProfit(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dPriceFactor As Double) As Single
        Dim sFunction As String = String.Empty

        Try
            Return COrders.CalculateProfitPercent(Me.aoOrderTradePlan, sSymbol, sCountry, sExchange, nSymbolType, dPriceFactor, Me.dMargin, False) * 100
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return 0
    End Function
    Public Function PctNetProfit(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dPriceFactor As Double) As Single
        Dim sFunction As String = String.Empty

        Try
            Return COrders.CalculateProfitPercent(Me.aoOrderTradePlan, sSymbol, sCountry, sExchange, nSymbolType, dPriceFactor, Me.dMargin, True) * 100
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Requires at least one trade plan. aoOrderTradePlan(0) is read with no guard and there is no
    ''' Catch, so a missing or empty array throws straight to the caller. The returned value comes
    ''' from the unweighted helper with its last flag set to True, scaled by 100.
    ''' </summary>
    Friend Function PctNetProfitSimple(ByVal oOrderData As COrderData, ByVal nNumBarsPerYear As Integer) As Single
        Dim oOrderRecord As CProfitData = New CProfitData()
        Dim bLong As Boolean = IsLong()
        oOrderRecord.SymbolType = oOrderData.nSymbolType
        oOrderRecord.CurrencyIndicator = oOrderData.nCurrencyIndicator
        oOrderRecord.PriceFactor = oOrderData.dPriceFactor
        oOrderRecord.SetCalculatedFields(dMargin, aoOrderTradePlan(0).fExchangeRate)
        Return COrders.CalculateProfitPercentUnWeighted(Me.aoOrderTradePlan, oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange, oOrderData.nSymbolType, oOrderData.dPriceFactor, dMargin, True) * 100
    End Function

    ''' <summary>
    ''' Measures the longest span, in nTBO units, between the first plan of each leg and any later
    ''' plan of the same leg, and returns the largest span over all legs. For example, with plans
    ''' (leg 1, nTBO 0), (leg 2, nTBO 3), (leg 1, nTBO 10) and (leg 2, nTBO 7), leg 1 spans 10 and
    ''' leg 2 spans 4, so the result is 10.
    ''' </summary>
    Public Function BarsInTrade() As Integer
        Dim sFunction As String = String.Empty

        Try
            Dim nTBO As Integer

            If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then
                Return 0
            End If
            ' Maps each nLegID to the array index of the first plan seen for that leg. Later plans
            ' of the leg are measured against that index, so the array must be ordered by nTBO
            ' within each leg.
            Dim slLegs As New SortedList()
            For nOrderTradePlan As Integer = 0 To aoOrderTradePlan.Length - 1
                If slLegs.ContainsKey(aoOrderTradePlan(nOrderTradePlan).nLegID) Then
                    'Bars in Trade does not just go as far as the last exit.  Any open
                    ' leg will always extend BIT to the last bar of the trade.
                    If nTBO < aoOrderTradePlan(nOrderTradePlan).nTBO - aoOrderTradePlan(CInt(slLegs(aoOrderTradePlan(nOrderTradePlan).nLegID))).nTBO Then
                        nTBO = aoOrderTradePlan(nOrderTradePlan).nTBO - aoOrderTradePlan(CInt(slLegs(aoOrderTradePlan(nOrderTradePlan).nLegID))).nTBO
                    End If
                Else
                    slLegs.Add(aoOrderTradePlan(nOrderTradePlan).nLegID, nOrderTradePlan)
                End If
            Next
            ' A record whose legs have only one plan each, or whose spans are all 0, yields 0. It
            ' is raised to 1 so that APR's division always has a positive divisor.
            If nTBO = 0 Then
                nTBO = 1
            End If
            'So Bars in trade goes from Entry to Exit
            Return nTBO
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Annualizes the net percentage by dividing it by the bars held and multiplying by bars per
    ''' year. For example, 5% held 10 bars with 250 bars per year gives 5 / 10 * 250 = 125.
    ''' </summary>
    Public Function APR(ByVal nNumBarsPerYear As Integer, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dPriceFactor As Double) As Single
        Dim sFunction As String = String.Empty

        Try
            If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then
                Return 0
            End If
            Return Me.PctNetProfit(sSymbol, sCountry, sExchange, nSymbolType, dPriceFactor) / Me.BarsInTrade * nNumBarsPerYear
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Sums, over the bars between steps, the absolute running position as a fraction of
    ''' LargestInvestment. Consecutive plans sharing an nStep form one group. The group after the
    ''' final step change adds nothing, because no later plan supplies a bar count for it.
    ''' </summary>
    Public Function Exposure() As Single
        Dim sFunction As String = String.Empty

        Try
            If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then
                Return 0
            End If
            Dim fLargestInvestment As Single = LargestInvestment()
            Dim nTrueTBO As Integer
            Dim fCumExposurePct As Single
            'Exposure takes into consideration long positions taken on a position were >= 100%
            Dim fCumExposurePctOneWay As Single
            Dim fExposure As Single
            Dim nPrevStep As Integer = aoOrderTradePlan(0).nStep
            For nOrderTradePlan As Integer = 0 To aoOrderTradePlan.Length - 1
                If aoOrderTradePlan(nOrderTradePlan).nStep = nPrevStep Then
                    ' The running quantity is never reset between steps, so it tracks the
                    ' cumulative position. Offsetting plans bring it back toward 0.
                    fCumExposurePctOneWay += aoOrderTradePlan(nOrderTradePlan).fQuantity
                    fCumExposurePct = fCumExposurePctOneWay / fLargestInvestment
                Else
                    ' The bar count is the gap between the first plan of the new step and the last
                    ' plan of the previous step, with a minimum of 1. For example, buying 100 at
                    ' nTBO 0 and selling 100 at nTBO 5, with a largest investment of 100, adds 1 *
                    ' 5 = 5.
                    nTrueTBO = aoOrderTradePlan(nOrderTradePlan).nTBO - aoOrderTradePlan(nOrderTradePlan - 1).nTBO
                    If nTrueTBO = 0 Then nTrueTBO = 1

                    nPrevStep = aoOrderTradePlan(nOrderTradePlan).nStep
                    fExposure += Math.Abs(fCumExposurePct) * nTrueTBO
                    ' Moving the index back makes the Next revisit this same plan. Since nPrevStep
                    ' now matches, the plan's quantity is added in the first branch, so each plan
                    ' is counted exactly once.
                    nOrderTradePlan -= 1
                End If
            Next nOrderTradePlan
            Return fExposure
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Adds fCommissions across all trade plans. The result is 0 when there are none.
    ''' </summary>
    Public Function Commissions() As Single
        Dim sFunction As String = String.Empty

        Try
            If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then
                Return 0
            End If
            Dim fComm As Single
            For nOrderTradePlan As Integer = 0 To aoOrderTradePlan.Length - 1
                fComm += aoOrderTradePlan(nOrderTradePlan).fCommissions
            Next
            Return fComm
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Also serves as the denominator in Exposure. A result of 0 would make that division
    ''' non-finite.
    ''' </summary>
    Public Function LargestInvestment() As Single
        Dim sFunction As String = String.Empty

        Try
            Return COrders.LargestInvestment(aoOrderTradePlan, True)
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' WDD, Efficiency and UnrealizedGain each pass the whole record together with its stored
    ''' fHighestHigh and fLowestLow to the matching COrders helper.
    ''' </summary>
    Public Function WDD() As Single
        Dim sFunction As String = String.Empty

        Try
            Return COrders.WDD(Me, Me.fHighestHigh, Me.fLowestLow)
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return 0
    End Function
    Public Function Efficiency() As Single
        Dim sFunction As String = String.Empty

        Try
            Return COrders.Efficiency(Me, Me.fHighestHigh, Me.fLowestLow)
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return 0
    End Function
    Public Function UnrealizedGain() As Single
        Dim sFunction As String = String.Empty

        Try
            Return COrders.UnrealizedGain(Me, Me.fHighestHigh, Me.fLowestLow)
        Catch oEx As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sFunction)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFunction, False)
        End Try
        Return 0
    End Function
End Class
