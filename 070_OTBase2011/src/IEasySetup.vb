' Names a setup holding an ordered list of columns, with a Try-style lookup of one column by its
' ordinal.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("0B5C9464-8038-4C0C-A328-B920E64CF8E6")> Public Interface IEasySetup
    ReadOnly Property Name As String

    ReadOnly Property Columns() As IList(Of IEasySetupColumn)

    Function TryGetColumn(nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean

End Interface
