' Hosts a code editor and compiler. It shows or hides the editor, compiles a project with debug,
' strict, partial-compile and force options, and returns errors in sErrorLog. It fetches a typed
' delegate to a compiled method by module and method name, and builds a quick indicator from a
' formula.
Imports System.Runtime.InteropServices

<Guid("2F448016-52C2-411B-8430-712803158A56")>
Public Interface ICIDE

    Sub ShowIDE(ByVal bAuthorizedPro As Boolean)
    Sub HideIDE()
    Function Compile(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, ByVal bDebug As Boolean, ByVal bStrict As Boolean, ByVal bAllowPartialCompile As Boolean, ByVal bForce As Boolean, ByVal dKnownModified As Date, ByRef sErrorLog As String) As Boolean
    Function GetDelegate(ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByVal atParamType() As Type, ByVal tReturnType As Type) As [Delegate]
    Function BuildQuickIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, ByVal bCompile As Boolean) As Boolean
End Interface
