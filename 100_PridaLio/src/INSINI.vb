' Settings store organised by section and item. Initialize takes a DAO database and a path, after
' which typed values are saved and loaded, each load taking a default. It also reads and writes
' strings and booleans in INI files by explicit path, and copies a table from an external
' database. Dispose is a plain method here, not IDisposable.
Imports System.Runtime.InteropServices

''' <summary>
''' Obsolete makes the compiler warn on every use from .NET code, and its message points callers to
''' CINI.
''' </summary>
<Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!")> _
<GuidAttribute("469D5E13-3643-4F41-990E-C32288299FE5")> _
Public Interface INSINI

#Region "Methods"
    ''' <summary>
    ''' The section and item members take no database or path themselves, so they depend on what
    ''' Initialize receives.
    ''' </summary>
    Sub Initialize(ByVal oDB As dao.Database, ByVal sPath As String)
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
    ''' Unlike the other loads, which take a typed default, LoadBlob takes and returns Object.
    ''' </summary>
    Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object

    ''' <summary>
    ''' These four take a file path on every call and do not receive the Initialize database.
    ''' </summary>
    Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
    Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
    Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
    Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)

    ''' <summary>
    ''' Takes its own destination database dbDest rather than relying only on Initialize.
    ''' </summary>
    Function CopyTableDataFromExternalDB(ByVal dbDest As dao.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean

#End Region

End Interface
