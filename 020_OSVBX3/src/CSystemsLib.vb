Imports EldeLin

Public Class CSystemsLib
    Inherits CLibraryBase


    ' Initializes the error handling mechanism
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' The module name is needed; an unqualified InitError would resolve to this method and
        ' call itself.
        EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub

    ' Property : LibraryID
    ' Abstract : Returns the Library ID value
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' Returns the same fixed ID on every call.
            Return 248
        End Get
    End Property

    ' Property : Name
    ' Abstract : Returns the library name
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "VBX-3"
        End Get
    End Property

    
End Class
