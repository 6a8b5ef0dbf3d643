' Settings storage contract over a DAO Database: typed save and load by section and item,
' deletion, text-file helpers that take a file path, and a table copy from an external database.
' Each Load method takes a default value of its return type. The Obsolete attribute makes every
' use of the interface report the attached message.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports dao

<Guid("EDD0E51E-2A35-4DE9-B0AC-67CF614C1282")> _
<Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!")> _
Public Interface INSINI

	''' <summary>
	''' Initialize takes both the database and a path, and comes before the section and item calls.
	''' </summary>
	Sub Initialize(ByVal oDB As Database, ByVal sPath As String)
	
	Sub DeleteSection(ByVal sSection As String)
    Sub DeleteItem(ByVal sSection As String, ByVal sItem As String)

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
	''' Unlike the other loads, the second argument is an Object blob rather than a typed default.
	''' </summary>
	Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object
	
    ''' <summary>
    ''' These helpers take their own file path on each call, so they do not use the database given
    ''' to Initialize.
    ''' </summary>
    Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
    Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
    Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
    Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)

    'NEW methods for copying from another database
    'to be called once the DB has been created

    Function CopyTableDataFromExternalDB(ByVal dbDest As Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean


End Interface
