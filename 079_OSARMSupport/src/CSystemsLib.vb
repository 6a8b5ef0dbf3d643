''' <summary>
''' Entry class the host reads for this library's identity and menu grouping; every member returns a
''' constant or forwards to EldeLin.
''' </summary>
Public Class CSystemsLib
    Inherits EldeLin.CLibraryBase

    Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub

    Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 214
        End Get
    End Property

    Overrides ReadOnly Property Name() As String
        Get
            Return "ARM Support Systems and Indicators"
        End Get
    End Property

    Overrides ReadOnly Property MenuCategory() As String
        Get
            Return "ARM"
        End Get
    End Property

End Class
