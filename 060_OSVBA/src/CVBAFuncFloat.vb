' Exposes a compiled script as a float function of the base library. The constructor and every
' accepted compile look up two script routines through the IDE: a function that maps parameter
' values to a Single array, and an init routine. The init routine receives this object as an
' IVBAPlottable and calls back into Param, Description and ShortName to declare its inputs.
' GetFloatData and GetFloatDataWithParameters push the data object with _PushObjects, invoke the
' function, pop it in a Finally block and send script exceptions to the IDE. Parameter values from
' the last successful call with parameters are kept in mafParamValue, and GetFloatData reuses
' them.
Option Explicit On
Option Strict On

Imports EldeLin
Imports OSLanguage

Public NotInheritable Class CVBAFuncFloat
    Inherits EldeLin.CFloatFunctionBase
    Implements OSLanguage.IVBAPlottable
    Implements ICompileNotification

    ''' <summary>
    ''' Signature the script's init routine must match: a Sub taking the plottable, which is why
    ''' matInitReturnType is set to Nothing.
    ''' </summary>
    Private Delegate Sub DelegateInit(ByVal oPlottable As OSLanguage.IVBAPlottable)
    ''' <summary>
    ''' Parameter types used to look up the init routine; set once in the constructor and passed
    ''' unchanged on every lookup.
    ''' </summary>
    Private ReadOnly matInitType() As System.Type
    Private ReadOnly matInitReturnType As System.Type
    ''' <summary>
    ''' Signature of the script's calculation routine; matParamType holds the same two types in the
    ''' same order for the lookup.
    ''' </summary>
    Private Delegate Function DelegateFloatFunction(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Single()
    Private ReadOnly matParamType() As System.Type

    ''' <summary>
    ''' This constant and msPLOTFLAG are handed out by GetProcInfo, which supplies the text for the
    ''' routine's parameter list.
    ''' </summary>
    Private Const msPARAMID As String = "ByVal afParam() As Single"
    Private Const msPLOTFLAG As String = ", ByVal _bPlotFlag As Boolean"

    ''' <summary>
    ''' Template declaration; GetProcInfo replaces the _FloatFunction token with the script's file
    ''' name.
    ''' </summary>
    Private Const msPROCPLOT As String = "Public Function _FloatFunction(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Single()"

    Private mdelInit As DelegateInit
    Private msPath As String
    Private mdelFloatFunction As DelegateFloatFunction

    'Helper so that these are only evaluated once
    Private Shared ReadOnly moReturnType As System.Type = GetType(Single())

    ''' <summary>
    ''' Shared across instances and only ever incremented, so each constructed object gets a
    ''' distinct compile key even after others are disposed.
    ''' </summary>
    Private Shared mnNumObjects As Int32

    ''' <summary>
    ''' Identifies this object to the IDE's compile-notification list through
    ''' ICompileNotification_Key; Dispose empties it.
    ''' </summary>
    Private msCompileKey As String
    ''' <summary>
    ''' When set, ICompileNotification_StackTrace returns its text; otherwise that method returns a
    ''' fixed placeholder.
    ''' </summary>
    Private moStackTrace As System.Diagnostics.StackTrace

    ''' <summary>The float function of the script named sName.</summary>
    Public Sub New(ByVal sName As String)
        ' For example, the first object created gets the key "CVBAFuncFloat_1" and the second gets
        ' "CVBAFuncFloat_2".
        mnNumObjects += 1 : msCompileKey = "CVBAFuncFloat_" & mnNumObjects.ToString()
        msPath = sName
        ' The type arrays must be filled before GetDelegate runs below, because both lookups use
        ' them.
        matParamType = {GetType(Single()), GetType(Boolean)}
        matInitType = {GetType(IVBAPlottable)}
        matInitReturnType = Nothing
        ' Registering here means the IDE calls ICompileNotification_UpdateDelegate after later
        ' compiles, so the delegates follow edits to the script.
        CIDE.GetInstance().AddCompileNotification(Me)
        ' Runs the script's init routine right away when one is found. That routine calls back
        ' into this object's Param and Description methods while it is still being constructed.
        GetDelegate()
    End Sub

    ''' <summary>
    ''' Unregisters from compile notifications and drops both delegates. Afterwards Compiled reports
    ''' False and both data methods return False.
    ''' </summary>
    Public Overloads Overrides Sub Dispose()
        Dim sErrorDescription As String = System.String.Empty
        Try
            goIDE.RemoveCompileNotification(Me)

            msCompileKey = ""
            msPath = ""

            mdelFloatFunction = Nothing
            mdelInit = Nothing

            MyBase.Dispose()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the script's declared parameter count to the base class.
    ''' </summary>
    Public Sub SetNumParameters(ByVal nNumParameters As Int32) Implements OSLanguage.IVBAPlottable.SetNumParameters
        Dim sErrorDescription As String = System.String.Empty
        Try

            MyBase.NumParameters = nNumParameters

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    Public Sub InitLineNames(ByVal nNumLines As Integer, ByVal ParamArray asLineNames() As String) Implements OSLanguage.IVBAPlottable.InitLineNames
        Dim sErrorDescription As String = System.String.Empty
        Try

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the base description and keeps the current LibraryID, Name and ShortName, so only
    ''' the description text changes.
    ''' </summary>
    Public Sub Description(ByVal sDescription As String) Implements OSLanguage.IVBAPlottable.Description
        Dim sErrorDescription As String = System.String.Empty
        Try

            MyBase.InitializeDescription(MyBase.LibraryID, MyBase.Name, MyBase.ShortName, sDescription)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same rebuild as Description, but it replaces only the short name and keeps the existing
    ''' description.
    ''' </summary>
    Public Sub ShortName(ByVal sShortName As String) Implements OSLanguage.IVBAPlottable.ShortName
        Dim sErrorDescription As String = System.String.Empty
        Try

            MyBase.InitializeDescription(MyBase.LibraryID, MyBase.Name, sShortName, MyBase.Description)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Double overload for script callers: it narrows the value to Single and forwards it, so the
    ''' parameter is stored as float type.
    ''' </summary>
    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double) Implements OSLanguage.IVBAPlottable.Param
        Dim sErrorDescription As String = System.String.Empty
        Try

            Me.IVBAPlottable_Param(nParamID, sName, CSng(dblFixed))

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the parameter as float type, with fFixed as its fixed value.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Int32, ByVal sName As String, ByVal fFixed As Single) Implements OSLanguage.IVBAPlottable.Param
        Dim sErrorDescription As String = System.String.Empty
        Try

            MyBase.InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeFloat, fFixed)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Integer parameters are stored with integer type but a Single value. Integers above 2^24 lose
    ''' exactness, for example 16777217 is stored as 16777216.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Int32, ByVal sName As String, ByVal nFixed As Int32) Implements OSLanguage.IVBAPlottable.Param
        Dim sErrorDescription As String = System.String.Empty
        Try

            MyBase.InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeInteger, CSng(nFixed))

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Narrows the fixed value and the display bounds to Single and forwards them to the float
    ''' overload with display range.
    ''' </summary>
    Public Sub Param(ByVal nParamID As Int32, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double) Implements OSLanguage.IVBAPlottable.Param
        Dim sErrorDescription As String = System.String.Empty
        Try

            Me.IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax))

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Declares the parameter first, then sets display bounds for the same nParamID.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Int32, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single) Implements OSLanguage.IVBAPlottable.Param
        Dim sErrorDescription As String = System.String.Empty
        Try

            MyBase.InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeFloat, fFixed)
            MyBase.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    Public Sub IVBAPlottable_Param(ByVal nParamID As Int32, ByVal sName As String, ByVal nFixed As Int32, ByVal nDisplayMin As Int32, ByVal nDisplayMax As Int32) Implements OSLanguage.IVBAPlottable.Param
        Dim sErrorDescription As String = System.String.Empty
        Try

            MyBase.InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeInteger, CSng(nFixed))
            MyBase.InitializeParameterDisplaySettings(nParamID, CSng(nDisplayMin), CSng(nDisplayMax))

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Narrows every numeric argument to Single and forwards it; bOptimize passes through
    ''' unchanged.
    ''' </summary>
    Public Sub Param(ByVal nParamID As Int32, ByVal sName As String, ByVal dblFixed As Double, ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double, ByVal bOptimize As Boolean, ByVal dblMin As Double, ByVal dblMax As Double, ByVal dblIncrement As Double) Implements OSLanguage.IVBAPlottable.Param
        Dim sErrorDescription As String = System.String.Empty
        Try

            Me.IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax), bOptimize, CSng(dblMin), CSng(dblMax), CSng(dblIncrement))

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Extends the display-range overload with optimization bounds, step size and an enable flag
    ''' for the same parameter.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Int32, ByVal sName As String, ByVal fFixed As Single, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single) Implements OSLanguage.IVBAPlottable.Param
        Dim sErrorDescription As String = System.String.Empty
        Try

            MyBase.InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeFloat, fFixed)
            MyBase.InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
            MyBase.InitializeOptimization(nParamID, fMin, fMax, fIncrement, bOptimize)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub


    ''' <summary>
    ''' Integer form of the optimization overload; every bound and the step are converted to Single
    ''' before they reach the base class.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Int32, ByVal sName As String, ByVal nFixed As Int32, ByVal nDisplayMin As Int32, ByVal nDisplayMax As Int32, ByVal bOptimize As Boolean, ByVal nMin As Int32, ByVal nMax As Int32, ByVal nIncrement As Int32) Implements OSLanguage.IVBAPlottable.Param
        Dim sErrorDescription As String = System.String.Empty
        Try

            MyBase.InitializeParameters(nParamID, sName, EldeLin.enuParamType.enuParamTypeInteger, CSng(nFixed))
            MyBase.InitializeParameterDisplaySettings(nParamID, CSng(nDisplayMin), CSng(nDisplayMax))
            MyBase.InitializeOptimization(nParamID, CSng(nMin), CSng(nMax), CSng(nIncrement), bOptimize)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Re-fetches both delegates, and so reruns init, for any compile result other than
    ''' enuCompileInvalid; an invalid compile keeps the previous delegates.
    ''' </summary>
    Private Sub ICompileNotification_UpdateDelegate(ByVal nCompileType As EldeLin.enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        If nCompileType <> EldeLin.enuVBACompileProject.enuCompileInvalid AndAlso nCompileType <> EldeLin.enuVBACompileProject.enuCompileInvalid Then
            'only reload if a code change was actually made...
            Me.GetDelegate()
        End If
    End Sub

    Private Function ICompileNotification_Key() As String Implements ICompileNotification.Key
        Return msCompileKey
    End Function

    ''' <summary>
    ''' Returns a fixed placeholder whenever moStackTrace has not been assigned.
    ''' </summary>
    Private Function ICompileNotification_StackTrace() As String Implements ICompileNotification.StackTrace
        If moStackTrace Is Nothing Then
            Return "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
        Else
            Return moStackTrace.ToString()
        End If
    End Function

    ''' <summary>
    ''' Supplies the declaration text for the calculation routine. With sFileName "Foo",
    ''' sDelegateDeclaration becomes "Public Function Foo(ByVal afParam() As Single, ByVal
    ''' _bPlotFlag As Boolean) As Single()", and oReturnType is Single().
    ''' </summary>
    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sDelegateDeclaration As String, ByRef sParamID As String, ByRef oReturnType As System.Type, ByRef sPlotFlag As String)
        sDelegateDeclaration = msPROCPLOT.Replace("_FloatFunction", sFileName)
        sParamID = msPARAMID
        sPlotFlag = msPLOTFLAG
        oReturnType = moReturnType
    End Sub

    Private Sub GetDelegate()
        ' For msPath "Scripts\Foo.vb" the routine name is "Foo" and the module is "_modFoo". Both
        ' lookups use the same module and name and differ only in delegate type and signature.
        Dim sScriptName As String = System.IO.Path.GetFileNameWithoutExtension(Me.msPath)
        Dim sModuleName As String = "_mod" & sScriptName

        ' DirectCast passes Nothing through, so a lookup that yields Nothing leaves the field
        ' Nothing. Compiled and both data methods test for that.
        Me.mdelFloatFunction = DirectCast(goIDE.GetDelegate(sModuleName, sScriptName, GetType(DelegateFloatFunction), matParamType, moReturnType), DelegateFloatFunction)
        Me.mdelInit = DirectCast(goIDE.GetDelegate(sModuleName, sScriptName, GetType(DelegateInit), matInitType, matInitReturnType), DelegateInit)

        ' Parameters and lines are reset before init runs, so declarations made after a recompile
        ' replace the old ones instead of adding to them.
        If mdelInit IsNot Nothing Then
            Me.ResetParameters()
            Me.ResetLines()
            mdelInit.Invoke(Me)
        End If
    End Sub

    ''' <summary>
    ''' Computes the series with the stored parameter values from mafParamValue and the plot flag
    ''' False. It returns False when no function is compiled, when oDP is Nothing, when the script
    ''' throws, or when the result is Nothing or empty.
    ''' </summary>
    Public Overrides Function GetFloatData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afData() As Single) As Boolean
        Dim sErrorDescription As String = System.String.Empty
        Try

            If Me.mdelFloatFunction Is Nothing Then Return False
            If oDP Is Nothing Then Return False

            'Push onto stack the needed objects: dp
            _PushObjects(EldeLin.enumVBAScriptType.enuFloatFunc, oDP, Nothing, Nothing, EldeLin.enuSignals.enuSignalsNone, -1, -1, 0.0F, Nothing, Nothing)

            Try
                afData = Me.mdelFloatFunction.Invoke(mafParamValue, False)

            Catch ex As Exception
                ' Script errors are reported to the IDE with the data symbol and the script's file
                ' name and are not rethrown.
                goIDE.AddRuntimeError(oDP.Symbol, System.IO.Path.GetFileName(msPath), ex)
                Return False

            Finally
                'pop objects from stack
                _PopObjects()

            End Try

            ' For example, a script that returns an empty array makes this False even though
            ' afData was assigned.
            Return (Not afData Is Nothing) AndAlso (afData.Length > 0)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetFloatData, but it runs with the caller's parameter values and then keeps
    ''' them for later GetFloatData calls.
    ''' </summary>
    Public Overrides Function GetFloatDataWithParameters(ByVal oDP As EldeLin.CNSDPBase, ByVal afParams() As Single, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afData() As Single) As Boolean
        Dim sErrorDescription As String = System.String.Empty
        Try

            If Me.mdelFloatFunction Is Nothing Then Return False
            If oDP Is Nothing Then Return False

            'Push onto stack the needed objects: dp
            _PushObjects(EldeLin.enumVBAScriptType.enuFloatFunc, oDP, Nothing, Nothing, EldeLin.enuSignals.enuSignalsNone, -1, -1, 0.0F, Nothing, Nothing)

            Try
                afData = Me.mdelFloatFunction.Invoke(afParams, False)
                If Not afParams Is Nothing Then
                    ' For example, a stored array of 3 values and 5 incoming parameters causes a
                    ' ReDim to 5 elements before the copy; equal lengths reuse the existing array.
                    If (mafParamValue Is Nothing) OrElse (mafParamValue.Length <> afParams.Length) Then
                        ReDim mafParamValue(afParams.Length - 1)
                    End If
                    ' Stored only after the invoke returns, because an exception jumps to the
                    ' Catch and skips this copy. Later GetFloatData calls then reuse these
                    ' values. The array is allocated when it is still Nothing or its length differs.
                    System.Array.Copy(afParams, mafParamValue, afParams.Length)
                End If

            Catch ex As Exception
                goIDE.AddRuntimeError(oDP.Symbol, System.IO.Path.GetFileName(msPath), ex)
                Return False

            Finally
                'pop objects from stack
                _PopObjects()

            End Try

            Return (Not afData Is Nothing) AndAlso (afData.Length > 0)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Function

    ''' <summary>
    ''' True as soon as the calculation routine has been found, whether or not the script defines an
    ''' init routine.
    ''' </summary>
    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Dim sErrorDescription As String = System.String.Empty
            Try

                Return Me.mdelFloatFunction IsNot Nothing

            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
            End Try
        End Get
    End Property

End Class
