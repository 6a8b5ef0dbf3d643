Imports EldeLin

Public Class CSystemsLib : Inherits CLibraryBase

    ''' <summary>
    ''' Set the path to the error log file.
    ''' </summary>
    ''' <param name="sPath">path to error log.</param>
    ''' <param name="sLogFile">name of log file</param>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Error logging goes to the shared EldeLin error module, so this library writes to the path
        ' and file given here.
        EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub 'InitError

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' The host identifies this library by this number.
            Return 232
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Guppy"
        End Get
    End Property

End Class
