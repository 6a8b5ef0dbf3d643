' Read-only view of a named setup: its column list, plus TryGetColumn, which returns one column by
' ordinal through ByRef.
Imports System.Runtime.InteropServices

<GuidAttribute("7A69C029-D028-4C18-9D7B-B3A5750622F7")> _
Public Interface IEasySetup
#Region "Properties"
    ReadOnly Property Name() As String
    ReadOnly Property Columns() As IList(Of IEasySetupColumn)
    Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean
#End Region

End Interface
