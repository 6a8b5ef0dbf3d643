''' <summary>
''' Text shown to the user passes through TL, which puts the arguments in place of the markers
''' %1, %2 ... %n (argument 1 for %1 and so on).
''' </summary>
Public Module modLocalize

    ''' <summary>
    ''' Returns sText with each %i replaced by the text of aoArgs(i - 1). Markers are replaced from
    ''' the highest number down, so %1 does not eat the start of %10. A marker with no argument
    ''' stays as it is; a Nothing argument gives an empty text. The escapes \n and \t in sText
    ''' (not in the arguments) become a line break and a tab.
    ''' </summary>
    Public Function TL(ByVal sText As String, ByVal ParamArray aoArgs() As Object) As String
        Dim sResult As String = sText
        Dim nArg As Integer

        If sResult Is Nothing OrElse aoArgs Is Nothing Then Return sResult
        sResult = sResult.Replace("\n", vbCrLf).Replace("\t", vbTab)

        For nArg = aoArgs.Length To 1 Step -1
            sResult = sResult.Replace("%" & nArg, If(aoArgs(nArg - 1) Is Nothing, String.Empty, aoArgs(nArg - 1).ToString()))
        Next nArg

        Return sResult
    End Function

End Module
