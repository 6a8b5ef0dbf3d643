' Declares a settings-store contract exposed to COM and marked Obsolete. Initialize takes a DAO
' Database and a path. Typed Save and Load pairs then address values by section and item, and each
' Load takes a default of the same type it returns. Separate members take their own path on every
' call, and one copies a table from an external database into a given destination database.
Imports System.Runtime.InteropServices
Imports dao

''' <summary>
''' Obsolete: Please use CINI directly, therefore the class is modified to a delegate to CINI.
''' </summary>
''' <remarks></remarks>
<Guid("A6AFA93F-9437-40AB-BEFA-E0DCD499860C"), _
Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!")> _
Public Interface INSINI
    ' Obsolete Class INSINI, equals to CINI.

    ' INI functions (DB Support)
    Sub Initialize(ByVal oDB As Database, ByVal sPath As String)
    ''' <summary>
    ''' Deletion works at two levels: a whole section, or a single item within one.
    ''' </summary>
    Sub DeleteSection(ByVal sSection As String)
    Sub DeleteItem(ByVal sSection As String, ByVal sItem As String)
    ''' <summary>
    ''' Dispose is declared here directly and the interface does not inherit IDisposable, so a Using
    ''' block cannot be written against INSINI.
    ''' </summary>
    Sub Dispose()

    ' ----- Dates --------------------------------
    Sub SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date)
    ''' <summary>
    ''' Each Load below mirrors the Save above it, and the default argument has the same type as the
    ''' result.
    ''' </summary>
    Function LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As Date) As Date

    ' ---- Strings ------------------------------
    Sub SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
    Function LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String

    ' ---- Boolean ------------------------------
    Sub SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
    Function LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean

    ' ---- Long ---------------------------------
    Sub SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer)
    ''' <summary>
    ''' Named Long but typed Integer, because a VB6 Long is 32-bit, the same width as a .NET
    ''' Integer.
    ''' </summary>
    Function LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Integer) As Integer

    ' ---- Single -------------------------------
    Sub SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
    Function LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single

    ' --- BLOB (Binary data) --------------------------------
    Sub SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object)
    ''' <summary>
    ''' Unlike the other loaders, this takes an Object argument rather than a typed default and
    ''' returns Object.
    ''' </summary>
    Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object

    ' Standard API INI according to path
    Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
    ''' <summary>
    ''' These path-based members take sPath on every call rather than using the path given to
    ''' Initialize.
    ''' </summary>
    Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, _
                                  ByVal sDefault As String) As String
    ''' <summary>
    ''' Boolean counterparts of the path-based string pair, taking the same path, section and item
    ''' arguments.
    ''' </summary>
    Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, _
                                      ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
    ''' <summary>
    ''' Takes the new value last, matching SaveStringToIniVB6's argument order.
    ''' </summary>
    Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, _
                               ByVal sItem As String, ByVal bNewValue As Boolean)

    ' Copy a table from external DB to the current database
    Function CopyTableDataFromExternalDB(ByVal dbDest As Database, _
                                         ByVal sTable As String, _
                                         ByVal sSourceName As String, _
                                         ByVal sSection As String) As Boolean

End Interface
