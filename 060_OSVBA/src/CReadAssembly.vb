' Loads an assembly from a path at construction, then searches every type's public methods for the
' first one whose name matches case-insensitively and whose parameter count matches. It returns a
' pipe-separated flag string marking which parameters carry custom attributes.
Imports System.Reflection

Public Class CReadAssembly
    Private moAssembly As Reflection.Assembly

    Friend Sub New(ByVal sAssemblyName As String)
        moAssembly = System.Reflection.Assembly.LoadFrom(sAssemblyName)
    End Sub

    Friend Function GetParamterAttributes(ByVal sMethod As String, ByVal nParameterNum As Integer) As String
        For Each oType As System.Type In moAssembly.GetTypes

            For Each oMember As MethodInfo In oType.GetMethods
                ' The first match across all types wins, so later methods with the same name and
                ' count are ignored.
                If StrComp(oMember.Name, sMethod, CompareMethod.Text) = 0 AndAlso oMember.GetParameters.Length = nParameterNum Then
                    Return GetParameters(oMember)
                End If
            Next

        Next
        Return Nothing
    End Function

    Private Function GetParameters(ByVal oMethodInfo As MethodInfo) As String
        Dim sResult As String = Nothing
        For Each oPar As ParameterInfo In oMethodInfo.GetParameters()
            If Attribute.GetCustomAttributes(oPar).Length = 0 Then
                sResult &= "0|"
            Else
                sResult &= "1|"
            End If

        Next
        If Not String.IsNullOrEmpty(sResult) Then
            ' Trims the trailing pipe, so "0|1|" becomes "0|1"; with no parameters the result
            ' stays Nothing.
            sResult = Microsoft.VisualBasic.Left(sResult, sResult.Length - 1)
        End If
        Return sResult
    End Function

End Class
