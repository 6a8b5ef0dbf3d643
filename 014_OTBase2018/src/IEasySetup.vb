' One named setup holding an ordered list of columns, each retrievable by ordinal through
' TryGetColumn.
Imports System.Runtime.InteropServices

<Guid("D930999E-B7EB-4727-92BA-70B660A1ECA7")> _
Public Interface IEasySetup

    ReadOnly Property Name() As String
    ReadOnly Property Columns() As System.Collections.Generic.IList(Of IEasySetupColumn)
    Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean

End Interface
