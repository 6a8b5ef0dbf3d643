Public Class CSystemsLib
    Inherits EldeLin.CLibraryBase
    Public Overloads Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Error logging goes to the shared EldeLin routine with the given path and log file.
        EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' Fixed number reported as this library's ID.
            Return 254
        End Get
    End Property
    Public Overloads Overrides ReadOnly Property Name() As String
        Get
            Return "RS1"
        End Get
    End Property
End Class
