' Contract for showing and hiding an editor window, compiling projects, binding compiled methods
' as delegates and building indicators from formula text.
Imports System.Runtime.InteropServices

<Guid("4060F0EC-1DB8-49A0-8A32-4572A3FD8449")> _
Public Interface ICIDE
    Sub ShowIDE(ByVal bAuthorizedPro As Boolean)
    Sub HideIDE()
    ''' <summary>
    ''' Compile returns its outcome as a Boolean and the error log through ByRef sErrorLog.
    ''' </summary>
    Function Compile(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, ByVal bDebug As Boolean, ByVal bStrict As Boolean, ByVal bAllowPartialCompile As Boolean, ByVal bForce As Boolean, ByVal dKnownModified As Date, ByRef sErrorLog As String) As Boolean
    ''' <summary>
    ''' GetDelegate finds a method by module and method name and needs the delegate type plus the
    ''' parameter and return types to build the returned Delegate.
    ''' </summary>
    Function GetDelegate(ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As System.Type, ByVal atParamType As System.Type(), ByVal tReturnType As System.Type) As [Delegate]
    Function BuildQuickIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, ByVal bCompile As Boolean) As Boolean
    Function BuildInternalIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, ByVal bCompile As Boolean, ByRef sErrors As String) As Boolean
    ''' <summary>
    ''' Takes a formula and a base name and returns the derived name through ByRef sIndicatorName,
    ''' with a Boolean result.
    ''' </summary>
    Function GetInternalIndicatorName(ByVal sIndicatorFormula As String, ByVal sIndicatorNameBase As String, ByRef sIndicatorName As String) As Boolean
    Sub TouchInternalIndicator(ByVal sIndicatorFormula As String)
    Sub SaveIDESettings()
End Interface
