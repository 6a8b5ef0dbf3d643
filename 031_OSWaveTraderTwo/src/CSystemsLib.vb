Public Class CSystemsLib
    Inherits EldeLin.CLibraryBase

    ''' <summary>
    ''' Sends error logging for this library to the shared EldeLin error module, using the given path
    ''' and log file.
    ''' </summary>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)

        EldeLin.modOTError.InitError(sPath, sLogFile)

    End Sub
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 227
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "WaveTrader 2"
        End Get
    End Property
End Class
