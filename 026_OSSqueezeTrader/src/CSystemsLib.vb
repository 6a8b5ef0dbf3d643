' Reports a fixed library ID and name through CLibraryBase overrides, and passes error-log setup
' on to modOTError.
Imports EldeLin

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        Call modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 270
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "SqueezeTrader"
        End Get
    End Property

End Class
