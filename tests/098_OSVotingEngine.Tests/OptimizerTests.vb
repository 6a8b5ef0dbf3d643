Imports System.Reflection

''' <summary>
''' The engine's optimiser (COptimizator, which the blocks call) scanning one parameter over a small range and keeping the
''' value whose trades score best, here by average profit per trade.
''' </summary>
Public Class OptimizerTests

    ''' <summary>
    ''' A trial of the scan: one long entered on the bar the parameter names.
    ''' </summary>
    Private Shared Function LongOnBar(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer,
                                      ByVal oListArgs As SortedList, ByVal nParamIndex As Integer, ByVal fTestParam As Single) As Boolean
        anSig(CInt(fTestParam)) = enuSignals.enuSignalsLong
        Return True
    End Function

    <Fact>
    Public Sub RangeScanByAveragePerTradeKeepsTheLeastLosingEntry()
        Dim oDP As Host.CBarsDP = HostEngine.Bars()
        oDP.ProfitData = New OSUtility.CProfitData() With {.PriceFactor = 1}
        Dim oOptimizator As Type = GetType(CVotingEngineLib).Assembly.GetType("OSVotingEngine.COptimizator")
        Dim oTrial As [Delegate] = [Delegate].CreateDelegate(oOptimizator.GetNestedType("OptimizeDelegateParamSingle"), GetType(OptimizerTests).GetMethod("LongOnBar", BindingFlags.NonPublic Or BindingFlags.Static))
        Dim anSig(oDP.NumRec - 1) As Integer
        ' Start, end, step of the range, parameter index, best value (ByRef).
        Dim aoArgs() As Object = {VotingTests.CreateBlock("CBlockStops"), oDP, Nothing, anSig, Nothing, Nothing, oDP.NumRec, True, 0, oDP.NumRec,
                                  enuCalculationType.enuCalculationTypeAvgPerTrade, 3.0!, 4.0!, 1.0!, 0, -1.0!, oTrial, New SortedList}

        Dim bFound As Boolean = CBool(oOptimizator.GetMethod("OptimizeRangeParam").Invoke(Nothing, aoArgs))

        ' Both entries lose until the last bar closes the trade at 11: bought at 13 on bar 3 (-2), at 12 on bar 4 (-1).
        ' Every trade losing, the scan still picks the smaller loss.
        Assert.True(bFound)
        Assert.Equal(4.0!, CSng(aoArgs(15)))
    End Sub

End Class
