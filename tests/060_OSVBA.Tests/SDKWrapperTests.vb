Imports System.Reflection

''' <summary>
''' The SDK wrapper: the function the voting engine has CCreateWrapper write for each SDK indicator it loads, built by
''' modSDKWrapper into the wrapper DLL, returns the indicator's values for the script's symbol.
''' </summary>
Partial Public Class ScriptTests

    <Fact>
    Public Sub SDKWrapperOfAnIndicatorCompilesAndReturnsItsValues()
        ' The wrapper compiles against the editor library under the name the host ships it with.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Editor.dll"), Path.Combine(msRoot, "Dlls", "OSEditor.dll"), True)
        Dim oOSIndi As Assembly = GetType(OSIndi.CMomentum).Assembly
        EldeLin.modMain.gdelCreatePlottable = Function(sProgID) CType(Activator.CreateInstance(oOSIndi.GetType(sProgID)), CPlottableBase)
        ' What the host owns, set up as the host does before it loads the engine.
        EldeLin.modMain.goMouse = New Host.CHostMouse()
        EldeLin.modMain.goProcess = New Host.CHostProcess()
        modOTError.InitError(Path.GetTempPath(), "Host.log")
        modOTError.SilentReport = True
        CIDE.GetInstance().InitializeEditorControl()

        Dim oWrapper As CCreateWrapper = CCreateWrapper.GetInstance
        oWrapper.Init(New OSIndi.CMomentum, "OSIndi.CMomentum")
        oWrapper.GenerateWrapper()
        Assert.Contains("Public Function Momentum(Optional ByVal nPeriods As Integer = 10) As Single()", oWrapper.GetWrapper)
        modSDKWrapper.AddToModule(oWrapper.GetWrapper, "OSIndi.CMomentum", Date.Now)
        modSDKWrapper.Compile()

        Assert.True(modSDKWrapper.SDKCompiled)
        Dim oFunction As MethodInfo = Assembly.LoadFrom(modSDKWrapper.OutPutDllPath).GetType("SDKWrapper._modSDKWrapperDll").GetMethod("Momentum")
        OSLanguage._modMain._PushObjects(enumVBAScriptType.enuIndicator, Host.CBarsDP.FromCsv(msBars))
        Try
            ' The close in percent of the close two bars back (closes 10 11 13 12 14 15 15 13): 13 / 10 = 130 %, ...
            Dim afValues() As Single = CType(oFunction.Invoke(Nothing, New Object() {2}), Single())
            Assert.Equal(New Double() {0, 0, 130, 109.0909, 107.6923, 125, 107.1429, 86.6667}, afValues.Select(Function(f) Math.Round(CDbl(f), 4)).ToArray())
        Finally
            OSLanguage._modMain._PopObjects()
        End Try
    End Sub

End Class
