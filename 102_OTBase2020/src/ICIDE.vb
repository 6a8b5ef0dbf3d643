' Shows or hides a code editor, compiles projects, builds and names indicators from formulas, and
' returns delegates to compiled methods.
#Region "ICodeEditor Interface"

<System.Runtime.InteropServices.Guid("E58BB6EA-E08A-4031-B597-657272624CA6")> Public Interface ICIDE

    Sub ShowIDE(bAuthorizedPro As Boolean)
    Sub HideIDE()

    ''' <summary>
    ''' This method performs the process of compiling the requested project.
    ''' </summary>
    Function Compile(ByVal nCompileType As enuVBACompileProject, sProject As String, ByVal bDebug As Boolean, ByVal bStrict As Boolean, ByVal bAllowPartialCompile As Boolean, ByVal bForce As Boolean, ByVal dKnownModified As Date, ByRef sErrorLog As String) As Boolean

    ''' <summary>
    ''' Receives the delegate type along with the parameter and return types. The result is typed as
    ''' the base Delegate class, so callers either cast it or use DynamicInvoke.
    ''' </summary>
    Function GetDelegate(ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByVal atParamType() As Type, ByVal tReturnType As Type) As [Delegate]

    Function BuildQuickIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, bCompile As Boolean) As Boolean
    ''' <summary>
    ''' Unlike BuildQuickIndicator, this returns compile errors through ByRef sErrors.
    ''' </summary>
    Function BuildInternalIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, bCompile As Boolean, ByRef sErrors As String) As Boolean
    Function GetInternalIndicatorName(ByVal sIndicatorFormula As String, ByVal sIndicatorNameBase As String, ByRef sIndicatorName As String) As Boolean
    Sub TouchInternalIndicator(ByVal sIndicatorFormula As String)


End Interface
#End Region
