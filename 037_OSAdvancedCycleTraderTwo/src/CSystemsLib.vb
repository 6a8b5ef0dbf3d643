Imports EldeLin

''' <summary>
''' Library entry object that supplies the ID, display name and menu category.
''' </summary>
Public Class CSystemsLib : Inherits EldeLin.CLibraryBase
    ''' <summary>
    ''' Returned by LibraryID; the same value identifies this library on every load.
    ''' </summary>
    Public Const gnLibraryID As Integer = 253

    '* Description: Initialization of Error Handling in library
    Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Passes the path and log file straight to the shared error module.
        EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub

    '* Description: Unique ID for this library
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return gnLibraryID
        End Get
    End Property

    ' //////////////////////////////////////////////////////////////////////////////////            
    '* Description: Name presented in t-Report to identify the library
    Overrides ReadOnly Property Name() As String
        Get
            Return "Advanced Cycle Trader 2"
        End Get
    End Property

    '* Description: Name of category for systems and indicators in t-Report format menu
    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return "Advanced Cycle Trader"
        End Get
    End Property
    ' //////////////////////////////////////////////////////////////////////////////////  

End Class
