' Wraps one compiled script module as a boolean function for the host. On construction and on
' every recompile notification, GetDelegate finds two routines in the module by name: the boolean
' function and an optional init routine. The init routine gets this object as IVBAPlottable, so
' the script registers its parameters, lines and descriptions through the Param, InitLineNames,
' Description and ShortName members. Data requests push a script context, call the boolean routine
' with the plot flag False, store the parameter values used and pop the context. Plot runs the
' routine again with those stored values and the flag True, then draws.
Imports System.Runtime.InteropServices
Imports EldeLin.CLanguageBase
Imports EldeLin.modOTError
Imports OSLanguage._modMain
Imports OSLanguage._modPlot
Imports EldeLin
Imports System.IO

Imports EldeLin.CBoolFunctionBase
Imports OSLanguage

Public NotInheritable Class CVBAFuncBool
    Inherits CBoolFunctionBase
    Implements ICompileNotification
    Implements IVBAPlottable

    ''' <summary>
    ''' Signature of the script's optional init routine; matInitType (one IVBAPlottable argument)
    ''' and the Nothing return type in matInitReturnType describe this same shape to the IDE lookup.
    ''' </summary>
    Private Delegate Sub DelegateInit(ByVal oPlottable As IVBAPlottable)

    Private ReadOnly matInitType() As System.Type = {GetType(IVBAPlottable)}
    Private ReadOnly matInitReturnType As System.Type = Nothing

    ''' <summary>
    ''' Signature of the script's boolean routine; matParamType and moReturnType must stay in step
    ''' with it, because GetDelegate passes all three to the IDE lookup together.
    ''' </summary>
    Private Delegate Function DelegateBooleanFunction(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Boolean()

    Private Shared ReadOnly moReturnType As System.Type = GetType(Boolean())
    Private ReadOnly matParamType() As System.Type = {GetType(Single()), GetType(Boolean)}
    ''' <summary>
    ''' Text pieces that GetProcInfo hands out so a script's procedure header can be built or
    ''' checked; they repeat the delegate signature above as source text.
    ''' </summary>
    Private Const msPARAMID As String = "ByVal afParam() As Single"
    Private Const msPLOTFLAG As String = ", ByVal _bPlotFlag As Boolean"

    ''' <summary>
    ''' Template header whose placeholder name "_BooleanFunction" GetProcInfo replaces with the
    ''' script's file name.
    ''' </summary>
    Private Const msPROCPLOT As String = "Public Function _BooleanFunction(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Boolean()"


    Private mdelInit As DelegateInit
    Private msPath As String

    Private mdelBooleanFunction As DelegateBooleanFunction

    ''' <summary>
    ''' Shared across all instances and only ever incremented, so each instance created in the
    ''' process gets a different compile key.
    ''' </summary>
    Private Shared mnNumObjects As Int32

    Private msCompileKey As String
    ''' <summary>
    ''' When Nothing, StackTrace returns a fixed explanatory note instead of a trace.
    ''' </summary>
    Private moStackTrace As System.Diagnostics.StackTrace

    ''' <summary>The boolean function of the script named sName.</summary>
    Public Sub New(ByVal sName As String)
        ' The third instance created gets the key "CVBAFuncBool_3"; Key returns it to the IDE to
        ' tell notification subscribers apart.
        mnNumObjects += 1 : msCompileKey = "CVBAFuncBool_" & mnNumObjects.ToString()
        msPath = sName
        ' Registration comes before the first lookup, so later recompiles reach UpdateDelegate and
        ' refresh the delegates.
        CIDE.GetInstance().AddCompileNotification(Me)
        GetDelegate()
    End Sub

    Public Overloads Sub SetNumParameters(ByVal nNumParameters As Integer) Implements OSLanguage.IVBAPlottable.SetNumParameters
        Const sPROCNAME As String = "SetNumParameters"

        Dim sEM As String = String.Empty

        Try

            NumParameters = nNumParameters

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    ''' <summary>
    ''' Sets the display lines the script asked for; a Nothing name list leaves the current settings
    ''' unchanged.
    ''' </summary>
    Public Overloads Sub InitLineNames(ByVal nNumLines As Integer, ByVal ParamArray asLineNames() As String) Implements OSLanguage.IVBAPlottable.InitLineNames
        Const sPROCNAME As String = "InitLineNames"

        Dim sEM As String = String.Empty

        Try

            If asLineNames Is Nothing Then Return

            ' The stored colours, styles and widths are used only when their count matches the
            ' requested line count; e.g. two lines with two stored Win32 colours become two
            ' System.Drawing colours, and any other count falls back to the defaults of the
            ' shorter InitializeDisplaySettings call.
            If nNumLines = ArrLineColor.Length Then

                Dim aclrColor(ArrLineColor.Length - 1) As System.Drawing.Color

                For n As Integer = 0 To ArrLineColor.Length - 1

                    aclrColor(n) = System.Drawing.ColorTranslator.FromWin32(ArrLineColor(n))

                Next

                InitializeDisplaySettings(nNumLines, asLineNames, aclrColor, ArrLineStyle, ArrLineWidth, Nothing)

            Else

                InitializeDisplaySettings(nNumLines, asLineNames)

            End If

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    Public Overloads Sub Description(ByVal sDescription As String) Implements OSLanguage.IVBAPlottable.Description
        Const sPROCNAME As String = "Description"

        Dim sEM As String = String.Empty

        Try

            ' Keeps the current short name and replaces only the description; ShortName below does
            ' the reverse.
            InitializeDescription(LibraryID, Name, MyBase.ShortName, sDescription)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    Public Overloads Sub ShortName(ByVal sShortName As String) Implements OSLanguage.IVBAPlottable.ShortName
        Const sPROCNAME As String = "ShortName"

        Dim sEM As String = String.Empty

        Try

            InitializeDescription(LibraryID, Name, sShortName, MyBase.Description)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    ''' <summary>
    ''' Double overload for scripts that pass Double literals; it only narrows and forwards to the
    ''' Single version.
    ''' </summary>
    Public Overloads Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As System.Double) Implements OSLanguage.IVBAPlottable.Param
        Const sPROCNAME As String = "Param"

        Dim sEM As String = String.Empty

        Try

            ' Doubles are narrowed to Single, so 0.1 is stored as the nearest Single. All Single
            ' parameters are registered as enuParamType.enuParamTypeFloat.
            Call IVBAPlottable_Param(nParamID, sName, CSng(dblFixed)) 'actual parameter param does not support optimization

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    ''' <summary>
    ''' Single values register as float parameters and Integer values as integer parameters; the
    ''' type chosen here decides how the base class stores the fixed value.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single) Implements OSLanguage.IVBAPlottable.Param
        Const sPROCNAME As String = "IVBAPlottable_Param"

        Dim sEM As String = String.Empty

        Try

            InitializeParameters(nParamID, sName, enuParamType.enuParamTypeFloat, fFixed)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer) Implements OSLanguage.IVBAPlottable.Param
        Const sPROCNAME As String = "IVBAPlottable_Param"

        Dim sEM As String = String.Empty

        Try

            InitializeParameters(nParamID, sName, enuParamType.enuParamTypeInteger, nFixed)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    ''' <summary>
    ''' Narrows the fixed value and the display range to Single and forwards, as the three-argument
    ''' overload does.
    ''' </summary>
    Public Overloads Sub Param(ByVal nParamID As Integer, ByVal sName As String, _
        ByVal dblFixed As System.Double, ByVal dblDisplayMin As System.Double, _
        ByVal dblDisplayMax As System.Double) Implements OSLanguage.IVBAPlottable.Param
        Const sPROCNAME As String = "Param"

        Dim sEM As String = String.Empty

        Try

            Call IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax)) 'actual parameter param does not support optimization

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, _
        ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single) Implements OSLanguage.IVBAPlottable.Param
        Const sPROCNAME As String = "IVBAPlottable_Param"

        Dim sEM As String = String.Empty

        Try

            InitializeParameters(nParamID, sName, enuParamType.enuParamTypeFloat, fFixed)

            ' The display range is set after the parameter is registered, so it applies to the
            ' entry nParamID has just created or replaced.
            InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, _
        ByVal nFixed As Integer, ByVal nDisplayMin As Integer, _
        ByVal nDisplayMax As Integer) Implements OSLanguage.IVBAPlottable.Param
        Const sPROCNAME As String = "IVBAPlottable_Param"

        Dim sEM As String = String.Empty

        Try

            InitializeParameters(nParamID, sName, enuParamType.enuParamTypeInteger, nFixed)

            InitializeParameterDisplaySettings(nParamID, nDisplayMin, nDisplayMax)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    Public Overloads Sub Param(ByVal nParamID As Integer, ByVal sName As String, _
        ByVal dblFixed As System.Double, ByVal dblDisplayMin As System.Double, _
        ByVal dblDisplayMax As System.Double, ByVal bOptimize As Boolean, _
        ByVal dblMin As System.Double, ByVal dblMax As System.Double, _
        ByVal dblIncrement As System.Double) Implements OSLanguage.IVBAPlottable.Param
        Const sPROCNAME As String = "Param"

        Dim sEM As String = String.Empty

        Try

            ' Narrows all Double values to Single; bOptimize passes through unchanged.
            Call IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax), bOptimize, CSng(dblMin), CSng(dblMax), CSng(dblIncrement))

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, _
        ByVal fFixed As Single, ByVal fDisplayMin As Single, _
        ByVal fDisplayMax As Single, ByVal bOptimize As Boolean, _
        ByVal fMin As Single, ByVal fMax As Single, _
        ByVal fIncrement As Single) Implements OSLanguage.IVBAPlottable.Param
        Const sPROCNAME As String = "IVBAPlottable_Param"

        Dim sEM As String = String.Empty

        Try

            InitializeParameters(nParamID, sName, enuParamType.enuParamTypeFloat, fFixed)

            InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)

            ' Registers the optimisation range (min, max, step) together with the flag that says
            ' whether the parameter takes part in optimisation.
            InitializeOptimization(nParamID, fMin, fMax, fIncrement, bOptimize)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, _
        ByVal nFixed As Integer, ByVal nDisplayMin As Integer, _
        ByVal nDisplayMax As Integer, ByVal bOptimize As Boolean, ByVal nMin As Integer, _
        ByVal nMax As Integer, ByVal nIncrement As Integer) Implements OSLanguage.IVBAPlottable.Param
        Const sPROCNAME As String = "IVBAPlottable_Param"

        Dim sEM As String = String.Empty

        Try

            InitializeParameters(nParamID, sName, enuParamType.enuParamTypeInteger, nFixed)

            InitializeParameterDisplaySettings(nParamID, nDisplayMin, nDisplayMax)

            ' Same order as the float version: register the parameter, then the display range,
            ' then the optimisation range, all under the same nParamID.
            InitializeOptimization(nParamID, nMin, nMax, nIncrement, bOptimize)

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    Public Overrides Sub Dispose()
        Const sPROCNAME As String = "Dispose"

        Dim sEM As String = String.Empty

        Try

            ' Unsubscribing comes first, so no later recompile calls GetDelegate on an object
            ' whose path and delegates have been cleared.
            goIDE.RemoveCompileNotification(Me)

            msCompileKey = ""
            msPath = ""
            mdelBooleanFunction = Nothing
            mdelInit = Nothing

            MyBase.Dispose()

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    ''' <summary>
    ''' The compile type is ignored: any recompile repeats the full lookup and reruns the script's
    ''' init routine.
    ''' </summary>
    Private Sub UpdateDelegate(ByVal nCompileType As EldeLin.enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        Const sPROCNAME As String = "UpdateDelegate"

        GetDelegate()

    End Sub

    Private Function Key() As String Implements ICompileNotification.Key
        Const sPROCNAME As String = "Key"

        Return msCompileKey

    End Function

    Private Function StackTrace() As String Implements ICompileNotification.StackTrace
        Const sPROCNAME As String = "StackTrace"

        If Not moStackTrace Is Nothing Then
            Return moStackTrace.ToString
        Else
            Return "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
        End If

    End Function

    ''' <summary>
    ''' For sFileName "MyFunc" the declaration becomes "Public Function MyFunc(ByVal afParam() As
    ''' Single, ByVal _bPlotFlag As Boolean) As Boolean()"; the other outputs are fixed.
    ''' </summary>
    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sDelegateDeclaration As String, ByRef sParamID As String, ByRef oReturnType As System.Type, ByRef sPlotFlag As String)
        Const sPROCNAME As String = "GetProcInfo"

        sDelegateDeclaration = msPROCPLOT.Replace("_BooleanFunction", sFileName)
        sParamID = msPARAMID

        sPlotFlag = msPLOTFLAG

        oReturnType = moReturnType

    End Sub

    Private Sub GetDelegate()
        Const sPROCNAME As String = "GetDelegate"

        'get the file entry for this indicator
        Dim sModuleName As String = Path.GetFileNameWithoutExtension(msPath)

        ' Scripts named ColorCharts__<a>__<b> have their middle part replaced by the name of their
        ' containing folder, after CIDE.ScriptNameFix.
        If sModuleName.StartsWith("ColorCharts__") Then
            Dim sFilterFolderName As String = Path.GetDirectoryName(msPath)
            ' Keeps only the last folder segment after the final backslash; e.g. "...\Filters"
            ' gives "Filters".
            sFilterFolderName = sFilterFolderName.Substring(sFilterFolderName.LastIndexOf("\") + 1)

            ' Removes the 13 characters of "ColorCharts__". For "ColorCharts__X__Y" this leaves
            ' "X__Y", the next step leaves "__Y", and the result is "ColorCharts__Filters__Y". The
            ' remainder must contain "__", because IndexOf would otherwise return -1 and Remove
            ' would throw.
            sModuleName = sModuleName.Remove(0, 13)
            sModuleName = sModuleName.Remove(0, sModuleName.IndexOf("__"))


            sModuleName = "ColorCharts__" & CIDE.ScriptNameFix(sFilterFolderName) & sModuleName
        End If

        ' Looks up a routine with the module's own name in the module "_mod" plus that name.
        ' Compiled and the data methods treat a Nothing result as "no function available".
        mdelBooleanFunction = CType(goIDE.GetDelegate("_mod" & sModuleName, sModuleName, GetType(DelegateBooleanFunction), matParamType, moReturnType), DelegateBooleanFunction)


        mdelInit = CType(goIDE.GetDelegate("_mod" & sModuleName, sModuleName, GetType(DelegateInit), matInitType, matInitReturnType), DelegateInit)
        ' The init routine is optional; without one, the parameters and lines set before stay as
        ' they are.
        If Not mdelInit Is Nothing Then

            ' Parameters and lines are cleared before init runs, so after a recompile the script
            ' registers them from scratch and no entries remain from its earlier version.
            ResetParameters()

            ResetLines()

            ' Passes this object as IVBAPlottable, so the script's Param, InitLineNames,
            ' Description and ShortName calls land in the members above.
            mdelInit(Me)

        End If

    End Sub

    Public Overrides Function GetBooleanDataWithParameters(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afParams() As Single, ByVal anLongScore() As Short, ByVal anShortscore() As Short, ByRef abData() As Boolean) As Boolean
        Const sPROCNAME As String = "GetBooleanDataWithParameters"

        Dim sEM As String = String.Empty

        Try

            If mdelBooleanFunction Is Nothing Then Return False

            ' A missing data provider, missing close prices or a negative start record gives False
            ' without running the script.
            If oDP Is Nothing OrElse oDP.ArrClose Is Nothing OrElse nStartRec < 0 Then Return False

            ' Sets up the context the script reads its data and scores from. The matching
            ' _PopObjects is in Finally, so the context is removed even when the script throws.
            Call _PushObjects(enumVBAScriptType.enuBoolFunc, oDP, nStartRec, nEndRec, Nothing, Nothing, enuSignals.enuSignalsNone, -1, -1, 0, anLongScore, anShortscore)

            Try

                ' Plot flag False: the script only computes the boolean series here and does not
                ' draw.
                abData = mdelBooleanFunction(afParams, False)

                ' Stores a copy of the parameters actually used, so GetBooleanData and Plot repeat
                ' them later. The array is reallocated only when its length differs, and the copy
                ' means later changes to the caller's array have no effect here.
                If Not afParams Is Nothing Then

                    If mafParamValue Is Nothing OrElse mafParamValue.Length <> afParams.Length Then

                        ReDim mafParamValue(afParams.Length - 1)

                    End If

                    Array.Copy(afParams, mafParamValue, afParams.Length)

                End If

            Catch ex As System.Exception

                ' A script exception is reported to the IDE with the symbol and script file name
                ' and gives False, without going through LogError.
                goIDE.AddRuntimeError(oDP.Symbol, Path.GetFileName(msPath), ex)

                Return False

            Finally

                Call _PopObjects()

            End Try

            ' Success requires a non-empty result array; a script that returns Nothing or an empty
            ' array gives False.
            Return (Not abData Is Nothing AndAlso abData.Length > 0)


        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            ' After logging, the function falls through and returns the default value False.
            ' Exceptions that the filter rejects are not caught here and reach the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Function

    Public Overrides Function GetBooleanData(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef abData() As Boolean) As Boolean
        Const sPROCNAME As String = "GetBooleanData"

        Dim sEM As String = String.Empty

        Try

            ' Runs with the parameter values last stored in mafParamValue, so it repeats the most
            ' recent parameter set; oIndicators is not used.
            Return GetBooleanDataWithParameters(oDP, nStartRec, nEndRec, mafParamValue, anLongScore, anShortScore, abData)


        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)
        Const sPROCNAME As String = "Plot"

        Dim sEM As String = String.Empty

        Try

            If mdelBooleanFunction Is Nothing Then Exit Sub

            If oDP Is Nothing Then Exit Sub


            ' This overload of _PushObjects receives the plot target and this object, so the
            ' script's drawing calls can reach the lines registered through InitLineNames.
            Call _PushObjects(enumVBAScriptType.enuBoolFunc, oDP, oPlot, Nothing, enuSignals.enuSignalsNone, -1, -1, 0, Me, Nothing, Nothing)

            Try

                ' Plot flag True. The returned array is discarded here, and _PlotMultiple then
                ' draws whatever the script recorded while it ran.
                Call mdelBooleanFunction(mafParamValue, True)

                _PlotMultiple()

            Catch ex As System.Exception

                ' Script errors during plotting are reported to the IDE and end the plot quietly.
                ' _PopObjects still runs in Finally.
                goIDE.AddRuntimeError(oDP.Symbol, Path.GetFileName(msPath), ex)

                Exit Sub

            Finally

                Call _PopObjects()

            End Try

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

        End Try

    End Sub

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Const sPROCNAME As String = "Compiled"

            Dim sEM As String = String.Empty

            Try

                ' True once a boolean routine was found; it turns False again after a recompile
                ' whose lookup returns Nothing, or after Dispose.
                Return Not mdelBooleanFunction Is Nothing

            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEM)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEM, False)

            End Try

        End Get
    End Property

End Class
