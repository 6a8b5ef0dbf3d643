''' <summary>
''' Wraps a filter script compiled from the file at sPath as a boolean function for the EldeLin
''' framework. The constructor names the filter after the file, registers for compile notifications
''' and binds the script's procedures. GetDelegate looks up two procedures in the script module
''' "_mod" + file name. One is the boolean function. The other is an init procedure that receives Me
''' as IVBAPlottable, so its Param, InitLineNames, Description and ShortName calls reach the methods
''' of this class. After each valid recompile, UpdateDelegate binds them again. GetBooleanData,
''' GetBooleanDataWithParameters and Plot push a context onto the OSLanguage object stack, invoke
''' the function and always pop the context again.
''' </summary>
Public NotInheritable Class CVBAFilter
  Inherits EldeLin.CBoolFunctionBase
  Implements OSLanguage.IVBAPlottable, ICompileNotification

  ' ----- MEMBERS -------------------------------------------------------------

  Private ReadOnly matInitType() As Type = {GetType(OSLanguage.IVBAPlottable)}
  ''' <summary>
  ''' Nothing as the return type, so the init procedure is looked up as a Sub.
  ''' </summary>
  Private ReadOnly matInitReturnType As Type = Nothing
  ''' <summary>
  ''' Argument types used to find the boolean function; they must stay in step with msPROCPLOT and
  ''' DelegateBooleanFunction.
  ''' </summary>
  Private ReadOnly matParamType() As Type = {GetType(Single()), GetType(Boolean)}
  ''' <summary>
  ''' The boolean function must return a Boolean array, one value per record it evaluates.
  ''' </summary>
  Private ReadOnly moReturnType As Type = GetType(Boolean())

  ''' <summary>
  ''' GetProcInfo hands this out as the parameter part of the procedure declaration.
  ''' </summary>
  Private Const msPARAMID As String = "ByVal afParam() As Single"
  ''' <summary>
  ''' Plot flag part of the declaration, with its leading comma, so it can follow msPARAMID
  ''' directly.
  ''' </summary>
  Private Const msPLOTFLAG As String = ", ByVal _bPlotFlag As Boolean"
  ''' <summary>
  ''' Declaration template; GetProcInfo replaces "_BooleanFunction" with the file name to produce
  ''' the real declaration.
  ''' </summary>
  Private Const msPROCPLOT As String = "Public Function _BooleanFunction(ByVal afParam() As Single" & msPLOTFLAG & ") As Boolean()"

  ''' <summary>
  ''' Set by GetDelegate and Nothing when the script has no matching init procedure, in which case
  ''' init is skipped.
  ''' </summary>
  Private mdelInit As DelegateInit
  ''' <summary>
  ''' Full script path; its file name without extension names the module, the procedures and the
  ''' filter.
  ''' </summary>
  Private msPath As String
  ''' <summary>
  ''' Nothing when the script has no matching function; GetBooleanDataWithParameters then returns
  ''' False and Plot does nothing.
  ''' </summary>
  Private mdelBooleanFunction As DelegateBooleanFunction

  ''' <summary>
  ''' Shared by all instances and only ever incremented, in the constructor, so each instance gets a
  ''' distinct compile key.
  ''' </summary>
  Private Shared mnNumObjects As Integer
  ''' <summary>
  ''' Returned by Key for the compile notification registry, e.g. "CVBAFilter_3" for the third
  ''' filter created; Dispose blanks it.
  ''' </summary>
  Private msCompileKey As String = ""
  ''' <summary>
  ''' Nothing in this class assigns it, so StackTrace returns its placeholder text while it stays
  ''' Nothing.
  ''' </summary>
  Private moStackTrace As System.Diagnostics.StackTrace


#Region " IVBAPlottable Implementations "
  '-- IVBAPlottable.SetNumParameters (for standard system management (CSystem.Reflect))
  Public Sub SetNumParameters(ByVal nNumParameters As Integer) Implements OSLanguage.IVBAPlottable.SetNumParameters
    Const sPROC As String = "Filter.SetNumParameters"
    Dim sNativeExceptionInfo As String = String.Empty
    ' The When filter runs FilterNativeException before the catch, filling sNativeExceptionInfo;
    ' exceptions it rejects are not caught here and reach the caller.
    Try
      ' init number of inputs
      Me.NumParameters = nNumParameters
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      ' Logs the managed stack followed by the native info; the error is swallowed, so the caller
      ' gets no failure signal.
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub


  '-- IVBAPlottable.InitLineNames
  Public Sub InitLineNames(ByVal nNumLines As Integer, ByVal ParamArray asLineNames() As String) Implements OSLanguage.IVBAPlottable.InitLineNames
    Const sPROC As String = "Filter.InitLineNames"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      ' A Nothing name array skips display setup entirely; nNumLines alone does nothing.
      If asLineNames IsNot Nothing Then
        ' Only when the line count equals the base default color count are the default colors,
        ' styles and widths passed; e.g. 3 lines with 3 default colors uses them, 2 lines takes
        ' the short overload.
        If nNumLines = ArrLineColor.Length Then
          ' default arguments set
          Dim alLineColor(ArrLineColor.Length - 1) As System.Drawing.Color
          For nArrLineColor As Integer = 0 To ArrLineColor.Length - 1
            ' FromWin32 turns each stored Win32 color integer into a System.Drawing.Color for the
            ' display settings.
            alLineColor(nArrLineColor) = System.Drawing.ColorTranslator.FromWin32(ArrLineColor(nArrLineColor))
          Next nArrLineColor
          Me.InitializeDisplaySettings(nNumLines, asLineNames, alLineColor, ArrLineStyle, ArrLineWidth, Nothing)
        Else
          Me.InitializeDisplaySettings(nNumLines, asLineNames)
        End If
      End If
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub


  '-- IVBAPlottable.Description
  Public Shadows Sub Description(ByVal sDescription As String) Implements OSLanguage.IVBAPlottable.Description
    Const sPROC As String = "Filter.Description"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      ' Keeps library ID, name and the base short name and replaces only the description; Shadows
      ' hides the base member, so ShortName reads it through MyBase.
      Me.InitializeDescription(Me.LibraryID, Me.Name, MyBase.ShortName, sDescription)
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub


  '-- IVBAPlottable.ShortName
  Public Sub ShortName(ByVal sShortName As String) Implements OSLanguage.IVBAPlottable.ShortName
    Const sPROC As String = "Filter.ShortName"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      ' Mirrors Description: only the short name changes and the current base description is
      ' passed back unchanged.
      Me.InitializeDescription(Me.LibraryID, Me.Name, sShortName, MyBase.Description)
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub

  '-- IVBAPlottable.Param (singles)
  Public Overloads Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double) Implements OSLanguage.IVBAPlottable.Param
    Const sPROC As String = "Filter.Param(s)"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      ' Double overloads narrow with CSng and forward to the Single overload, so stored values
      ' carry Single precision only.
      Me.IVBAPlottable_Param(nParamID, sName, CSng(dblFixed))
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub
  Public Overloads Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single) Implements OSLanguage.IVBAPlottable.Param
    Const sPROC As String = "Filter.Param(s)"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      ' Registers the parameter as float type with its fixed value under nParamID.
      Me.InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeFloat, fFixed)
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub

  '-- IVBAPlottable.Param (integer)
  Public Overloads Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer) Implements OSLanguage.IVBAPlottable.Param
    Const sPROC As String = "Filter.Param(l)"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      ' Integer parameters are stored as Single but tagged integer type; CSng cannot hold every
      ' large integer exactly, e.g. 16777217 becomes 16777216.
      Me.InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeInteger, CSng(nFixed))
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub

  '-- additional IVBAPlottable.Param (singles)
  Public Overloads Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double) Implements OSLanguage.IVBAPlottable.Param
    Const sPROC As String = "Filter.Param(s) + Display"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      ' Narrows the fixed value and display range to Single and forwards to the Single overload.
      Me.IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax))
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub
  Public Overloads Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single) Implements OSLanguage.IVBAPlottable.Param
    Const sPROC As String = "Filter.Param(s) + Display"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      Me.InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeFloat, fFixed)
      ' The display range is attached after the parameter is registered under the same nParamID.
      Me.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub

  '-- additional IVBAPlottable.Param (integer)
  Public Overloads Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer) Implements OSLanguage.IVBAPlottable.Param
    Const sPROC As String = "Filter.Param(l) + Display"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      Me.InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeInteger, CSng(nFixed))
      ' Integer display bounds are converted to Single like the fixed value.
      Me.InitializeParameterDisplaySettings(nParamID, CSng(nDisplayMin), CSng(nDisplayMax))
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub

  '-- additional IVBAPlottable.Param (singles)
  Public Overloads Sub Param(ByVal nParamID As Integer, ByVal sName As String,
      ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double,
      ByVal bOptimize As Boolean, ByVal dblMin As Double, ByVal dblMax As Double, ByVal dblIncrement As Double) Implements OSLanguage.IVBAPlottable.Param
    Const sPROC As String = "Filter.Param(s) + Optimization"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      ' Narrows every numeric argument to Single; bOptimize passes through unchanged.
      Me.IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax), _
                       bOptimize, CSng(dblMin), CSng(dblMax), CSng(dblIncrement))
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub
  Public Overloads Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String,
      ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single,
      ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single) Implements OSLanguage.IVBAPlottable.Param
    Const sPROC As String = "Filter.Param(s) + Optimization"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      Me.InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeFloat, fFixed)
      Me.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
      ' Third step after registration and display range: optimization bounds, increment and
      ' whether the parameter is optimized.
      Me.InitializeOptimization(nParamID, fMin, fMax, fIncrement, bOptimize)
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub

  '-- additional IVBAPlottable.Param (integer)
  Public Overloads Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String,
      ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer,
      ByVal bOptimize As Boolean, ByVal nMin As Integer, ByVal nMax As Integer, ByVal nIncrement As Integer) Implements OSLanguage.IVBAPlottable.Param
    Const sPROC As String = "Filter.Param(l) + Optimization"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      Me.InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeInteger, CSng(nFixed))
      Me.InitializeParameterDisplaySettings(nParamID, CSng(nDisplayMin), CSng(nDisplayMax))
      ' Same three-step order as the float overload, with all integer values converted to Single.
      Me.InitializeOptimization(nParamID, CSng(nMin), CSng(nMax), CSng(nIncrement), bOptimize)
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub

#End Region

#Region " Properties "

  '-- PlotType
  Public Overrides ReadOnly Property PlotType() As EldeLin.enuPlotType
    Get
      Const sPROC As String = "Filter.PlotType (get)"
      Dim sNativeExceptionInfo As String = String.Empty
      Try
        ' Identifies this plottable to the framework as a filter.
        Return EldeLin.enuPlotType.enuPlotTypeFilter
      Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
        EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
      End Try
    End Get
  End Property

#End Region

#Region " Methods "

  '-- Constructor
  Public Sub New(ByVal sPath As String)
    ' initialize the objects internal object counter
    mnNumObjects += 1 : msCompileKey = "CVBAFilter_" + mnNumObjects.ToString()

    ' save parameters
    msPath = sPath

    ' E.g. "C:\scripts\MyFilter.vba" gives "MyFilter".
    Dim sFilterName As String = IO.Path.GetFileNameWithoutExtension(sPath)
    ' Sets a default before GetDelegate runs the init procedure, so any Description or ShortName
    ' call the script makes overrides these values.
    Me.InitializeDescription(0, sFilterName, sFilterName, sFilterName)

    ' force to recompile
    goIDE.AddCompileNotification(Me)

    ' get the delegate from the delegate handler
    Me.GetDelegate()
  End Sub

  '-- Dispose
  Public Overrides Sub Dispose()
    Const sPROC As String = "Filter.Dispose"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      ' Unregistering stops later compiles from calling UpdateDelegate on a disposed object.
      goIDE.RemoveCompileNotification(Me)
      msCompileKey = ""
      MyBase.Dispose()
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub

  ''' <summary>
  ''' Shared, so the declaration a script file must contain can be built without an instance; for
  ''' file "MyFilter" it yields "Public Function MyFilter(ByVal afParam() As Single, ByVal
  ''' _bPlotFlag As Boolean) As Boolean()".
  ''' </summary>
  Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sDelegateDeclaration As String, ByRef sParamID As String, ByRef bProcIsFunction As Boolean, ByRef sPlotFlag As String)
    sDelegateDeclaration = msPROCPLOT.Replace("_BooleanFunction", sFileName)
    sParamID = msPARAMID
    sPlotFlag = msPLOTFLAG
    ' Always True because the filter procedure returns its Boolean array as a function result.
    bProcIsFunction = True
  End Sub

  '-- ICompileNotification.UpdateDelegate
  Private Sub UpdateDelegate(ByVal nCompileType As EldeLin.enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
    ' An invalid compile leaves the current delegates in place; any other compile type binds them
    ' again from the new build.
    Select Case nCompileType
      Case EldeLin.enuVBACompileProject.enuCompileInvalid, EldeLin.enuVBACompileProject.enuCompileInvalid
      ' Do nothing, OSLanguage handles trading system during init and reset
      Case Else
        ' Rebinding also reruns the init procedure, so parameters and display settings follow the
        ' recompiled script.
        Me.GetDelegate()
    End Select
  End Sub

  '-- ICompileNotification.Key
  Private Function Key() As String Implements ICompileNotification.Key
    ' The registry identifies this object by the counter-based key set in the constructor.
    Return msCompileKey
  End Function

  '-- ICompileNotification.StackTrace
  Private Function StackTrace() As String Implements ICompileNotification.StackTrace
    ' moStackTrace is only non-Nothing when something sets it; otherwise callers get fixed
    ' explanatory text.
    If moStackTrace IsNot Nothing Then
      Return moStackTrace.ToString()
    Else
      Return "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
    End If
  End Function

  '-- GetDelegate
  Private Sub GetDelegate()
    ' For path "...\MyFilter.vba" the module is "_modMyFilter" and the procedure name is
    ' "MyFilter".
    Dim sFileName As String = IO.Path.GetFileNameWithoutExtension(msPath)
    
    ' Both lookups use the same module and procedure name and differ only in delegate type,
    ' argument types and return type.
    mdelBooleanFunction = DirectCast(goIDE.GetDelegate("_mod" + sFileName, sFileName, GetType(DelegateBooleanFunction), matParamType, moReturnType), DelegateBooleanFunction)
    mdelInit = DirectCast(goIDE.GetDelegate("_mod" + sFileName, sFileName, GetType(DelegateInit), matInitType, matInitReturnType), DelegateInit)

    ' Without an init procedure the parameters are not reset and whatever was registered before
    ' stays.
    If Me.mdelInit IsNot Nothing Then
      ' reset parameters and filter properties
      Me.ResetParameters()

      ' use the delegate
      mdelInit.Invoke(Me)
    End If
  End Sub

  '-- GetBooleanData (with parameters)
  Public Overrides Function GetBooleanDataWithParameters(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afParams() As Single, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef abData() As Boolean) As Boolean
    ' Returns True only when the script ran and produced a non-empty array; a missing function or
    ' data provider gives False at once.
    Const sPROC As String = "Filter.GetBooleanData(w PARAMS)"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      ' quit if function not implemented
      If mdelBooleanFunction Is Nothing Then
        Return False
      End If
      If oDP Is Nothing Then
        Return False
      End If

      ' push the filter object
      ' onto the object stack
      OSLanguage._modMain._PushObjects(EldeLin.enumVBAScriptType.enuFilter, oDP, nStartRec, nEndRec, Nothing, Nothing, EldeLin.enuSignals.enuSignalsNone, -1, -1, 0.0F, Nothing, Nothing)

      ' success captured in enclosing function!
      Try

        ' The plot flag is False because this call computes data rather than drawing; e.g. an
        ' empty returned array makes the final result False.
        abData = mdelBooleanFunction.Invoke(afParams, False)
        ' set paramters values in non-optimization case (e.g. for plot)
        ' ensure to copy since parameter array is volatile
        If (afParams IsNot Nothing) Then
          ' ReDim makes a new array while afParams still refers to the old one, so the copy also
          ' works when GetBooleanData passes mafParamValue itself.
          ReDim mafParamValue(afParams.Length - 1)
          ' GetBooleanData and Plot later use these stored values when no parameters are supplied.
          Array.Copy(afParams, mafParamValue, afParams.Length)
        End If
      Catch ex As Exception
        ' log runtime exception
        goIDE.AddRuntimeError(oDP.Symbol, IO.Path.GetFileName(msPath), ex)
        ' A script error is recorded against the symbol and file name, e.g. "MyFilter.vba", and
        ' gives False; the Finally block still pops the stack.
        Return False

      Finally
        ' pop the filter object from the object stack
        OSLanguage._modMain._PopObjects()
      End Try

      ' function successfully run
      Return (abData IsNot Nothing) AndAlso (abData.Length > 0)

    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try

  End Function


  '-- GetBooleanData (without parameters)
  Public Overrides Function GetBooleanData(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef abData() As Boolean) As Boolean
    ' oIndicators is not used; the data comes only from the script run with the last stored
    ' parameter values.
    Const sPROC As String = "Filter.GetBooleanData"
    Dim sNativeExceptionInfo As String = String.Empty
    Try
      ' forward to method with parameters
      Return Me.GetBooleanDataWithParameters(oDP, nStartRec, nEndRec, mafParamValue, anLongScore, anShortScore, abData)
    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Function

  '-- Plot
  Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)
    ' Draws the script's output; the function's Boolean result is discarded and only its plotting
    ' during the run counts.
    Const sPROC As String = "Filter.Plot"
    Dim sNativeExceptionInfo As String = String.Empty
    ' This push overload carries oPlot and Me, so the script runs with the plot and this filter as
    ' its context.
    Try
      ' quit if subroutine is not implemented or zero length data passed
      If mdelBooleanFunction Is Nothing Then
        Exit Sub
      End If
      If oDP Is Nothing Then
        Exit Sub
      End If

      ' push the calling plot
      ' onto the object stack
      OSLanguage._modMain._PushObjects(EldeLin.enumVBAScriptType.enuFilter, oDP, oPlot, Nothing, EldeLin.enuSignals.enuSignalsNone, -1, -1, 0.0F, Me, Nothing, Nothing)

      Try
        ' run the delegated procedure
        mdelBooleanFunction.Invoke(mafParamValue, True)
        ' Draws whatever the script queued for plotting during the invoke above.
        OSLanguage._modPlot._PlotMultiple()
      Catch ex As Exception
        ' log runtime exception
        goIDE.AddRuntimeError(oDP.Symbol, IO.Path.GetFileName(msPath), ex)
        ' A script error is logged and the plot abandoned; Finally still pops the stack.
        Exit Sub

      Finally
        ' pop the plot from the object stack
        OSLanguage._modMain._PopObjects()
      End Try

    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeExceptionInfo)
      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
    End Try
  End Sub

#End Region

  ''' <summary>
  ''' Signature must agree with matParamType, moReturnType and the declaration GetProcInfo produces.
  ''' </summary>
  Private Delegate Function DelegateBooleanFunction(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Boolean()
  ''' <summary>
  ''' Signature must agree with matInitType and a Nothing return type; GetDelegate passes Me as the
  ''' argument.
  ''' </summary>
  Private Delegate Sub DelegateInit(ByVal oPlottable As OSLanguage.IVBAPlottable)

End Class
