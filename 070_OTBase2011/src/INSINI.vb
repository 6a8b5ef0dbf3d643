' Declares typed settings storage addressed by section and item. Initialize receives a DAO
' Database and a path prefix; apart from that, only CopyTableDataFromExternalDB is passed a
' Database. Paired Save and Load members store and read dates, strings, booleans, integers,
' singles and blobs, while the VB6 and Ini members take a file path on every call instead. The
' Obsolete attribute makes any use raise a compiler warning that carries its message.
Option Strict On
Option Explicit On

Imports dao
Imports System.Runtime.InteropServices

<Guid("21B27049-0F3D-4D04-9378-0069AE646F7C")> _
<Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!")> Public Interface INSINI

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Initializes the INI file
    ''' </summary>
    ''' <param name="oDB">Database handle</param>
    ''' <param name="sPath">Key/File name (used as prefix)</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Sub Initialize(ByVal oDB As Database, ByVal sPath As String)

    Sub DeleteSection(ByVal sSection As String)

    Sub DeleteItem(ByVal sSection As String, ByVal sItem As String)

    ''' <summary>
    ''' Dispose is declared directly rather than through IDisposable, so a Using block cannot manage
    ''' it.
    ''' </summary>
    Sub Dispose()

    ' New functions -> Getting rid of the passing by string

    Sub SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date)
    ''' <summary>
    ''' Each Load member takes a default argument of the same type as its result.
    ''' </summary>
    Function LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As Date) As Date

    Sub SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
    Function LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String


    Sub SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
    Function LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean

    ''' <summary>
    ''' This pair stores and returns a 32-bit Integer.
    ''' </summary>
    Sub SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer)
    Function LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Integer) As Integer

    Sub SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
    Function LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single

    Sub SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object)
    ''' <summary>
    ''' LoadBlob takes an Object argument besides section and item and returns Object, so under
    ''' Option Strict callers must cast the result explicitly.
    ''' </summary>
    Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object

    Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
    Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String

    Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
    Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)

    Function CopyTableDataFromExternalDB(ByVal dbDest As Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean
End Interface
