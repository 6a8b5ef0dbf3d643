' Exposes an IDE service. It shows and hides the editor, compiles projects, binds compiled methods
' to delegates, and builds, names and touches indicators from formulas. Compile,
' BuildInternalIndicator and GetInternalIndicatorName report through a Boolean plus ByRef outputs.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("F7FE2CEA-759E-4E2B-9993-67628680F2F8")>
Public Interface ICIDE

    Sub ShowIDE(ByVal bAuthorizedPro As Boolean)

    Sub HideIDE()

    ''' <summary>
    ''' Compile returns success as a Boolean and writes compiler messages to the ByRef sErrorLog.
    ''' dKnownModified and the bForce and bAllowPartialCompile flags are passed alongside the
    ''' project name.
    ''' </summary>
    Function Compile(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, ByVal bDebug As Boolean, ByVal bStrict As Boolean, ByVal bAllowPartialCompile As Boolean, ByVal bForce As Boolean,
                     ByVal dKnownModified As Date, ByRef sErrorLog As String) As Boolean

    ''' <summary>
    ''' The caller names the module and method and supplies the delegate type plus the parameter and
    ''' return types. The result is typed as [Delegate], so it must be cast to typeDelegate before
    ''' it can be invoked early-bound.
    ''' </summary>
    Function GetDelegate(ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByVal atParamType() As Type, ByVal tReturnType As Type) As [Delegate]

    'iBuildIndicator
    Function BuildQuickIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, ByVal bCompile As Boolean) As Boolean

    ''' <summary>
    ''' BuildInternalIndicator takes the same inputs as BuildQuickIndicator but also passes messages
    ''' back through the ByRef sErrors.
    ''' </summary>
    Function BuildInternalIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, ByVal bCompile As Boolean, ByRef sErrors As String) As Boolean

    ''' <summary>
    ''' The name is produced from the formula and a name base and written to the ByRef
    ''' sIndicatorName. The Boolean reports whether that succeeded.
    ''' </summary>
    Function GetInternalIndicatorName(ByVal sIndicatorFormula As String, ByVal sIndicatorNameBase As String, ByRef sIndicatorName As String) As Boolean

    'Called when a new code is detected
    Sub TouchInternalIndicator(ByVal sIndicatorFormula As String)

    Sub SaveIDESettings()
End Interface
