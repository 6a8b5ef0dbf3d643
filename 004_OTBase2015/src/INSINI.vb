' Declares settings storage over a DAO Database passed to Initialize with a path. It offers Save
' and Load pairs for Date, String, Boolean, Integer, Single and Object blob values keyed by
' section and item, and deletes single items or whole sections. Separate methods read and write a
' given INI path directly, and CopyTableDataFromExternalDB copies a table into another DAO
' Database.
#Region " Interfaces "
''' <summary>
''' The Obsolete attribute makes each use compile with a warning that points to CINI.
''' </summary>
<System.Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!")> <System.Runtime.InteropServices.Guid("19B1C6E4-C7D0-48EB-858F-D37AB121A9F7")> Public Interface INSINI

    Sub Initialize(ByVal oDB As dao.Database, ByVal sPath As String)
    Sub DeleteSection(ByVal sSection As String)
    Sub DeleteItem(ByVal sSection As String, ByVal sItem As String)
    Sub Dispose()
    Sub SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date)
    ''' <summary>
    ''' Each Load method takes a default value of its result type.
    ''' </summary>
    Function LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As Date) As Date
    Sub SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
    Function LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String
    Sub SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
    Function LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean
    ''' <summary>
    ''' SaveLong and LoadLong carry a .NET Integer, which is 32 bits.
    ''' </summary>
    Sub SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer)
    Function LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Integer) As Integer
    Sub SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
    Function LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single
    Sub SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object)
    Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object
    Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
    Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
    Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
    Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)
    Function CopyTableDataFromExternalDB(ByVal dbDest As dao.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean

End Interface
#End Region
