Option Strict Off
Option Explicit On 
Imports EldeLin

Public Class CSystemsLib
  Inherits EldeLin.CLibraryBase

  ''' <summary>
  ''' Hands the log path and file name to the shared EldeLin error module.
  ''' </summary>
  Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)

    Call EldeLin.modOTError.InitError(sPath, sLogFile)

  End Sub
  Public Overrides ReadOnly Property LibraryID() As Integer
    Get
      Return 228
    End Get
  End Property
  Public Overrides ReadOnly Property Name() As String
    Get
      Return "T3"
    End Get
  End Property
End Class
