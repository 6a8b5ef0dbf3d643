' Declares a COM interface for a component that is opened on a database file, refreshed, closed
' and queried for its state.
Imports System.Runtime.InteropServices

<GuidAttribute("98AF3FD4-9527-4833-9B8C-E79612CC39D4")> _
Public Interface IOTCot

	''' <summary>
	''' Returns a success flag, but its note says failures may also be raised as errors.
	''' </summary>
	Function Initialize(ByVal sdbFileName As String) As Boolean 'throws error names.

	Sub Update() ' throws error.


	Sub Terminate()

	ReadOnly Property Initialized() As Boolean
	ReadOnly Property DBFileName() As String
	'-------------------------------------------------
	'   Database Access
	'-------------------------------------------------
	ReadOnly Property CurrentDBStamp() As String

End Interface
