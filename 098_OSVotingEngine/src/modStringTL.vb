Imports System.Runtime.CompilerServices

''' <summary>
''' The controls write "text".TL: the same translation as EldeLin's TL, called on the text.
''' </summary>
Friend Module modStringTL

    <Extension()>
    Friend Function TL(ByVal sText As String, ByVal ParamArray aoArgs() As Object) As String
        Return modLocalize.TL(sText, aoArgs)
    End Function

End Module
