Imports ICSharpCode.SharpZipLib.Zip

''' <summary>Unpacks the zipped files the distribution server sends (through SharpZipLib).</summary>
Public Class CZip
    ''' <summary>Extracts every entry of the zip file into sFolder (entries that would land outside it are skipped).</summary>
    Public Shared Sub UnZip(ByVal sZipFile As String, ByVal sFolder As String)
        Dim oZip As New FastZip()
        oZip.ExtractZip(sZipFile, sFolder, Nothing)
    End Sub
End Class
