' A named setup made of ordered columns; TryGetColumn finds a column by ordinal and reports
' whether it succeeded.
Imports System.Runtime.InteropServices

<GuidAttribute("CC508E9B-6CC2-45D8-90CC-4BF6F276D1E0")> _
Public Interface IEasySetup

    ReadOnly Property Name() As String
    ReadOnly Property Columns() As System.Collections.Generic.IList(Of IEasySetupColumn)

    Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean

End Interface
