Option Explicit On
Option Strict On

Imports EldeLin

''' <summary>
''' Base library for Systems.
''' </summary>
Public Class CSystemsLib
  Inherits CLibraryBase

  ''' <summary>
  ''' Initialize the error handling mechanism.
  ''' </summary>
  ''' <param name="sPath">File system path if logging to a file</param>
  ''' <param name="sLogFile">logfile name if logging is to a file</param>
  Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
    ' Error handling is delegated to the shared module so all libraries log the same way.
    modOTError.InitError(sPath, sLogFile)
  End Sub


  ''' <summary>
  ''' Get the ID for this project.
  ''' </summary>
  ''' <returns>The library ID</returns>
  Public Overrides ReadOnly Property LibraryID() As Integer
    Get
      ' Fixed library ID; keep it stable so saved references still resolve.
      Return 245
    End Get
  End Property


  ''' <summary>
  ''' Name of library.
  ''' </summary>
  Public Overrides ReadOnly Property Name() As String
    Get
      Return "Swing-13"
    End Get
  End Property

End Class
