' Typed settings store in which values are saved under a section and item, and each Load takes a
' caller-supplied default of the same type. Initialize receives a DAO database and a path.
' Separate helpers read and write INI values at an explicit path and copy a table from an external
' database.
Imports System.Runtime.InteropServices
Imports System.Diagnostics.CodeAnalysis

''' <summary>
''' Obsolete makes every use in .NET code raise a compiler warning that points to CINI, and the
''' CA1040 entry suppresses that code analysis rule for this interface.
''' </summary>
<Guid("49AE1FAA-55FB-4A8F-84B5-CD6BA9C5464E"), SuppressMessage("Microsoft.Design", "CA1040"), Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!")> _
Public Interface INSINI

    Sub Initialize(ByVal oDB As DAO.Database, ByVal sPath As String)
    Sub DeleteSection(ByVal sSection As String)
    Sub DeleteItem(ByVal sSection As String, ByVal sItem As String)
    ''' <summary>
    ''' This is a plain member because the interface does not inherit IDisposable, so Using blocks
    ''' cannot dispose it.
    ''' </summary>
    Overloads Sub Dispose()

    'Date
    Sub SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date)
    Function LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As Date) As Date

    'String
    Sub SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
    Function LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String

    'Boolean
    Sub SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
    Function LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean

    'Integer
    Sub SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer)
    ''' <summary>
    ''' Despite the Long naming, the values are 32-bit Integer.
    ''' </summary>
    Function LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Integer) As Integer

    'Single
    Sub SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
    Function LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single

    'Blob
    Sub SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object)
    ''' <summary>
    ''' Takes a blob object as an argument as well as returning one.
    ''' </summary>
    Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object

    Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
    Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
    Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
    Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)
    Function CopyTableDataFromExternalDB(ByVal dbDest As DAO.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean
End Interface
