' COM-visible contract to show or hide an IDE and to compile a project. Compile reports success as
' a Boolean and passes error text back through the ByRef sErrorLog.
Imports System.Runtime.InteropServices

<Guid("F6E94EF5-20D7-4A50-BA10-5FD7E6188362")> _
Public Interface ICIDE
    Sub [ShowIDE]( _
            ByVal bAuthorizedPro As Boolean _
        )
    Sub [HideIDE]()
    Function [Compile]( _
            ByVal nCompileType As enuVBACompileProject, _
            ByVal sProject As String, _
            ByVal bDebug As Boolean, _
            ByVal bStrict As Boolean, _
            ByVal bAllowPartialCompile As Boolean, _
            ByVal bForce As Boolean, _
            ByVal dKnownModified As Date, _
            ByRef sErrorLog As String) As Boolean

End Interface
