' Settings store addressed by section and item, with Initialize receiving a DAO database and a
' path. Typed Save and Load pairs cover dates, strings, booleans, integers, singles and blobs.
' Separate methods read and write an INI file named by a path on each call.
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports dao

'  With the introduction of OTSerializer / OTStorage libraries, the INI file
'  is read and written from OTStorage. Hence, this INSINI implementation is 
'  OBSOLETE. It is being left in the interface layer for backward compatibilty
'  reasons until all usages have been rationalized.


' OneTick Initialization file handler (INI)
<GuidAttribute("F0BF08A2-4466-46B7-A65A-4AAF389EE8BB"), Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!")> _
Public Interface INSINI
    Sub Initialize(ByVal oDB As dao.Database, ByVal sPath As String)
    Sub DeleteSection(ByVal sSection As String)
    Sub DeleteItem(ByVal sSection As String, ByVal sItem As String)
    Sub Dispose()
    ''' <summary>
    ''' Each Load function takes a default of the same type as its result.
    ''' </summary>
    Sub SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date)
    Function LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As Date) As Date
    Sub SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
    Function LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String
    Sub SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
    Function LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean
    ''' <summary>
    ''' Long maps to Integer here because a VB6 Long and a .NET Integer are both 32-bit.
    ''' </summary>
    Sub SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer)
    Function LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Integer) As Integer
    Sub SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
    Function LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single
    Sub SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object)
    ''' <summary>
    ''' LoadBlob is passed a blob object and also returns one.
    ''' </summary>
    Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object
    ''' <summary>
    ''' These four methods take the file path on every call, unlike the Save and Load pairs above.
    ''' </summary>
    Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
    Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
    ''' <summary>
    ''' The boolean is read and written through a string stored in the INI file.
    ''' </summary>
    Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
    Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)
    ''' <summary>
    ''' Takes its own destination database, separate from the one given to Initialize.
    ''' </summary>
    Function CopyTableDataFromExternalDB(ByVal dbDest As dao.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean
End Interface
