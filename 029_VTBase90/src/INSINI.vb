' Defines a settings store initialized with a DAO database and a path, saving and loading typed
' values by section and item, and deleting items or whole sections. Each typed Load function takes
' a default of the type it returns. Separate calls read and write strings and Booleans in an INI
' file named by sPath, and CopyTableDataFromExternalDB takes a destination database, table, source
' name and section. The Obsolete attribute makes the compiler warn at each use and points callers
' to CINI.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!"), _
Guid("5FB99F3D-DEE9-47C5-8A1B-29C150C75B34")> _
Public Interface INSINI
	Sub Initialize(ByVal oDB As dao.Database, ByVal sPath As String)
	Sub DeleteSection(ByVal sSection As String)
	Sub DeleteItem(ByVal sSection As String, ByVal sItem As String)
	''' <summary>
	''' Dispose is declared directly because the interface does not inherit IDisposable.
	''' </summary>
	Sub Dispose()
	Sub SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date)
	Function LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As Date) As Date
	Sub SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
	Function LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String
	Sub SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
	Function LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean
	Sub SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer)
	Function LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Integer) As Integer
	Sub SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
	Function LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single
	Sub SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object)
	''' <summary>
	''' Unlike the other Load functions, LoadBlob takes an object argument rather than a typed
	''' default.
	''' </summary>
	Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object
	Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
	Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
	Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
	Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)
	Function CopyTableDataFromExternalDB(ByVal dbDest As dao.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean
End Interface
