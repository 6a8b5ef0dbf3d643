' Wraps a compiled script as a trading system that the host can run to make signals and plots. The
' constructor registers the object for compile notifications and resolves two delegates from the
' script module. One is the system routine, called with the parameter values and a plot flag. The
' other is an optional init routine that receives this object and can call back the IVBAPlottable
' methods below to declare parameters, line names and descriptions. After each compile that is not
' enuCompileInvalid, the delegates are looked up again and init is rerun. CreateSignals and
' CreatePlot push the data context, call the system routine and pop the context.
Imports EldeLin
Imports OSLanguage
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.IO.Path

Public NotInheritable Class CVBASystem
    Inherits CSystemBase
    Implements OSLanguage.IVBAPlottable
    Implements ICompileNotification

#Region " Private Definitions "
    ''' <summary>
    ''' Signature the script's system routine must match: the parameter values plus a flag that is
    ''' True from CreatePlot and False from CreateSignals.
    ''' </summary>
    Private Delegate Sub DelegateSystem(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean)
    Private mdelSystem As DelegateSystem

    ''' <summary>
    ''' Signature of the script's init routine, which receives this object so the script can
    ''' describe itself through IVBAPlottable.
    ''' </summary>
    Private Delegate Sub DelegateInit(ByVal oPlottable As IVBAPlottable)
    Private mdelInit As DelegateInit
#End Region

    ''' <summary>
    ''' Called by the IDE after a compile; for every compile type except enuCompileInvalid the
    ''' delegates are resolved again, which also reruns the script's init routine.
    ''' </summary>
    Private Sub UpdateDelegate(ByVal nCompileType As enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        If nCompileType <> enuVBACompileProject.enuCompileInvalid AndAlso _
            nCompileType <> enuVBACompileProject.enuCompileInvalid AndAlso _
            nCompileType <> enuVBACompileProject.enuCompileInvalid AndAlso _
            nCompileType <> enuVBACompileProject.enuCompileInvalid AndAlso _
            nCompileType <> enuVBACompileProject.enuCompileInvalid AndAlso _
            nCompileType <> enuVBACompileProject.enuCompileInvalid Then
            Call GetDelegate()
        End If
    End Sub

    ''' <summary>
    ''' Identifies this subscriber to the IDE; it differs per instance because the constructor
    ''' builds it from a shared counter.
    ''' </summary>
    Private Function Key() As String Implements ICompileNotification.Key
        Key = Me.msCompileKey
    End Function

    Private Function StackTrace() As String Implements ICompileNotification.StackTrace
        If Me.moStackTrace Is Nothing Then
            StackTrace = "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
        Else
            StackTrace = Me.moStackTrace.ToString()
        End If
    End Function

#Region " Specific Compiler Integration "
    ''' <summary>
    ''' Text fragments handed to the compiler to generate the routine declaration; msPLOTFLAG is the
    ''' plot-flag parameter on its own, given out separately by GetProcInfo.
    ''' </summary>
    Private Const msPARAMID As String = "ByVal afParam() As Single"
    Private Const msPROCSYSTEM As String = "Public Sub _System(" & msPARAMID & ", ByVal _bPlotFlag As Boolean)"
    Private Const msPLOTFLAG As String = ", ByVal _bPlotFlag As Boolean"

    ''' <summary>
    ''' Argument types passed to the delegate lookup; they must match DelegateInit and
    ''' DelegateSystem and are set in the constructor before GetDelegate runs.
    ''' </summary>
    Private ReadOnly matInitType() As Type
    Private ReadOnly matInitReturnType As Type
    Private ReadOnly matParamType() As Type
    ''' <summary>
    ''' Nothing because the system routine is a Sub.
    ''' </summary>
    Private Shared ReadOnly moReturnType As Type = Nothing

    ''' <summary>
    ''' Gives the compiler the declaration for a script named sFileName: for example, "Trend" yields
    ''' "Public Sub Trend(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean)". It also returns
    ''' the parameter text, the plot-flag text and the absent return type.
    ''' </summary>
    Friend Shared Sub GetProcInfo( _
            ByVal sFileName As String, _
            ByRef sDelegateDeclaration As String, _
            ByRef sParamID As String, _
            ByRef oReturnType As Type, _
            ByRef sPlotFlag As String)

        sDelegateDeclaration = msPROCSYSTEM.Replace("_System", sFileName)
        sParamID = msPARAMID
        sPlotFlag = msPLOTFLAG
        oReturnType = moReturnType
    End Sub

#End Region

    ''' <summary>
    ''' Unregisters from compile notifications first, so the IDE no longer calls UpdateDelegate,
    ''' then drops the key, path and delegates before the base cleanup.
    ''' </summary>
    Public Overrides Sub Dispose()
        Dim sNativeInfo As String = String.Empty
        Try
            goIDE.RemoveCompileNotification(Me)
            Me.msCompileKey = ""

            Me.msPath = ""
            Me.mdelSystem = Nothing
            Me.mdelInit = Nothing

            MyBase.Dispose()
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the routines in module "_mod" plus the script's file name, so a path ending in
    ''' Trend.vb searches _modTrend for Trend. Either delegate may come back Nothing, and the
    ''' callers test for that.
    ''' </summary>
    Private Sub GetDelegate()
        Dim sFileName As String = GetFileNameWithoutExtension(Me.msPath)
        Me.mdelSystem = CType(goIDE.GetDelegate("_mod" & sFileName, sFileName, GetType(DelegateSystem), Me.matParamType, moReturnType), DelegateSystem)
        Me.mdelInit = CType(goIDE.GetDelegate("_mod" & sFileName, sFileName, GetType(DelegateInit), Me.matInitType, Me.matInitReturnType), DelegateInit)
        If Me.mdelInit IsNot Nothing Then
            ' Passing Me lets the script call back the IVBAPlottable methods of this object while
            ' it initializes.
            Call Me.mdelInit.Invoke(Me)
            ' If the script declared no parameters, the base still receives an explicit empty
            ' parameter set; the same happens when there is no init routine.
            If MyBase.NumParameters = 0 Then
                Call MyBase.InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
            End If
        ElseIf MyBase.NumParameters = 0 Then
            Call MyBase.InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
        End If
    End Sub

    Private msPath As String

    ''' <summary>
    ''' Shared by all instances and only ever incremented, so keys are not reused within a process.
    ''' </summary>
    Private Shared mnNumObjects As Integer
    Private msCompileKey As String
    Private moStackTrace As System.Diagnostics.StackTrace

    ''' <summary>The trading system of the script at sPath.</summary>
    Public Sub New(ByVal sPath As String)
        ' The third instance created, for example, gets the key CVBASystem_3.
        mnNumObjects += 1 : msCompileKey = "CVBASystem_" & mnNumObjects.ToString()
        msPath = sPath
        ' Must be set before the GetDelegate call below, which passes these arrays to the lookup.
        matParamType = {GetType(Single()), GetType(Boolean)}
        matInitType = {GetType(IVBAPlottable)}
        matInitReturnType = Nothing
        ' The file name without its extension serves as the name, short name and description until
        ' the script's init routine replaces them.
        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(sPath)
        InitializeDescription(0, sName, sName, sName)
        ' No lines until the script's init routine names them.
        ResetLines()
        ' Registers before the first lookup so that later compiles refresh this instance through
        ' UpdateDelegate.
        CIDE.GetInstance().AddCompileNotification(Me)
        GetDelegate()
    End Sub

    ''' <summary>
    ''' Script callback that sets the parameter count held by the base.
    ''' </summary>
    Public Sub SetNumParameters(ByVal nNumParameters As Integer) Implements IVBAPlottable.SetNumParameters
        Dim sNativeInfo As String = String.Empty
        Try
            MyBase.NumParameters = nNumParameters
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Script callback that names the plotted lines; a Nothing name array is ignored. When the line
    ''' count equals the current colour array length, the existing colours (stored as Win32 values
    ''' and converted here), styles and widths are kept. For example, with 2 existing colours,
    ''' nNumLines = 2 keeps them, while nNumLines = 3 goes through the shorter overload.
    ''' </summary>
    Public Sub InitLineNames(ByVal nNumLines As Integer, ByVal ParamArray asLineNames() As String) Implements IVBAPlottable.InitLineNames
        Dim sNativeInfo As String = String.Empty
        Try
            If asLineNames Is Nothing Then Exit Sub
            If nNumLines = MyBase.ArrLineColor.Length Then
                Dim anColor(MyBase.ArrLineColor.Length - 1) As Drawing.Color
                Dim n As Integer
                For n = 0 To MyBase.ArrLineColor.Length - 1
                    anColor(n) = Drawing.ColorTranslator.FromWin32(MyBase.ArrLineColor(n))
                Next n
                MyBase.InitializeDisplaySettings(nNumLines, asLineNames, anColor, MyBase.ArrLineStyle, MyBase.ArrLineWidth, Nothing)
            Else
                MyBase.InitializeDisplaySettings(nNumLines, asLineNames)
            End If
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces only the description, passing the current library ID, name and short name back
    ''' unchanged.
    ''' </summary>
    Public Sub Description(ByVal sDescription As String) Implements IVBAPlottable.Description
        Dim sNativeInfo As String = String.Empty
        Try
            MyBase.InitializeDescription(MyBase.LibraryID, MyBase.Name, MyBase.ShortName, sDescription)
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces only the short name and keeps the other description fields.
    ''' </summary>
    Public Sub ShortName(ByVal sShortName As String) Implements IVBAPlottable.ShortName
        Dim sNativeInfo As String = String.Empty
        Try
            MyBase.InitializeDescription(MyBase.LibraryID, MyBase.Name, sShortName, MyBase.Description)
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The Double overloads narrow each value with CSng and forward to the matching Single
    ''' overload, so both entry points end in the same logic.
    ''' </summary>
    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double) Implements IVBAPlottable.Param
        Dim sNativeInfo As String = String.Empty
        Try
            Call IVBAPlottable_Param(nParamID, sName, CSng(dblFixed))
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Declares a float parameter only the first time: if IsParameterInitialized reports it as
    ''' already set, the call does nothing, so rerunning init after a recompile keeps the existing
    ''' value.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single) Implements OSLanguage.IVBAPlottable.Param
        Dim sNativeInfo As String = String.Empty
        Try
            If IsParameterInitialized(nParamID, sName, Me) Then Exit Sub

            MyBase.InitializeParameters(nParamID, sName, enuParamType.enuParamTypeFloat, fFixed)
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Integer counterpart; the parameter is stored as enuParamTypeInteger.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer) Implements OSLanguage.IVBAPlottable.Param
        Dim sNativeInfo As String = String.Empty
        Try
            If IsParameterInitialized(nParamID, sName, Me) Then Exit Sub

            MyBase.InitializeParameters(nParamID, sName, enuParamType.enuParamTypeInteger, nFixed)
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double) Implements IVBAPlottable.Param
        Dim sNativeInfo As String = String.Empty
        Try
            Call IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax))
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the plain overload, this one applies the display limits on every call, even when the
    ''' parameter was already initialized and its fixed value is left alone.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single) Implements OSLanguage.IVBAPlottable.Param
        Dim sNativeInfo As String = String.Empty
        Try
            If Not IsParameterInitialized(nParamID, sName, Me) Then MyBase.InitializeParameters(nParamID, sName, enuParamType.enuParamTypeFloat, fFixed)
            MyBase.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer) Implements OSLanguage.IVBAPlottable.Param
        Dim sNativeInfo As String = String.Empty
        Try
            If Not IsParameterInitialized(nParamID, sName, Me) Then MyBase.InitializeParameters(nParamID, sName, enuParamType.enuParamTypeInteger, nFixed)
            MyBase.InitializeParameterDisplaySettings(nParamID, nDisplayMin, nDisplayMax)
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double, ByVal bOptimize As Boolean, ByVal dblMin As Double, ByVal dblMax As Double, ByVal dblIncrement As Double) Implements IVBAPlottable.Param
        Dim sNativeInfo As String = String.Empty
        Try
            Call IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax), bOptimize, CSng(dblMin), CSng(dblMax), CSng(dblIncrement))
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Also sets the optimization range, the step and whether the parameter is optimized, again on
    ''' every call whether or not the parameter was already initialized.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single) Implements OSLanguage.IVBAPlottable.Param
        Dim sNativeInfo As String = String.Empty
        Try
            If Not IsParameterInitialized(nParamID, sName, Me) Then MyBase.InitializeParameters(nParamID, sName, enuParamType.enuParamTypeFloat, fFixed)
            MyBase.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
            MyBase.InitializeOptimization(nParamID, fMin, fMax, fIncrement, bOptimize)
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer, ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer, ByVal bOptimize As Boolean, ByVal nMin As Integer, ByVal nMax As Integer, ByVal nIncrement As Integer) Implements OSLanguage.IVBAPlottable.Param
        Dim sNativeInfo As String = String.Empty
        Try
            If Not IsParameterInitialized(nParamID, sName, Me) Then MyBase.InitializeParameters(nParamID, sName, enuParamType.enuParamTypeInteger, nFixed)
            MyBase.InitializeParameterDisplaySettings(nParamID, (nDisplayMin), (nDisplayMax))
            MyBase.InitializeOptimization(nParamID, (nMin), (nMax), nIncrement, bOptimize)
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the script in signal mode over records nStartRec to nEndRec; nothing happens until a
    ''' system delegate exists and a data provider is given.
    ''' </summary>
    Public Overrides Sub CreateSignals( _
                ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim sNativeInfo As String = String.Empty
        Try
            If Me.mdelSystem Is Nothing Then Exit Sub
            If oDP Is Nothing Then Exit Sub

            ' Hands the data, the signals and this object to the script runtime for this call; no
            ' plot object is passed in signal mode.
            Call _PushObjects(enumVBAScriptType.enuSystem, oDP, Nothing, oSignals, enuSignals.enuSignalsNone, nStartRec, nEndRec, 0, Me, Nothing, Nothing)
            Try
                Call Me.mdelSystem(Me.mafParamValue, False)
            Catch oExc As Exception
                goIDE.AddRuntimeError(oDP.Symbol, GetFileName(Me.msPath), oExc)
            Finally
                Call _PopObjects()
            End Try
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the script in plot mode over all records, then plots the collected lines; for example,
    ''' NumRec = 500 covers records 0 to 499.
    ''' </summary>
    Public Overrides Sub CreatePlot( _
            ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotBase)

        Dim sNativeInfo As String = String.Empty
        Try
            If Me.mdelSystem Is Nothing Then Exit Sub
            If oDP Is Nothing Then Exit Sub

            Call _PushObjects(enumVBAScriptType.enuSystem, oDP, oPlot, oSignals, enuSignals.enuSignalsNone, 0, oDP.NumRec - 1, 0, Me, Nothing, Nothing)
            Try
                Call Me.mdelSystem(Me.mafParamValue, True)
            Catch oExc As Exception
                goIDE.AddRuntimeError(oDP.Symbol, GetFileNameWithoutExtension(Me.msPath), oExc)

                Call _PopObjects()

                Exit Sub
            End Try

            ' Runs only after the script returned normally, then the context is popped.
            Call _PlotMultiple()

            Call _PopObjects()
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Always accepts the parameters and leaves sErrorDescription untouched; if a filtered
    ''' exception were logged, the function would return the default False.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Return True
        Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' True once the system routine has been resolved; the init routine is not required for this.
    ''' </summary>
    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return Me.mdelSystem IsNot Nothing
            Catch oExc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
End Class
