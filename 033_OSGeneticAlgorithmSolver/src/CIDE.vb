Imports System.Reflection

''' <summary>
''' OSVBA's CIDE (060_OSVBA) names and places the scripts of the GA's inputs. That part does not
''' build yet, so these two calls reach its CIDE by name at run time and fail while OSVBA.dll is
''' not there. Once 060 builds, reference it instead and drop this file.
''' </summary>
Friend NotInheritable Class CIDE

    Private Shared Function Invoke(ByVal sMethod As String, ByVal aoArguments() As Object) As Object
        Dim oType As Type = Type.GetType("OSVBA.CIDE, OSVBA")
        If oType Is Nothing Then Throw New InvalidOperationException("OSVBA (060_OSVBA) is not available to name the input scripts.")
        Return oType.InvokeMember(sMethod, BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static, Nothing, Nothing, aoArguments)
    End Function

    Public Shared Function ScriptNameFix(ByVal sString As String) As String
        Return CStr(Invoke("ScriptNameFix", New Object() {sString}))
    End Function

    Public Shared Function GetScriptDirectory(ByVal nScriptType As enumVBAScriptType, ByVal sProject As String) As String
        Return CStr(Invoke("GetScriptDirectory", New Object() {nScriptType, sProject}))
    End Function

End Class
