''' <summary>Base of the on-disk history database (CFileDatabase): what a database does with a file it cannot decode.</summary>
Public MustInherit Class COmniDatabase
    Friend MustOverride Sub HandleDecodingException(ByVal sSource As String, _
                            ByVal e As System.Exception, _
                            ByVal sCountry As String, _
                            ByVal nSymbolType As enuSymbolType, _
                            ByVal sFileName As String, _
                            ByVal nFileType As enuFileType)
End Class
