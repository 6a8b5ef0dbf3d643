''' <summary>
''' The pivot-cycle target the stops and indicators of this library share: the data's
''' DynamicTarget calculation (054_OSIndi CCalc_DynamicTarget), asked for with the caller's
''' settings. afTarget gets the target level of each bar and afEights the eighth of the distance
''' to it (the step of the Dynamic Eights bands). Target Percent is in percent (75 = 75 %).
''' </summary>
Module modPivotTarget

    Public Function CalculatePivotTarget(ByVal fSense As Single, ByVal nATRPeriods As Integer, ByVal nCycles As Integer, ByVal bAllCycles As Boolean,
                                         ByVal fTargetPercent As Single, ByVal oDP As CNSDPBase, ByVal bShort As Boolean,
                                         ByRef afTarget() As Single, ByRef afEights() As Single) As Boolean
        Dim oCalc As CCalculationsBase

        ' The parameters in the calculation's order: ATR Periods, Pivot Count, Pivot
        ' Sensitivity, All Cycles, Short Target, Target Percentage.
        oCalc = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.enuDPCalculationDynamicTarget, enuTerm.enuTermNone,
                                                       New Single() {nATRPeriods, nCycles, fSense, CSng(bAllCycles), CSng(bShort), fTargetPercent})
        ' Too few bars for the calculation leave it without records.
        If oCalc Is Nothing OrElse oCalc.ArrayNumRec(0) <> oDP.NumRec Then Return False

        afTarget = oCalc.ArraySingleData(0)
        afEights = oCalc.ArraySingleData(1)
        Return True
    End Function

End Module
