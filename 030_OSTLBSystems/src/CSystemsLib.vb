' Describes this systems library to its host, giving a fixed library ID, display name and menu
' category, and passes error-log setup through to modOTError.
Imports EldeLin
Public Class CSystemsLib
   Inherits CLibraryBase

   ''' <summary>
   ''' The path and log file name are passed through unchanged.
   ''' </summary>
   Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
      modOTError.InitError(sPath, sLogFile)

   End Sub

   Public Overrides ReadOnly Property LibraryID() As Int32
      Get
         Return 229
      End Get
   End Property

   Public Overrides ReadOnly Property Name() As String
      Get
         Return "TLB Systems 3"
      End Get
   End Property

   Public Overrides ReadOnly Property MenuCategory() As String
      Get
         Return "TLB"
      End Get
   End Property

End Class
