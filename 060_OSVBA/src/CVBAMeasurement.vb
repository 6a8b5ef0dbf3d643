' Wraps a VBA measurement script, found by its file path, as a measurement object: it looks up a
' compiled function named after the file in module "_mod" plus that name, and calls it through a
' delegate that takes a start record and returns a Single array. The delegate is fetched in the
' constructor and again on each compile notification whose type is not enuCompileInvalid, so
' Compiled and every evaluation use the latest lookup. Each evaluation pushes the bar data onto
' the script object stack, invokes the script, reads the VBA failure flag and pops the stack in a
' Finally block. Transform yields one value, plus an optional ghost value from data cut BARS_BACK
' bars short; TransformAll yields the whole series, which Plot draws.
Option Strict On
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports OSLanguage
Imports AlbeRo
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing

Public NotInheritable Class CVBAMeasurement
    Inherits CMeasurementBase
    Implements ICompileNotification

    ''' <summary>
    ''' Bars dropped from the data for the ghost value; it stays 0 unless a numeric "ghost"
    ''' command-line argument is given, and 0 makes the ghost data as long as the full data.
    ''' </summary>
    Private BARS_BACK As Integer

    ''' <summary>
    ''' Parameter text handed out by GetProcInfo; it matches the single Integer parameter in
    ''' msPROCMEASUREMENT and matParamType.
    ''' </summary>
    Private Const msPARAMID As String = "ByVal _StartRec As Integer"
    Private Const msPROCMEASUREMENT As String = "Public Function _Measurement(ByVal _StartRec As Integer) As Single()"

    ''' <summary>
    ''' Nothing until GetDelegate finds the script function; Compiled, Transform and TransformAll
    ''' all test it before use.
    ''' </summary>
    Private mdelMeasurement As DelegateMeasurement

    Private msPath As String
    ''' <summary>
    ''' Shared across instances and only ever incremented, so each object gets a distinct compile
    ''' key such as "CVBAMeasurement_3".
    ''' </summary>
    Private Shared mnNumObjects As Integer

    Private msCompileKey As String

    Private moStackTrace As System.Diagnostics.StackTrace

    ''' <summary>The measurement of the script at sPath; the "ghost" command-line argument sets its bars back.</summary>
    Public Sub New(ByVal sPath As String)
        ' The key is set before the object registers for compile notifications, so Key already has
        ' a value when the IDE is told about it.
        mnNumObjects += 1 : msCompileKey = "CVBAMeasurement_" & mnNumObjects.ToString()
        msPath = sPath
        Set_BARSBACK()
        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(sPath)
        InitializeDescription(0, sName, sName, sName)
        CIDE.GetInstance().AddCompileNotification(Me)
        GetDelegate()
    End Sub

    ''' <summary>
    ''' Parameter and return types passed to the delegate lookup; they must match
    ''' DelegateMeasurement and the generated declaration.
    ''' </summary>
    Private Shared matParamType() As Type = {GetType(Integer)}
    Private Shared ReadOnly moReturnType As Type = GetType(Single())

    Private Sub Set_BARSBACK()
        Dim oArgs As New CCommandLineArguments
        Dim sError As String = Nothing
        Dim sValue As String = ""
        oArgs.AddArgument("ghost", True)
        ' All four tests must pass, so a missing, blank or non-numeric value leaves BARS_BACK at
        ' its current value.
        If oArgs.Parse(False, sError) AndAlso oArgs.Match("ghost", sValue) AndAlso sValue.Trim().Length > 0 AndAlso IsNumeric(sValue) Then
            BARS_BACK = CInt(sValue)
        End If
    End Sub

    Private Sub UpdateDelegate(ByVal nCompileType As enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        ' Every clause tests the same value, so the delegate is re-fetched for any compile type
        ' except enuCompileInvalid.
        If nCompileType <> enuVBACompileProject.enuCompileInvalid AndAlso nCompileType <> enuVBACompileProject.enuCompileInvalid AndAlso nCompileType <> enuVBACompileProject.enuCompileInvalid AndAlso nCompileType <> enuVBACompileProject.enuCompileInvalid Then
            GetDelegate()
        End If
    End Sub

    Private Function Key() As String Implements ICompileNotification.Key
        Return msCompileKey
    End Function

    Private Function GetStackTrace() As String Implements ICompileNotification.StackTrace
        Dim sResult As String
        ' The trace text is given only when a trace was captured; otherwise a fixed message is
        ' returned.
        If moStackTrace IsNot Nothing Then
            sResult = moStackTrace.ToString()
        Else
            sResult = "(only available in (#IF DEBUG And VBASTACKTRACE) build)"
        End If
        Return sResult
    End Function

    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sDelegateDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type)
        ' The script name replaces "_Measurement" in the template, so "Foo" gives "Public Function
        ' Foo(ByVal _StartRec As Integer) As Single()".
        sDelegateDeclaration = msPROCMEASUREMENT.Replace("_Measurement", sFileName)
        sParamID = msPARAMID
        oReturnType = moReturnType
    End Sub

    Private Sub GetDelegate()
        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(msPath)
        ' For a script file Foo.vb this asks for function "Foo" in module "_modFoo"; a failed
        ' lookup leaves the field Nothing, which Compiled reports as False.
        mdelMeasurement = DirectCast(modGlobals.goIDE.GetDelegate("_mod" & sName, sName, GetType(DelegateMeasurement), matParamType, moReturnType), DelegateMeasurement)
    End Sub

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Compiled = mdelMeasurement IsNot Nothing
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Path() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Path = msPath
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                DisplayName = msShortName
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property PositiveThreshold() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                PositiveThreshold = 0
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property NegativeThreshold() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                NegativeThreshold = 0
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Takes no parameters: every read gives 0 and writes are ignored.
    ''' </summary>
    Default Public Overrides Property Parameter(ByVal nParameter As Short) As Single
        Get
            Return 0
        End Get
        Set(ByVal value As Single)
        End Set
    End Property

    Public Overrides Sub Dispose()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Unregisters first so a later compile cannot re-fetch a delegate into this disposed
            ' object; the fields are then cleared before the base class is disposed.
            modGlobals.goIDE.RemoveCompileNotification(Me)
            msCompileKey = ""
            msPath = ""
            mdelMeasurement = Nothing
            MyBase.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Function Transform(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Both outputs are zeroed first, so every early False return leaves them at 0.
            fValue = 0
            fGhostValue = 0
            If mdelMeasurement Is Nothing Then
                Return False
            End If
            ' Needs at least three records and lRec of at least 2 before the script is run.
            If oDP Is Nothing OrElse oDP.NumRec <= 2 OrElse lRec < 2 Then
                Return False
            End If
            Dim oData As COTDPBase = DirectCast(oDP, COTDPBase)
            ' When lRec is not the last record, Copy gets lRec + 1, the record count up to and
            ' including lRec.
            If lRec < oData.NumRec - 1 Then
                oData = DirectCast(oData.Copy(lRec + 1), COTDPBase)
            End If
            ' The script reads its data from this pushed object; the matching pop in Finally keeps
            ' the stack balanced even when the script throws.
            _modMain._PushObjects(enumVBAScriptType.enuMeasurement, oData)
            Dim bSuccess As Boolean
            Try
                ' The script returns a whole series; only the element at index lRec is kept.
                fValue = mdelMeasurement.Invoke(lRec)(lRec)
                bSuccess = Not _modMain._GetVBAFailure()
            Catch ex As Exception
                ' A script exception is reported against the symbol and script path instead of
                ' propagating, and Transform returns False.
                modGlobals.goIDE.AddRuntimeError(oDP.Symbol, msPath, ex)
                Return False
            Finally
                _modMain._PopObjects()
            End Try
            If bCalculateMaxValue Then
                ' Example: 100 records with BARS_BACK 5 give Copy(95), and the script is read at
                ' index 94, the last of the copy.
                Dim oGhost As COTDPBase = DirectCast(oData.Copy(oData.NumRec - BARS_BACK), COTDPBase)
                _modMain._PushObjects(enumVBAScriptType.enuMeasurement, oGhost)
                Try
                    fGhostValue = mdelMeasurement.Invoke(oGhost.NumRec - 1)(oGhost.NumRec - 1)
                    ' Overall success needs both runs to finish without the VBA failure flag.
                    bSuccess = bSuccess AndAlso Not _modMain._GetVBAFailure()
                Catch ex As Exception
                    modGlobals.goIDE.AddRuntimeError(oDP.Symbol, msPath, ex)
                    Return False
                Finally
                    _modMain._PopObjects()
                End Try
            End If
            Return bSuccess
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    Public Overrides Function TransformAll(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afValues() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            If mdelMeasurement Is Nothing Then
                Return False
            End If
            If oDP Is Nothing OrElse oDP.NumRec <= 2 Then
                Return False
            End If
            Dim oData As COTDPBase = DirectCast(oDP, COTDPBase)
            _modMain._PushObjects(enumVBAScriptType.enuMeasurement, oData)
            Dim bSuccess As Boolean
            Try
                ' Passing 0 as the start record makes the script fill the whole returned array,
                ' which replaces afValues.
                afValues = mdelMeasurement.Invoke(0)
                bSuccess = Not _modMain._GetVBAFailure()
            Catch ex As Exception
                modGlobals.goIDE.AddRuntimeError(oDP.Symbol, msPath, ex)
                Return False
            Finally
                _modMain._PopObjects()
            End Try
            Return bSuccess
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
        Dim sNativeInfo As String = String.Empty
        Dim afValues() As Single = Nothing
        Try
            ' Nothing is drawn when TransformAll fails; otherwise the series is drawn from record
            ' 0 to NumRec - 1, and the same array is also passed as the scale data.
            If TransformAll(oDP, oIndicators, afValues) Then
                oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afValues, ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), LineWidth(0), afValues, afValues)
                oPlot.PlotFullScaleAuto(afValues, afValues)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property ProgID() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' For a script Foo.vb this gives "VBAMeasurement.Foo".
                ProgID = "VBAMeasurement." & System.IO.Path.GetFileNameWithoutExtension(msPath)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Its signature must match the script function declared through msPROCMEASUREMENT: one Integer
    ''' start record in, a Single array out.
    ''' </summary>
    Private Delegate Function DelegateMeasurement(ByVal nStartRec As Integer) As Single()
End Class
