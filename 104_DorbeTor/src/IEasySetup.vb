' A named setup holds a list of columns. TryGetColumn looks one up by ordinal and returns it
' through a ByRef argument, with a Boolean for the outcome.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("2310EB41-214F-4D19-B5D8-D83ABC86FBED")>
Public Interface IEasySetup
    ReadOnly Property Name() As String

    ReadOnly Property Columns() As IList(Of IEasySetupColumn)

    Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean

End Interface
