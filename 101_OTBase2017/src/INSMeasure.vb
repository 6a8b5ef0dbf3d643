' Defines a COM-visible measure that exposes its names, indexed Single parameters and thresholds,
' and computes a value, optionally with a maximum, through Transform using an INSDP and an
' INSIndicatorLib.
Imports System.Runtime.InteropServices

''' <summary>
''' A measure
''' </summary>
<Guid("FB1CA23F-1057-4A7C-AD78-89A8AD188999")>
Public Interface INSMeasure
    ReadOnly Property Name() As String
    ReadOnly Property DisplayName() As String

    Default Property Parameter(ByVal nParameter As Short) As Single
    ReadOnly Property PositiveThreshold() As Single
    ReadOnly Property NegativeThreshold() As Single

    Function Transform(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal nEndRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTradeDate As Date, ByRef fValue As Single, ByRef fMaxValue As Single) As Boolean

    Sub Dispose()
End Interface
