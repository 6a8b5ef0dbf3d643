' Controls a code editor and compiler. It shows or hides the editor, compiles a project and
' returns an error log ByRef, builds quick indicators from a formula, and fetches compiled methods
' as delegates by module, method and signature.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("8828D7EC-E157-4115-B648-0DDAE9DAE170")> _
Public Interface ICIDE
    Sub ShowIDE(ByVal bAuthorizedPro As Boolean)
    Sub HideIDE()
    Function Compile(nCompileType As enuVBACompileProject, sProject As String, bDebug As Boolean, bStrict As Boolean, bAllowPartialCompile As Boolean, bForce As Boolean, dKnownModified As Date, ByRef sErrorLog As String) As Boolean
    Function GetDelegate(sModuleName As String, sMethodName As String, typeDelegate As Type, atParamType As Type(), tReturnType As Type) As [Delegate]
    Function BuildQuickIndicator(sIndicatorName As String, sIndicatorFormula As String, bCompile As Boolean) As Boolean

End Interface
