' Wraps a user script compiled by the host IDE so that it behaves as a chart indicator. The
' constructor registers the object for compile notifications and binds two routines from the
' module named "_mod" plus the script's file name: an init routine that receives this object as
' IVBAPlottable, and a calculation routine that takes the parameter values and a plot flag and
' returns a Single array. The init routine calls back into SetNumParameters, Description,
' ShortName, the Param overloads and InitLineNames to describe the indicator. Any compile
' notification whose type is not enuCompileInvalid rebinds both routines and reruns init.
' GetEntryFilterData and Plot push the data context, invoke the calculation routine and pop the
' context; Plot also draws the result according to the indicator type.
Imports System.Diagnostics
Imports System.Drawing
Imports OSLanguage
Imports System.IO
Imports EldeLin
Imports OSIndicators

''' <summary>
''' Script-backed indicator; its parameters, lines and texts come from whatever the script's init
''' routine reports, layered over defaults taken from the file name.
''' </summary>
Public NotInheritable Class CVBAIndicator
    Inherits CIndicatorBase
    Implements IVBAPlottable, ICompileNotification

    ''' <summary>
    ''' Signature of the script's init routine; it must match matInitType (one IVBAPlottable
    ''' argument) and matInitReturnType (Nothing, so no return value).
    ''' </summary>
    Private Delegate Sub DelegateInit(ByVal oPlottable As OSLanguage.IVBAPlottable)
    ''' <summary>
    ''' Signature of the script's calculation routine; it must match matParamType (Single array,
    ''' Boolean) and moReturnType (Single array) for the IDE lookup to succeed.
    ''' </summary>
    Private Delegate Function DelegateIndicator(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Single()
    Private ReadOnly matInitType() As Type
    Private ReadOnly matInitReturnType As Type
    Private ReadOnly matParamType() As Type
    Private Shared ReadOnly moReturnType As Type = GetType(Single())
    ''' <summary>
    ''' The three constants feed GetProcInfo, which hands out the text of the calculation routine's
    ''' declaration so it agrees with DelegateIndicator.
    ''' </summary>
    Private Const msPARAMID As String = "ByVal afParam() As Single"
    Private Const msPLOTFLAG As String = ", ByVal _bPlotFlag As Boolean"
    ''' <summary>
    ''' "_Indicator" is a placeholder that GetProcInfo replaces with the script's file name.
    ''' </summary>
    Private Const msPROCPLOT As String = "Public Function _Indicator(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Single()"
    Private msPath As String
    Private mdelIndicator As DelegateIndicator
    Private mdelInit As DelegateInit
    ''' <summary>
    ''' Shared across all instances and only ever incremented, so each object's compile key carries
    ''' a number no earlier instance used.
    ''' </summary>
    Private Shared mnNumObjects As Integer
    Private msCompileKey As String
    ''' <summary>
    ''' When this is Nothing, the notification's StackTrace reports a fixed placeholder text instead
    ''' of a trace.
    ''' </summary>
    Private moStackTrace As StackTrace

    ''' <summary>
    ''' The indicator of the script at sPath. The host makes quick and internal indicators (told apart by their
    ''' prog IDs) the same way: each binds the routines named after its file.
    ''' </summary>
    Public Sub New(ByVal sPath As String, ByVal bQuickIndicator As Boolean, ByVal bInternalIndicator As Boolean)
        mnNumObjects += 1 : msCompileKey = "CVBAIndicator_" & mnNumObjects.ToString()
        msPath = sPath
        matParamType = {GetType(Single()), GetType(Boolean)}
        matInitType = {GetType(IVBAPlottable)}
        matInitReturnType = Nothing
        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(sPath)
        ' The file name serves as the default name, short name and description; the script's init
        ' may later replace the short name and description through ShortName and Description.
        InitializeDescription(0, sName, sName, sName)
        ' No lines until the script's init routine names them.
        ResetLines()
        ' Registration happens before the first bind, and these defaults are set before it too, so
        ' the init routine that GetDelegate runs overrides them rather than being overwritten by
        ' them.
        CIDE.GetInstance().AddCompileNotification(Me)
        GetDelegate()
    End Sub

    ''' <summary>
    ''' Unregisters first so that a later compile cannot rebind delegates on a disposed object;
    ''' clearing mdelIndicator makes Compiled report False.
    ''' </summary>
    Public Overrides Sub Dispose()
        Dim sDebug As String = String.Empty

        Try
            goIDE.RemoveCompileNotification(Me)

            msCompileKey = ""

            msPath = ""
            mdelIndicator = Nothing
            mdelInit = Nothing

            MyBase.Dispose()

        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Called by the IDE after a compile; any type other than enuCompileInvalid rebinds both
    ''' delegates and reruns the script's init against this object.
    ''' </summary>
    Private Sub ICompileNotification_UpdateDelegate(ByVal nCompileType As EldeLin.enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        Select Case nCompileType
            Case enuVBACompileProject.enuCompileInvalid, enuVBACompileProject.enuCompileInvalid, enuVBACompileProject.enuCompileInvalid _
                , enuVBACompileProject.enuCompileInvalid, enuVBACompileProject.enuCompileInvalid, enuVBACompileProject.enuCompileInvalid
                ' do nothing
            Case Else
                GetDelegate()
        End Select
    End Sub

    ''' <summary>
    ''' Returns the unique key built in the constructor, which is empty after Dispose.
    ''' </summary>
    Private Function ICompileNotification_Key() As String Implements ICompileNotification.Key
        ICompileNotification_Key = msCompileKey
    End Function

    ''' <summary>
    ''' Reports the captured creation trace when one exists, otherwise a fixed explanatory text.
    ''' </summary>
    Private Function ICompileNotification_StackTrace() As String Implements ICompileNotification.StackTrace
        If moStackTrace IsNot Nothing Then
            ICompileNotification_StackTrace = moStackTrace.ToString
        Else
            ICompileNotification_StackTrace = "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
        End If
    End Function

    ''' <summary>
    ''' Supplies the declaration text the calculation routine should have. For file name "RSI2" the
    ''' declaration becomes "Public Function RSI2(ByVal afParam() As Single, ByVal _bPlotFlag As
    ''' Boolean) As Single()", with the parameter text, plot-flag text and Single-array return type
    ''' returned alongside.
    ''' </summary>
    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sDelegateDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type, ByRef sPlotFlag As String)
        sDelegateDeclaration = msPROCPLOT.Replace("_Indicator", sFileName)
        sParamID = msPARAMID
        sPlotFlag = msPLOTFLAG
        oReturnType = moReturnType
    End Sub

    ''' <summary>
    ''' Both delegates are looked up under the same module and procedure name but with different
    ''' signatures. For script "RSI2.vb" the module is "_modRSI2" and the procedure "RSI2". A failed
    ''' lookup stores Nothing, which makes Compiled False, and GetEntryFilterData and Plot return
    ''' early.
    ''' </summary>
    Private Sub GetDelegate()
        Dim sFileNoExt As String = Path.GetFileNameWithoutExtension(msPath)
        mdelIndicator = goIDE.GetDelegate("_mod" + sFileNoExt, sFileNoExt, GetType(DelegateIndicator), matParamType, moReturnType)
        mdelInit = goIDE.GetDelegate("_mod" + sFileNoExt, sFileNoExt, GetType(DelegateInit), matInitType, matInitReturnType)

        ' Without an init routine, the parameters, lines and texts keep whatever they held before
        ' this bind.
        If mdelInit IsNot Nothing Then
            ' Run init method
            mdelInit(Me)
        End If
    End Sub

    ''' <summary>
    ''' Called from the script's init; it only forwards the count to the base NumParameters.
    ''' </summary>
    Public Sub SetNumParameters(ByVal nNumParameters As Integer) Implements OSLanguage.IVBAPlottable.SetNumParameters
        Dim sDebug As String = String.Empty

        Try
            NumParameters = nNumParameters
        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Keeps the current library ID, name and short name and replaces only the description.
    ''' </summary>
    Public Sub Description(ByVal sDescription As String) Implements OSLanguage.IVBAPlottable.Description
        Dim sDebug As String = String.Empty

        Try
            InitializeDescription(LibraryID, Name, MyBase.ShortName, sDescription)
        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Keeps the current library ID, name and description and replaces only the short name.
    ''' </summary>
    Public Sub ShortName(ByVal sShortName As String) Implements OSLanguage.IVBAPlottable.ShortName
        Dim sDebug As String = String.Empty

        Try
            InitializeDescription(LibraryID, Name, sShortName, MyBase.Description)
        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub

#Region "Create Parameters (standard)"
    ''' <summary>
    ''' Double entry point for scripts; it narrows the value with CSng and forwards to the Single
    ''' overload, so precision beyond Single is lost.
    ''' </summary>
    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double) Implements OSLanguage.IVBAPlottable.Param
        Dim sDebug As String = String.Empty

        Try
            Call IVBAPlottable_Param(nParamID, sName, CSng(dblFixed))
        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Registers a float parameter whose default is fFixed. Because an existing parameter with this
    ''' ID and name is left alone, rerunning init after a recompile does not reset it.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single) Implements OSLanguage.IVBAPlottable.Param
        Dim sDebug As String = String.Empty

        Try
            If IsParameterInitialized(nParamID, sName, Me) Then
                ' because a parameter with the same ID and NAME has already been initialized,
                ' don't initialize again
                Exit Sub
            End If

            InitializeParameters(nParamID, sName, enuParamType.enuParamTypeFloat, fFixed)

        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Integer variant; the default is stored as a Single but the parameter is typed
    ''' enuParamTypeInteger, so 14 is kept as 14.0 and treated as an integer parameter.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer) Implements OSLanguage.IVBAPlottable.Param
        Dim sDebug As String = String.Empty

        Try
            If IsParameterInitialized(nParamID, sName, Me) Then
                ' because a parameter with the same ID and NAME has already been initialized,
                ' don't initialize again
                Exit Sub
            End If

            InitializeParameters(nParamID, sName, enuParamType.enuParamTypeInteger, CSng(nFixed))

        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub
#End Region

#Region "Create Parameters (with display settings)"
    ''' <summary>
    ''' Double entry point with a display range; all three values are narrowed with CSng before
    ''' forwarding.
    ''' </summary>
    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double _
        , ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double) Implements OSLanguage.IVBAPlottable.Param
        Dim sDebug As String = String.Empty

        Try
            Call IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax))
        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the plain overloads, the display range is applied even when the parameter already
    ''' exists, so a rerun of init after editing the script updates the range but not the value.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single _
        , ByVal fDisplayMin As Single, ByVal fDisplayMax As Single) Implements OSLanguage.IVBAPlottable.Param
        Dim sDebug As String = String.Empty

        Try
            If Not IsParameterInitialized(nParamID, sName, Me) Then
                InitializeParameters(nParamID, sName, enuParamType.enuParamTypeFloat, fFixed)
            End If

            InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)

        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Integer counterpart of the display-range overload; the parameter is created only when
    ''' missing, while its display range is always reapplied.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer _
        , ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer) Implements OSLanguage.IVBAPlottable.Param
        Dim sDebug As String = String.Empty

        Try
            If Not IsParameterInitialized(nParamID, sName, Me) Then
                InitializeParameters(nParamID, sName, enuParamType.enuParamTypeInteger, CSng(nFixed))
            End If
            InitializeParameterDisplaySettings(nParamID, nDisplayMin, nDisplayMax)

        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub
#End Region

#Region "Create Parameters (with display settings and optimize settings)"
    ''' <summary>
    ''' Double entry point with display and optimization settings; every numeric argument is
    ''' narrowed with CSng and the optimize flag is passed through unchanged.
    ''' </summary>
    Public Sub Param(ByVal nParamID As Integer, ByVal sName As String, ByVal dblFixed As Double _
        , ByVal dblDisplayMin As Double, ByVal dblDisplayMax As Double, ByVal bOptimize As Boolean _
        , ByVal dblMin As Double, ByVal dblMax As Double, ByVal dblIncrement As Double) Implements OSLanguage.IVBAPlottable.Param
        Dim sDebug As String = String.Empty

        Try
            Call IVBAPlottable_Param(nParamID, sName, CSng(dblFixed), CSng(dblDisplayMin), CSng(dblDisplayMax), bOptimize, CSng(dblMin), CSng(dblMax), CSng(dblIncrement))
        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Same create-if-missing rule as above; the display range and the optimization range, step and
    ''' flag are reapplied on every call.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal fFixed As Single _
        , ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal bOptimize As Boolean _
        , ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single) Implements OSLanguage.IVBAPlottable.Param
        Dim sDebug As String = String.Empty

        Try
            If Not IsParameterInitialized(nParamID, sName, Me) Then
                InitializeParameters(nParamID, sName, enuParamType.enuParamTypeFloat, fFixed)
            End If
            InitializeParameterDisplaySettings(nParamID, fDisplayMin, fDisplayMax)
            InitializeOptimization(nParamID, fMin, fMax, fIncrement, bOptimize)

        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Integer counterpart; the display and optimization bounds are passed to the base as Integer
    ''' values, while the default is converted to Single.
    ''' </summary>
    Public Sub IVBAPlottable_Param(ByVal nParamID As Integer, ByVal sName As String, ByVal nFixed As Integer _
        , ByVal nDisplayMin As Integer, ByVal nDisplayMax As Integer, ByVal bOptimize As Boolean _
        , ByVal nMin As Integer, ByVal nMax As Integer, ByVal nIncrement As Integer) Implements OSLanguage.IVBAPlottable.Param
        Dim sDebug As String = String.Empty

        Try
            If Not IsParameterInitialized(nParamID, sName, Me) Then
                InitializeParameters(nParamID, sName, enuParamType.enuParamTypeInteger, CSng(nFixed))
            End If
            InitializeParameterDisplaySettings(nParamID, nDisplayMin, nDisplayMax)
            InitializeOptimization(nParamID, nMin, nMax, nIncrement, bOptimize)

        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Does nothing when asLineNames is Nothing. When nNumLines equals the number of existing line
    ''' colors, those colors (converted from Win32 values) and the existing styles and widths are
    ''' kept with the new names; otherwise only the count and names are passed. For example, two
    ''' existing colors and nNumLines = 2 keeps both colors.
    ''' </summary>
    Public Sub InitLineNames(ByVal nNumLines As Integer, ByVal ParamArray asLineNames() As String) Implements OSLanguage.IVBAPlottable.InitLineNames
        Dim sDebug As String = String.Empty

        Try
            If asLineNames IsNot Nothing Then
                If nNumLines = ArrLineColor.Length Then
                    Dim nCount As Integer
                    Dim arrColor(ArrLineColor.Length - 1) As Color
                    For nCount = 0 To ArrLineColor.Length - 1
                        arrColor(nCount) = System.Drawing.ColorTranslator.FromWin32(ArrLineColor(nCount))
                    Next
                    InitializeDisplaySettings(nNumLines, asLineNames, arrColor, ArrLineStyle, ArrLineWidth)
                Else
                    InitializeDisplaySettings(nNumLines, asLineNames)
                End If
            End If

        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Evaluates the script without plotting and returns the same array as both the long and the
    ''' short indicator. It returns False when the routine is unbound, oDP is Nothing, the script
    ''' throws or the result is empty.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sDebug As String = String.Empty

        Try
            If mdelIndicator Is Nothing Then Return False
            If oDP Is Nothing Then Return False

            ' The data context must be on the stack while the script runs; the Finally block pops
            ' it whether or not the call throws.
            Call _PushObjects(enumVBAScriptType.enuIndicator, oDP, Nothing, Nothing, Nothing, -1, -1, 0.0!, Nothing, Nothing)
            Try
                ' call the delegate
                afLongIndicator = mdelIndicator.Invoke(mafParamValue, False)

            Catch rException As Exception
                ' A script error is reported to the IDE under the symbol and the script's file
                ' name and is not rethrown; the caller only sees False.
                goIDE.AddRuntimeError(oDP.Symbol, Path.GetFileName(msPath), rException)
                Return False

            Finally
                Call _PopObjects()

            End Try


            ' pass by ReF
            afShortIndicator = afLongIndicator

            ' the vba indices return only 1 array
            bSeperateArrays = False

            ' True only for a non-empty result, so a script returning Nothing or a zero-length
            ' array counts as no data.
            Return (afLongIndicator IsNot Nothing AndAlso afLongIndicator.Length > 0)

        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Function

    ''' <summary>
    ''' Runs the script with the plot flag set, passing Me in the pushed context, then draws the
    ''' default series unless _Plotted is already set, and then any further series through
    ''' _PlotMultiple.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase _
                                   , ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sDebug As String = String.Empty

        Try
            If mdelIndicator Is Nothing Then Exit Sub

            If oDP Is Nothing Then
                Exit Sub
            End If

            ' Unlike GetEntryFilterData, this push includes the plot target and this indicator, so
            ' plotting calls made from the script have somewhere to draw.
            Call _PushObjects(enumVBAScriptType.enuIndicator, oDP, oPlot, Nothing, Nothing, -1, -1, 0.0!, Me, Nothing, Nothing)

            Dim afIndicatorValue() As Single

            Try
                afIndicatorValue = mdelIndicator.Invoke(mafParamValue, True)

            Catch rException As Exception
                ' On a script error the context is popped here before leaving, because the pop at
                ' the end of the method is never reached on this path.
                goIDE.AddRuntimeError(oDP.Symbol, Path.GetFileName(msPath), rException)
                Call _PopObjects()
                Exit Sub

            End Try


            ' PLOT
            If Not _Plotted AndAlso afIndicatorValue IsNot Nothing AndAlso afIndicatorValue.Length > 0 Then
                ' The push is paired with PopPlotFlag in Finally, so the flag stack stays balanced
                ' even if drawing throws.
                PushPlotFlag(True)
                Try
                    ' The routing depends on IndicatorType: price-based and price-envelope results
                    ' go to PlotPrice, volume-based results to PlotVolume, and all others to
                    ' _modPlot.Plot, each under the series name "Default".
                    If IndicatorType = enuIndicatorType.enuIndicatorTypePriceBased _
                        OrElse IndicatorType = enuIndicatorType.enuIndicatorTypePriceEnvelope _
                        Then
                        ' plot prices
                        PlotPrice("Default", afIndicatorValue)

                    ElseIf IndicatorType = enuIndicatorType.enuIndicatorTypeVolumeBased Then
                        ' plot volume
                        PlotVolume("Default", afIndicatorValue)

                    Else
                        ' everything else
                        _modPlot.Plot("Default", afIndicatorValue)
                    End If
                Finally
                    PopPlotFlag()
                End Try
            End If

            ' Runs even when the default series was skipped, whether because of _Plotted or
            ' because the result was empty.
            _PlotMultiple()

            ' PLOT END

            Call _PopObjects()

        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Sub

    ''' <summary>
    ''' Always accepts; sErrorDescription is left unchanged.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sDebug As String = String.Empty

        Try
            Return True

        Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
            modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

        End Try
    End Function

    ''' <summary>
    ''' True once the calculation routine is bound; a missing init routine does not affect it.
    ''' </summary>
    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Dim sDebug As String = String.Empty

            Try
                Return (mdelIndicator IsNot Nothing)

            Catch rException As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sDebug)
                modOTError.LogError(rException, Err.Number, Err.Description, rException.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sDebug)

            End Try
        End Get
    End Property

End Class
