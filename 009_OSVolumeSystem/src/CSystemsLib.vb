''' <summary>
''' Library entry point for the host: the ID and display name of the volume systems.
''' </summary>
Public Class CSystemsLib
    Inherits EldeLin.CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        Call EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID As Integer
        Get
            Return VOLUMELIBRARY
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return PROJECT_NAME
        End Get
    End Property

End Class
