Imports EldeLin

''' <summary>
''' Library entry for the host, supplying its identifier, display name and menu category.
''' </summary>
Public Class CSystemsLib
    Inherits CLibraryBase
    ''' <summary>
    ''' Passes the host's path and log file straight to modOTError.
    ''' </summary>
    Public Overrides Sub InitError(sPath As String, sLogFile As String)
        Call modOTError.InitError(sPath, sLogFile)
    End Sub

    ''' <summary>
    ''' Returned to the host as this library's identifier.
    ''' </summary>
    Public Overrides ReadOnly Property [LibraryID]() As Integer
        Get
            ' PLEASE DO NOT CHANGE THIS ID UNLESS YOU REALLY KNOW WHAT YOU ARE DOING !
            Return 246
        End Get
    End Property

    Public Overrides ReadOnly Property [Name]() As String
        Get
            Return "Divergence Trading Module"
        End Get
    End Property

    Public Overrides ReadOnly Property [MenuCategory]() As String
        Get
            Return "Divergence Trading Module"
        End Get
    End Property

End Class
