''' <summary>
''' Gives the EldeLin library base a fixed ID (233) and the display name "Pair Trader", and hands
''' error-log setup to shared code.
''' </summary>
Public Class CSystemsLib
    Inherits EldeLin.CLibraryBase

    Public Const gnLibraryID As Integer = 233

    Public Overrides Sub InitError(sPath As String, sLogFile As String)
        EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' Returning the constant keeps this property equal to gnLibraryID.
            Return gnLibraryID
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Pair Trader"
        End Get
    End Property
End Class
