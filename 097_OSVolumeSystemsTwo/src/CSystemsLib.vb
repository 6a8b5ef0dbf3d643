''' <summary>
''' Describes this library to the EldeLin base class with ID 231, the name "Volume Systems 2" and
''' the menu category "Volume Systems", and forwards error-log setup to
''' EldeLin.modOTError.InitError.
''' </summary>
Public Class CSystemsLib
    Inherits EldeLin.CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        Call EldeLin.modOTError.InitError(sPath, sLogFile)

    End Sub

    Public Overrides ReadOnly Property LibraryID As Integer
        Get
            Return 231
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Volume Systems 2"
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory As String
        Get
            Return "Volume Systems"
        End Get
    End Property


End Class
