' Contract for a code editor and compiler host. ShowIDE and HideIDE control its window, Compile
' builds a project and passes back an error log, and the indicator members turn formula text into
' named indicators.
Imports System.Runtime.InteropServices

<GuidAttribute("0FE26D52-C98C-40E4-A07D-7143D7DA9DB0")> _
Public Interface ICIDE

    Sub ShowIDE(ByVal bAuthorizedPro As Boolean)
    Sub HideIDE()
    Function Compile(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, ByVal bDebug As Boolean, ByVal bStrict As Boolean, ByVal bAllowPartialCompile As Boolean, ByVal bForce As Boolean, ByVal dKnownModified As Date, ByRef sErrorLog As String) As Boolean
    ''' <summary>
    ''' GetDelegate binds a compiled module method to typeDelegate, using atParamType and
    ''' tReturnType to describe the method's signature.
    ''' </summary>
    Function GetDelegate(ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByVal atParamType() As Type, ByVal tReturnType As Type) As [Delegate]
    Function BuildQuickIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, ByVal bCompile As Boolean) As Boolean
    Function BuildInternalIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, ByVal bCompile As Boolean, ByRef sErrors As String) As Boolean
    Function GetInternalIndicatorName(ByVal sIndicatorFormula As String, ByVal sIndicatorNameBase As String, ByRef sIndicatorName As String) As Boolean
    Sub TouchInternalIndicator(ByVal sIndicatorFormula As String)
    Sub SaveIDESettings()
End Interface
