' Identifies this library to the host by a fixed ID and name, and routes error-log setup to
' modOTError.
Imports EldeLin
Imports EldeLin.CLibraryBase
Imports EldeLin.modOTError

Public Class CSystemsLib
    Inherits CLibraryBase

    'Interface Implementation

    Public Overrides Sub InitError(sPath As String, sLogFile As String)
        ' Forwards the path and log file name unchanged.
        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 237
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Option Module"
        End Get
    End Property

End Class
