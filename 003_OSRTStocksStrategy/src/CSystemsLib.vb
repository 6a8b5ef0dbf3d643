''' <summary>
''' Exposes this library's ID and display name through overrides of EldeLin.CLibraryBase. It keeps no
''' state of its own beyond the shared constant.
''' </summary>
Public Class CSystemsLib
'##############################################################################################################################################################
Inherits EldeLin.CLibraryBase
    ''' <summary>
    ''' LibraryID returns this value, so changing it changes the identity the library reports.
    ''' </summary>
    Public Const gnLibraryID As Integer = 222
'##############################################################################################################################################################
Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
'**************************************************************************************************************************************************************
'Purpose: Initializes the error class for logging errors
'Inputs:  sPath - Path for the library DLL
'         sLogFile - Log file name
'Outputs: None
'**************************************************************************************************************************************************************
    Call EldeLin.modOTError.InitError(sPath, sLogFile)
End Sub
'##############################################################################################################################################################
Public Overrides ReadOnly Property LibraryID() As Integer
'**************************************************************************************************************************************************************
'Purpose: Returns the library ID
'Inputs:  None
'Outputs: Library ID
'**************************************************************************************************************************************************************
    Get
        ' Returns the shared constant rather than a second literal, so the property and the
        ' constant cannot drift apart.
        LibraryID = gnLibraryID
    End Get
End Property
'##############################################################################################################################################################
Public Overrides ReadOnly Property Name() As String
'**************************************************************************************************************************************************************
'Purpose: Returns the library's name
'Inputs:  None
'Outputs: Library name
'**************************************************************************************************************************************************************
    Get
        ' Fixed display name; the same string is returned on every call.
        Name = "RT Stocks Strategy Suite"
    End Get
End Property
'##############################################################################################################################################################
End Class
