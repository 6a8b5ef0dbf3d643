Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports dao
''' <summary>
''' Obsolete with False only raises a compiler warning, so existing callers still build; new code
''' should use CINI, as the message says.
''' </summary>
<Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!", False)> _
<Guid("F5CA10D0-93F2-4709-ADEE-9B9736B24400")> Public Interface INSINI
	' Initialize the INI object from within OTBase. Each application declares its own
	'   INI file even though it shares the same database.
	Sub Initialize(ByVal oDB As Database, ByVal sPath As String)
	
	' This method eliminates everyting once called - designed to make a load default routine.
	Sub DeleteSection(ByVal sSection As String)
	
	' This method eliminates a item.
	Sub DeleteItem(ByVal sSection As String, ByVal sItem As String)
	
	' This method ridds an INI from the database
	Sub Dispose()
	
	' Routines to save to database
	Sub SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date)
	Sub SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
	Sub SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
	Sub SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer)
	Sub SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
	Sub SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object)
	
	' Routines to load from database
	Function LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As Date) As Date
	Function LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String
	Function LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean
	Function LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Integer) As Integer
	Function LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single
	Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object
	
	''' API is being used to make sure other applications use the same 
	'''   proc of reading or writing ini info. The following is to replace the
	'''   above "INSINIGen.vb" for generic procs
	Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
	''' <summary>
	''' These INI-file helpers take an explicit file path rather than using the database given to
	''' Initialize.
	''' </summary>
	Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
	Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
	Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)
	
	''' <summary>
	''' dbDest is a DAO Database, the same library type that Initialize takes.
	''' </summary>
	Function CopyTableDataFromExternalDB(ByVal dbDest As Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean
End Interface
