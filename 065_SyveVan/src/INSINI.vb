' Declares a settings store that Initialize binds to a DAO Database and an INI path. It offers
' typed Save and Load pairs addressed by section and item, each Load taking a default, plus
' deletion of sections or items. Separate helpers read and write INI files at a path passed per
' call, and one copies table data into a DAO database.
Option Explicit On
Option Strict On

Imports System
Imports System.Runtime.InteropServices
Imports dao

<Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!"), _
        Guid("ECBB2873-085A-493F-BF29-20410F9932BF")> Public Interface INSINI
    'make sure you dispose when you are done with this object!

    'sPath is the path to INI file you want to use as main storage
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
    ''' <summary>
    ''' SaveLong and LoadLong take Integer values, which are 32-bit.
    ''' </summary>
    Sub SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer)
    Function LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Integer) As Integer
    Sub SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
    Function LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single
    Sub SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object)
    ''' <summary>
    ''' LoadBlob takes an object argument as well as returning one.
    ''' </summary>
    Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object

    'IO INI Related
    Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
    ''' <summary>
    ''' These helpers take their own sPath on every call instead of using the path given to
    ''' Initialize.
    ''' </summary>
    Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
    Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
    Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)
    ''' <summary>
    ''' Takes the destination as a DAO Database together with a table name, a source name and a
    ''' section, and returns a Boolean.
    ''' </summary>
    Function CopyTableDataFromExternalDB(ByVal dbDest As dao.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean
    'IO INI Related

End Interface
