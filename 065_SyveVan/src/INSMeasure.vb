' Declares a named measure with indexed Single parameters and two thresholds. Its Transform reads
' from an INSDP and an INSIndicatorLib up to nEndRec and reports fValue and fMaxValue through
' ByRef arguments, with a flag named for calculating the maximum.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

<Guid("60C5241B-E1E2-481C-A6AE-A344EF2BA7AA")>
Public Interface INSMeasure

    ReadOnly Property Name() As String
    ReadOnly Property DisplayName() As String
    Default Property Parameter(ByVal nParameter As Short) As Single
    ReadOnly Property PositiveThreshold() As Single
    ReadOnly Property NegativeThreshold() As Single
    Function Transform(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal nEndRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTradeDate As Date, ByRef fValue As Single, ByRef fMaxValue As Single) As Boolean
    Sub Dispose()

End Interface
