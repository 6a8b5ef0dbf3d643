''' <summary>
''' Identifies this library to the host with the fixed library ID 249 and the name "Intrinsic
''' Trend", and forwards error-log setup to EldeLin.modOTError.InitError.
''' </summary>
Public Class CSystemsLib
  Inherits EldeLin.CLibraryBase

  Public Const gnLibraryID As Integer = 249

  Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
    'Forward InitError properties
    EldeLin.modOTError.InitError(sPath, sLogFile)
  End Sub

  Public Overrides ReadOnly Property LibraryID() As Integer
    Get
      Return gnLibraryID
    End Get
  End Property

  Public Overrides ReadOnly Property Name() As String
    Get
      Name = "Intrinsic Trend"
    End Get
  End Property

End Class
