' Wraps a user-written stop script and lets the host run it as an exit rule, both to compute exit
' levels for a trade and to chart them. The constructor registers the instance for compile
' notifications and then binds two delegates by the script's file name: the stop routine and an
' optional init routine. Each successful recompile binds them again through UpdateDelegate. The
' init routine receives this object as an IVBAPlottable and calls back into SetNumParameters,
' InitLineNames, Description, ShortName and the Param overloads to declare its parameters and plot
' lines. CalculateExit and Plot push a script context, invoke the stop delegate with the current
' parameter values, read the resulting levels from Signal and pop the context again.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSLanguage

Public NotInheritable Class CVBAStop
  Inherits CStopBase
  Implements OSLanguage.IVBAPlottable
  Implements ICompileNotification

  ''' <summary>
  ''' Shape the script's init routine must have to be bound; it receives this instance so it can
  ''' declare its parameters and lines.
  ''' </summary>
  Private Delegate Sub DelegateInit(ByVal oPlottable As IVBAPlottable)
  ''' <summary>
  ''' Shape of the script's stop routine: the parameter values plus a flag that is False when
  ''' computing exits and True when plotting.
  ''' </summary>
  Private Delegate Sub DelegateStop(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean)

  ''' <summary>
  ''' Parameter type list used to find the init routine; it holds the single IVBAPlottable type set
  ''' in the constructor.
  ''' </summary>
  Private readonly matInitType As Type() = Nothing
  ''' <summary>
  ''' Left as Nothing for the init lookup, which matches a Sub with no return value.
  ''' </summary>
  Private readonly matInitReturnType As Type = Nothing
  ''' <summary>
  ''' Nothing here matches the Sub in msPROCSTOP; it is shared so GetProcInfo can return it without
  ''' an instance.
  ''' </summary>
  Private Shared ReadOnly moReturnType As Type = Nothing
  ''' <summary>
  ''' Parameter types for the stop routine lookup, in the same order as DelegateStop: Single() then
  ''' Boolean.
  ''' </summary>
  Private readonly matParamType As Type()
  Private Const msPARAMID As String = "ByVal afParam() As Single"
  Private Const msPLOTFLAG As String = ", ByVal _bPlotFlag As Boolean"
  ''' <summary>
  ''' Template for the stop routine's declaration; GetProcInfo swaps "_Stop" for the script's file
  ''' name.
  ''' </summary>
  Private Const msPROCSTOP As String = "Public Sub _Stop(ByVal afParam() As Single," + " ByVal _bPlotFlag As Boolean)"
  Private msPath As String
  Private mdelStop As DelegateStop
  Private mdelInit As DelegateInit
  ''' <summary>
  ''' Counts every instance ever built, across the whole process; it is never decremented, so the
  ''' keys it produces are not reused.
  ''' </summary>
  Private Shared mnNumObjects As Integer
  ''' <summary>
  ''' Identifies this instance to the IDE's compile notification list; Dispose clears it.
  ''' </summary>
  Private msCompileKey As String
  Private moStackTrace As System.Diagnostics.StackTrace

  ''' <summary>The stop of the script at sPath.</summary>
  Public Sub New(ByVal sPath As String)
    ' Gives each instance its own key, e.g. the third stop created gets "CVBAStop_3".
    mnNumObjects += 1 : msCompileKey = "CVBAStop_" & mnNumObjects.ToString()
    msPath = sPath
    matParamType = {GetType(Single()), GetType(Boolean)}
    matInitType = {GetType(IVBAPlottable)}
    matInitReturnType = Nothing
    ' File name without folder or extension, e.g. "C:\Scripts\MyStop.vb" gives "MyStop". It serves
    ' as the initial name, short name and description, and GetDelegate uses it as the routine
    ' name.
    Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(sPath)
    InitializeDescription(0, sName, sName, sName)
    ' No lines until the script's init routine names them.
    ResetLines()
    ' Registration comes before the first binding so that later compiles also reach
    ' UpdateDelegate, even if the script is not compiled yet.
    CIDE.GetInstance().AddCompileNotification(Me)
    ' Binds now, so a script that is already compiled works at once and its init routine fills in
    ' parameters before the constructor returns.
    GetDelegate()
  End Sub

  ''' <summary>
  ''' Unregisters from compile notifications first, so no rebind can run against a half-cleared
  ''' object, then drops both delegates and disposes the base.
  ''' </summary>
  Public Overrides Sub Dispose()

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      ' Unregistering goes through goIDE, which is skipped when it is Nothing, while the
      ' constructor registers through CIDE.GetInstance().
      If goIDE IsNot Nothing Then
        goIDE.RemoveCompileNotification(Me)
      End If
      msCompileKey = ""
      msPath = ""
      mdelStop = Nothing
      mdelInit = Nothing
      MyBase.Dispose()

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  ''' <summary>
  ''' Called by the IDE after a compile; every compile type other than enuCompileInvalid rebinds
  ''' both delegates and reruns the script's init routine.
  ''' </summary>
  Private Sub ICompileNotification_UpdateDelegate(ByVal nCompileType As EldeLin.enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
    If nCompileType <> enuVBACompileProject.enuCompileInvalid _
      AndAlso nCompileType <> enuVBACompileProject.enuCompileInvalid _
      AndAlso nCompileType <> enuVBACompileProject.enuCompileInvalid _
      AndAlso nCompileType <> enuVBACompileProject.enuCompileInvalid _
      AndAlso nCompileType <> enuVBACompileProject.enuCompileInvalid _
      AndAlso nCompileType <> enuVBACompileProject.enuCompileInvalid Then
      Call GetDelegate()
    End If
  End Sub

  Private Function ICompileNotification_Key() As String Implements ICompileNotification.Key
    Return msCompileKey
  End Function

  ''' <summary>
  ''' Returns the captured call stack text when moStackTrace holds one, otherwise a fixed note.
  ''' </summary>
  Private Function ICompileNotification_StackTrace() As String Implements ICompileNotification.StackTrace
    If moStackTrace IsNot Nothing Then
      Return moStackTrace.ToString
    Else
      Return "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
    End If
  End Function

  ''' <summary>
  ''' Supplies the pieces the IDE needs to generate a stop routine for a script file; all outputs
  ''' come from the constants, so no instance is needed.
  ''' </summary>
  Friend Shared Sub GetProcInfo(ByVal sFileName As String, _
                                  ByRef sDelegateDeclaration As String, _
                                 ByRef sParamID As String, _
                                 ByRef oReturnType As Type, _
                                  ByRef sPlotFlag As String)
    ' For sFileName "MyStop" this gives "Public Sub MyStop(ByVal afParam() As Single, ByVal
    ' _bPlotFlag As Boolean)".
    sDelegateDeclaration = msPROCSTOP.Replace("_Stop", sFileName)
    sParamID = msPARAMID
    sPlotFlag = msPLOTFLAG
    oReturnType = CVBAStop.moReturnType
  End Sub

  ''' <summary>
  ''' Looks up both routines in the module named "_mod" plus the file name, e.g. "_modMyStop", with
  ''' the routine itself named after the file. A result of Nothing leaves the matching delegate
  ''' unset.
  ''' </summary>
  Private Sub GetDelegate()
    Dim sClass As String

    sClass = System.IO.Path.GetFileNameWithoutExtension(msPath)

    ' The stop delegate decides Compiled, and while it is Nothing both CalculateExit and Plot
    ' return without doing anything.
    mdelStop = CType(goIDE.GetDelegate("_mod" + sClass, sClass, GetType(DelegateStop), _
                                      matParamType, CVBAStop.moReturnType), DelegateStop)

    mdelInit = CType(goIDE.GetDelegate("_mod" + sClass, sClass, GetType(DelegateInit), _
                                       matInitType, matInitReturnType), DelegateInit)

    ' The init routine is optional; when it is missing, the parameters from any earlier binding
    ' are kept.
    If mdelInit IsNot Nothing Then
      ' Parameters are cleared before the init routine runs, so each compile rebuilds them from
      ' the script's Param calls and stale ones do not pile up.
      Call ResetParameters()
      Call mdelInit.Invoke(Me)
    End If

  End Sub

  Overloads Sub SetNumParameters(ByVal nNumParameters As Integer) Implements OSLanguage.IVBAPlottable.SetNumParameters

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      ' Only sets the count; the script's Param calls then fill in the individual parameters.
      NumParameters = nNumParameters

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  ''' <summary>
  ''' When asLineNames is Nothing, nothing changes and any existing line settings stay.
  ''' </summary>
  Overloads Sub InitLineNames(ByVal nNumLines As Integer, ByVal ParamArray asLineNames() As String) Implements OSLanguage.IVBAPlottable.InitLineNames

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      If Not asLineNames Is Nothing Then
        ' Inherited colors, styles and widths are reused only if their count matches the line
        ' count. For example, nNumLines 2 with two stored colors keeps those colors, while
        ' nNumLines 3 with two colors falls back to names only.
        If (nNumLines = ArrLineColor.Length) Then
          Dim oColors(UBound(ArrLineColor)) As System.Drawing.Color
          Dim i As Integer
          For i = 0 To UBound(ArrLineColor)
            ' The stored colors are Win32 color values and are converted to System.Drawing.Color
            ' one by one before being passed on.
            oColors(i) = System.Drawing.ColorTranslator.FromWin32(ArrLineColor(i))
          Next i
          Call InitializeDisplaySettings(nNumLines, asLineNames, oColors, ArrLineStyle, ArrLineWidth, Nothing)
        Else
          Call InitializeDisplaySettings(nNumLines, asLineNames)
        End If
      End If

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  Overloads Sub Description(ByVal sDescription As String) Implements OSLanguage.IVBAPlottable.Description

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      ' Replaces only the description, passing the current library id, name and short name back in
      ' so they are kept.
      Call InitializeDescription(LibraryID, Name, MyBase.ShortName, sDescription)

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  Overloads Sub ShortName(ByVal sShortName As String) Implements OSLanguage.IVBAPlottable.ShortName

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      ' Replaces only the short name and keeps the current description, library id and name.
      Call InitializeDescription(LibraryID, Name, sShortName, MyBase.Description)

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  ''' <summary>
  ''' Double overloads narrow every value with CSng and hand off to the Single overload, so the
  ''' stored value is the nearest Single. For example, 0.1 is kept as the Single closest to 0.1, not
  ''' the exact Double.
  ''' </summary>
  Overloads Sub Param(ByVal nParamID As Integer, _
                     ByVal sName As String, _
                     ByVal dblFixed As Double) Implements OSLanguage.IVBAPlottable.Param

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      Call IVBAPlottable_Param(nParamID, sName, CSng(dblFixed))

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  Sub IVBAPlottable_Param(ByVal nParamID As Integer, _
                          ByVal sName As String, _
                          ByVal fFixed As Single) Implements OSLanguage.IVBAPlottable.Param

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      ' Registers a float parameter whose fixed value is also its initial value; no display range
      ' or optimization is set.
      Call InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeFloat, fFixed)

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  Sub IVBAPlottable_Param(ByVal nParamID As Integer, _
                          ByVal sName As String, _
                          ByVal nFixed As Integer) Implements OSLanguage.IVBAPlottable.Param

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      ' Same as the Single version but registered with the integer parameter type.
      Call InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeInteger, nFixed)

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  Overloads Sub Param(ByVal nParamID As Integer, _
                     ByVal sName As String, _
                     ByVal dblFixed As Double, _
                     ByVal dblDisplayMin As Double, _
                     ByVal dblDisplayMax As Double) Implements OSLanguage.IVBAPlottable.Param

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      Call IVBAPlottable_Param(nParamID, _
                               sName, _
                               CSng(dblFixed), _
                               CSng(dblDisplayMin), _
                               CSng(dblDisplayMax))

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  Sub IVBAPlottable_Param(ByVal nParamID As Integer, _
                          ByVal sName As String, _
                          ByVal fFixed As Single, _
                          ByVal fDisplayMin As Single, _
                          ByVal fDisplayMax As Single) Implements OSLanguage.IVBAPlottable.Param

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      ' The parameter must be registered before its display range is set, because both calls
      ' address it by nParamID.
      Call InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeFloat, fFixed)
      Call InitializeParameterDisplaySettings(nParamID, _
                                              fDisplayMin, _
                                              fDisplayMax)

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  Sub IVBAPlottable_Param(ByVal nParamID As Integer, _
                          ByVal sName As String, _
                          ByVal nFixed As Integer, _
                          ByVal nDisplayMin As Integer, _
                          ByVal nDisplayMax As Integer) Implements OSLanguage.IVBAPlottable.Param

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      Call InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeInteger, nFixed)
      Call InitializeParameterDisplaySettings(nParamID, _
                                              nDisplayMin, _
                                              nDisplayMax)

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  Overloads Sub Param(ByVal nParamID As Integer, _
                     ByVal sName As String, _
                     ByVal dblFixed As Double, _
                     ByVal dblDisplayMin As Double, _
                     ByVal dblDisplayMax As Double, _
                     ByVal bOptimize As Boolean, _
                     ByVal dblMin As Double, _
                     ByVal dblMax As Double, _
                     ByVal dblIncrement As Double) Implements OSLanguage.IVBAPlottable.Param

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      ' Forwards all nine values in order, with every number narrowed to Single; bOptimize passes
      ' through unchanged.
      Call IVBAPlottable_Param(nParamID, _
                               sName, _
                               CSng(dblFixed), _
                               CSng(dblDisplayMin), _
                               CSng(dblDisplayMax), _
                               bOptimize, _
                               CSng(dblMin), _
                               CSng(dblMax), _
                               CSng(dblIncrement))

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  Sub IVBAPlottable_Param(ByVal nParamID As Integer, _
                          ByVal sName As String, _
                          ByVal fFixed As Single, _
                          ByVal fDisplayMin As Single, _
                          ByVal fDisplayMax As Single, _
                          ByVal bOptimize As Boolean, _
                          ByVal fMin As Single, _
                          ByVal fMax As Single, _
                          ByVal fIncrement As Single) Implements OSLanguage.IVBAPlottable.Param

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      ' Registration, then display range, then optimization range, all keyed by nParamID.
      ' bOptimize is passed last so the range is stored even when optimization is off.
      Call InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeFloat, fFixed)
      Call InitializeParameterDisplaySettings(nParamID, _
                                              fDisplayMin, _
                                              fDisplayMax)
      Call InitializeOptimization(nParamID, _
                                  fMin, _
                                  fMax, _
                                  fIncrement, _
                                  bOptimize)

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  Sub IVBAPlottable_Param(ByVal nParamID As Integer, _
                          ByVal sName As String, _
                          ByVal nFixed As Integer, _
                          ByVal nDisplayMin As Integer, _
                          ByVal nDisplayMax As Integer, _
                          ByVal bOptimize As Boolean, _
                          ByVal nMin As Integer, _
                          ByVal nMax As Integer, _
                          ByVal nIncrement As Integer) Implements OSLanguage.IVBAPlottable.Param

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      ' Integer form of the full declaration: same order of calls, with integer parameter type and
      ' integer ranges.
      Call InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeInteger, nFixed)
      Call InitializeParameterDisplaySettings(nParamID, _
                                              nDisplayMin, _
                                              nDisplayMax)
      Call InitializeOptimization(nParamID, _
                                  nMin, _
                                  nMax, _
                                  nIncrement, _
                                  bOptimize)

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  ''' <summary>
  ''' Runs the script once for one open trade and writes the resulting exit bar and stop and profit
  ''' levels into tExitInfo. When there is no stop delegate or no data, tExitInfo is left as passed
  ''' in.
  ''' </summary>
  Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                       ByVal oDP As EldeLin.CNSDPBase, _
                       ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                       ByVal lEntryRec As Integer, _
                       ByVal fEntryValue As Single, _
                       ByVal bCloseThruStop As Boolean, _
                       ByVal anLongAdvisor() As Short, _
                       ByVal anShortAdvisor() As Short, _
                       ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      If mdelStop Is Nothing Then Exit Sub
      If oDP Is Nothing Then Exit Sub
      ' An entry record of 0 is passed to the script as record 1.
      If lEntryRec = 0 Then lEntryRec = 1

      ' Script globals such as Signal read the trade from this pushed context; every exit path
      ' after this point must call _PopObjects to keep the context stack balanced.
      OSLanguage._modMain._PushObjects(enumVBAScriptType.enuStop, _
                                    oDP, _
                                    Nothing, _
                                    Nothing, _
                                    IIf(bLong, enuSignals.enuSignalsLong, enuSignals.enuSignalsShort), _
                                    lEntryRec, _
                                    tExitInfo.nExitBar, _
                                    fEntryValue, _
                                    anLongAdvisor, _
                                    anShortAdvisor)
      Try
        ' Passing False tells the script it is computing exits, not plotting.
        Call mdelStop.Invoke(mafParamValue, False)
      Catch exc As System.Exception
        ' A script error is reported against the data symbol and the script's file name with
        ' extension. The context is popped and the method returns, so tExitInfo keeps its incoming
        ' values.
        Call goIDE.AddRuntimeError(oDP.Symbol, System.IO.Path.GetFileName(msPath), exc)
        Call OSLanguage._modMain._PopObjects()
        Exit Sub
      End Try

      ' Only when the script set an exit does the exit bar move to the script's record and the
      ' exit reason become user-defined; otherwise the caller's nExitBar is kept.
      If Signal._ExitSet Then
        tExitInfo.nExitBar = Signal._StopExitRecord
        tExitInfo.nSigExit = enuStops.enuStopUserDefined
      End If

      ' Levels are read at tExitInfo.nExitBar, which is either the script's exit record or the
      ' caller's bar, and rounded with the data's tick size.
      tExitInfo.fCurrentLossLevel = RoundLevel(Signal._StopLevel(tExitInfo.nExitBar), oDP.TickSize)
      ' The next levels are derived from the current levels already computed, not read from
      ' another bar.
      tExitInfo.fNextLossLevel = RoundLevel(tExitInfo.fCurrentLossLevel, oDP.TickSize)
      tExitInfo.fCurrentProfitLevel = RoundLevel(Signal._ProfitLevel(tExitInfo.nExitBar), oDP.TickSize)
      tExitInfo.fNextProfitLevel = RoundLevel(tExitInfo.fCurrentProfitLevel, oDP.TickSize)
      ' Marks the exit info as filled by this stop whenever the script ran without error, whether
      ' or not it set an exit.
      tExitInfo.bActive = True

      Call OSLanguage._modMain._PopObjects()

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  ''' <summary>
  ''' Runs the script once per trade in oSignals so each trade's stop and profit levels can be
  ''' charted. Each pass pushes its own context and pops it in Finally.
  ''' </summary>
  Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, _
                             ByVal oSignals As EldeLin.CSignalsBase, _
                             ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                             ByVal oPlot As EldeLin.CSystemPlotBase, _
                             ByVal anLongAdvisor() As Short, _
                             ByVal anShortAdvisor() As Short)

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      Dim bLong As Boolean
      Dim lEntryBar, lExitBar, lQty, lOther As Integer
      Dim fPrice As Single

      If mdelStop Is Nothing Then Exit Sub
      If oDP Is Nothing Then Exit Sub

      ' GetNextTrade fills the bar, quantity, price and direction variables for the next trade and
      ' returns False once trades run out.
      While oSignals.GetNextTrade(lExitBar, lEntryBar, lExitBar, lQty, lOther, fPrice, bLong)

        ' Unlike CalculateExit, this context carries the plot object and this instance, so plot
        ' calls made by the script have a target.
        Call OSLanguage._modMain._PushObjects(enumVBAScriptType.enuStop, _
                                              oDP, _
                                              oPlot, _
                                              Nothing, _
                                              IIf(bLong, enuSignals.enuSignalsLong, enuSignals.enuSignalsShort), _
                                              lEntryBar, _
                                              lExitBar, _
                                              fPrice, _
                                              Me, _
                                              anLongAdvisor, _
                                              anShortAdvisor)

        Try

          ' Passing True tells the script it is plotting; afterwards _Plotted shows whether the
          ' script drew anything itself.
          Call mdelStop.Invoke(mafParamValue, True)

          If Not OSLanguage._modPlot._Plotted Then
            'if stop didn't call plot, create some default plots and add them 
            ' to price chart (create them in a pushed flag environment - ie. are they hide or show?)
            Call OSLanguage._modPlot.PushPlotFlag(True)
            Try

              Call CreateDefaultPlot(lEntryBar, lExitBar, oDP.TickSize)

            Finally
              Call OSLanguage._modPlot.PopPlotFlag()
            End Try
          End If

          ' Runs for every trade that gets this far, whether the plots came from the script or
          ' from the defaults.
          Call OSLanguage._modPlot._PlotMultiple()

        Catch exc As System.Exception
          ' This error is reported with the file name without extension, and the loop moves on to
          ' the next trade after the Finally pop.
          Call goIDE.AddRuntimeError(oDP.Symbol, System.IO.Path.GetFileNameWithoutExtension(msPath), exc)
          ' note:  goIDE ! == EldeLin.goIDE
        Finally
          Call OSLanguage._modMain._PopObjects()
        End Try

      End While

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Sub

  ''' <summary>
  ''' Draws the stop and profit level arrays from Signal as price lines for one trade, each only if
  ''' the array reaches nExitRec and holds a positive value there.
  ''' </summary>
  Private Sub CreateDefaultPlot(ByVal nEntryRec As Integer, _
                                ByVal nExitRec As Integer, _
                                ByVal dTickSize As Double)

    Dim afStops() As Single = OSLanguage.Signal._StopLevels
    Dim afTargets() As Single

    ' An exit record past the array's end skips the stop line.
    If nExitRec < afStops.Length Then
      If afStops(nExitRec) > 0 Then
        ' The entry bar takes the level of the bar after it. For example, with entry 2, exit 4 and
        ' levels 0, 0, 0, 5.0, 5.2, 5.4, 0, index 2 becomes 5.0.
        If nEntryRec + 1 < afStops.Length Then afStops(nEntryRec) = afStops(nEntryRec + 1)
        ' Clears the run of non-zero levels right after the exit and stops at the first zero. In
        ' the example, index 5 (5.4) is set to 0 and the loop ends at index 6.
        For i As Integer = nExitRec + 1 To afStops.Length - 1
          If afStops(i) = 0 Then Exit For
          afStops(i) = 0
        Next
        ' Only entry through exit are rounded to the tick size; values outside that span are left
        ' as they are.
        For i As Integer = nEntryRec To nExitRec
          afStops(i) = RoundLevel(afStops(i), dTickSize)
        Next
        OSLanguage._modPlot.PlotPrice("StopLevels", afStops)
      End If
    End If

    ' Profit targets go through the same steps as the stops and are drawn as a separate
    ' "ProfitLevels" line.
    afTargets = OSLanguage.Signal._ProfitLevels
    If nExitRec < afTargets.Length Then
      If afTargets(nExitRec) > 0 Then
        If nEntryRec + 1 < afTargets.Length Then afTargets(nEntryRec) = afTargets(nEntryRec + 1)
        For i As Integer = nExitRec + 1 To afTargets.Length - 1
          If afTargets(i) = 0 Then Exit For
          afTargets(i) = 0
        Next
        For i As Integer = nEntryRec To nExitRec
          afTargets(i) = RoundLevel(afTargets(i), dTickSize)
        Next
        OSLanguage._modPlot.PlotPrice("ProfitLevels", afTargets)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Accepts any parameter set: the result is always True and sErrorDescription is left untouched.
  ''' </summary>
  Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    Dim sNativeExceptionInfo As String = String.Empty

    Try

      ValidParameters = True

    Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                              sNativeExceptionInfo)
      Call LogError(exc, Err.Number, Err.Description, _
                         exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

    End Try

  End Function

  Public Overrides ReadOnly Property Compiled() As Boolean
    Get

      Dim sNativeExceptionInfo As String = String.Empty

      Try

        ' Compiled means only that a stop routine was bound; a missing init routine does not
        ' affect it.
        Compiled = (Not mdelStop Is Nothing)

      Catch exc As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, _
                                                                sNativeExceptionInfo)
        Call LogError(exc, Err.Number, Err.Description, _
                           exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)

      End Try

    End Get
  End Property

End Class
