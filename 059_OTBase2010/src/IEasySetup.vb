' A named setup made of columns; TryGetColumn takes an ordinal and reports through its Boolean
' whether it filled oColumn.
Option Explicit On
Option Strict On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

''' <summary>
''' Summary description for IEasySetup.
''' </summary>
<Guid("EEC6E8D7-8CC1-4cc6-8F38-82EC1453E1A7")> _
Public Interface IEasySetup
  Readonly Property Name() As String
  Readonly Property Columns() as IList(Of IEasySetupColumn)
  Function TryGetColumn(nOrdinal as Integer, ByRef oColumn as IEasySetupColumn) as Boolean 
End Interface 'IEasySetup
