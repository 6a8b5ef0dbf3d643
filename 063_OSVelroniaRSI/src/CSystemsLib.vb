Imports EldeLin

Public Class CSystemsLib
    Inherits CLibraryBase
    ''' <summary>
    ''' Value returned by LibraryID below.
    ''' </summary>
    Public Const gnLibraryID As Integer = 269

    ''' <summary>
    ''' Passes both values straight to the shared EldeLin error module; nothing is checked here.
    ''' </summary>
    Public Overrides Sub InitError(ByVal sPath As String, sLogFile As String)
        EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return gnLibraryID
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Velronia RSI"
        End Get
    End Property

End Class
