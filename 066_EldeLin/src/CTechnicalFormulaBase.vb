''' <summary>
''' A technical formula (a scan rule) that says whether the bars from nStartRec to nEndRec meet
''' it. bVBAErrors tells the caller that a script formula failed to run.
''' </summary>
Public MustInherit Class CTechnicalFormulaBase

    Public MustOverride Function Evaluate(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oIndicators As CIndicatorLibBase, ByRef bVBAErrors As Boolean) As Boolean

End Class
