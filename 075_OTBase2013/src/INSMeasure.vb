''' <summary>
''' Contract for a named measure: a Short-indexed default Single parameter, positive and negative
''' thresholds, and Transform, which takes an INSDP, an INSIndicatorLib and nEndRec and answers
''' through ByRef fValue and fMaxValue.
''' </summary>
<System.Runtime.InteropServices.Guid("46D3B38B-BD7D-46AD-9CB8-4CA2F30154CB")> Public Interface INSMeasure
    ReadOnly Property Name() As String
    ReadOnly Property DisplayName() As String
    Default Property Parameter(ByVal nParameter As Short) As Single
    ReadOnly Property PositiveThreshold() As Single
    ReadOnly Property NegativeThreshold() As Single
    Function Transform(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal nEndRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTradeDate As Date, ByRef fValue As Single, ByRef fMaxValue As Single) As Boolean
    Sub Dispose()
End Interface
