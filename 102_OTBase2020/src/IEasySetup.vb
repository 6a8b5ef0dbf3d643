' Exposes a named easy setup as a list of columns. TryGetColumn looks up a column by ordinal and
' reports through its Boolean whether one was found.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Collections.Generic


<Guid("455E795A-9FCF-4CC8-A34E-D558B354BFF8")>
Public Interface IEasySetup


#Region "Properties"

    ReadOnly Property Name() As String

    ReadOnly Property Columns() As IList(Of IEasySetupColumn)

#End Region

#Region "Methods"

    Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean

#End Region


End Interface
