' Registers the project as a library with the fixed ID 242 and the short project name, and passes
' error-log setup to modOTError.
Imports EldeLin

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Overrides ReadOnly Property LibraryID As Integer
        Get
            Return 242
        End Get
    End Property

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return PROJECT_NAME_SHORT
        End Get
    End Property

End Class
