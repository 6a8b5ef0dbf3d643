Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("406F4AB4-56E0-4F41-829E-F79259A77C6E")> Public Interface IEasySetup
	
	''' Unique name of the setup with which it is accessed from INSDataServer object and EasySetupData property of CINSDP class.
	ReadOnly Property Name() As String
	
	''' All columns from nOrdinal of 1. 
	ReadOnly Property Columns() As System.Collections.Generic.IList(Of IEasySetupColumn)
	''' <summary>
	''' nOrdinal is the column's Ordinal value, which starts at 1. It is not a zero-based position
	''' in the Columns list.
	''' </summary>
	Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean
End Interface
