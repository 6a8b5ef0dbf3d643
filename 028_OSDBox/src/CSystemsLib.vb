' Class: CSystemsLib
'
' This class is the interface to the OmniTrader system.
Imports EldeLin


''' <summary>
''' Library entry point for the host; error setup is passed straight to modOTError.InitError.
''' </summary>
Public Class CSystemsLib
    Inherits CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 203
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "Darvas Box"
        End Get
    End Property
End Class
