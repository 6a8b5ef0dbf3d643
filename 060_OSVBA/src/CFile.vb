Imports System.IO

''' <summary>
''' Reads and writes a script file whole.
''' </summary>
Public Class CFile

    Public Shared Function Load(ByVal sPath As String) As String
        Return File.ReadAllText(sPath)
    End Function

    ''' <summary>Writes the text, making the folder when it is missing.</summary>
    Public Shared Sub Save(ByVal sPath As String, ByVal sText As String)
        Dim sFolder As String = Path.GetDirectoryName(sPath)
        If sFolder.Length > 0 AndAlso Not Directory.Exists(sFolder) Then Directory.CreateDirectory(sFolder)
        File.WriteAllText(sPath, sText)
    End Sub
End Class
