' Settings store addressed by section and item. It is initialized with a DAO database and a path,
' and has paired Save/Load methods for dates, strings, Booleans, Longs, Singles and blobs. Each
' Load takes a default value of its own type. Separate VB6-style methods read and write a named
' file path directly. The Obsolete attribute flags every .NET reference with a pointer to CINI,
' and Option Strict On forbids implicit narrowing conversions here.
Option Strict On

Imports System.Runtime.InteropServices

''--------------------------------------------------------------------------------------------------
'' INI CLASS
''--------------------------------------------------------------------------------------------------
<Guid("183F2428-E5F1-4F0D-9F80-79485BF88A77")> _
<Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!")> _
Public Interface INSINI

#Region "Operations Methods"

  ''' <summary>
  ''' Takes both the database and a path, so one object carries both the database and the file
  ''' location used by the other methods.
  ''' </summary>
  Sub Initialize(ByVal oDB As DAO.Database, ByVal sPath As String)
  Sub DeleteSection(ByVal sSection As String)
  Sub DeleteItem(ByVal sSection As String, ByVal sItem As String)
  Sub Dispose()

#End Region

#Region "Save Methods"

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
  ''' Unlike the other Load methods, the extra argument is an Object, not a typed default.
  ''' </summary>
  Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object

#End Region

#Region "VB6 based read/write methods"

  ''' <summary>
  ''' These methods take the file path on every call instead of relying on what Initialize was
  ''' given.
  ''' </summary>
  Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
  Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String

  Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
  Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)

#End Region

  ''' <summary>
  ''' Copies table data into dbDest, naming the table, a source and a section. The Boolean result
  ''' reports the outcome.
  ''' </summary>
  Function CopyTableDataFromExternalDB(ByVal dbDest As DAO.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean

End Interface
