''' <summary>
''' Describes the NSP-31 library to the EldeLin library base class by overriding its identity
''' properties and forwarding error-log setup to the shared error module.
''' </summary>
Public Class CSystemsLib
    Inherits EldeLin.CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Passes the path and log file on unchanged, so this class keeps no error state of its
        ' own.
        Call EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub

    ' NSP-31 Library 
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' Matches the 215 passed to InitializeDescription in CSystemNSP31.
            Return 215
        End Get
    End Property

    Public Overrides ReadOnly Property Proprietary() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "NSP-31"
        End Get
    End Property

End Class
