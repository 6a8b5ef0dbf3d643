' The engine's state is global (its loaded plug-ins, the host's folders): the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The host's part, done once: its folders (the application folder with the suite's libraries in Dlls and a plug-in in
''' Plugins, the user folder), its data engine, the voting engine started as the host starts it (error log, licence object,
''' InitVotingEngine and WaitInitVotingEngine), and ten daily bars.
''' </summary>
Friend Module HostEngine

    Friend ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "OSVotingEngine.Tests." & Process.GetCurrentProcess().Id)
    Friend Engine As CVotingEngineLib
    Private mbReady As Boolean

    Friend Function Bars() As Host.CBarsDP
        Dim sBars As String = Path.Combine(Root, "bars.csv")
        SyncLock Root
            If Not mbReady Then
                Dim sBin As String = AppDomain.CurrentDomain.BaseDirectory
                Directory.CreateDirectory(Path.Combine(Root, "App", "Dlls"))
                Directory.CreateDirectory(Path.Combine(Root, "App", "Plugins"))
                Directory.CreateDirectory(Path.Combine(Root, "User"))
                ' The host ships the indicator library as OSIndicators.dll.
                File.Copy(Path.Combine(sBin, "OSIndi.dll"), Path.Combine(Root, "App", "Dlls", "OSIndicators.dll"), True)
                For Each sDll As String In {"OSStops.dll", "WelmeLor.dll", "OSVotingEngine.dll", "EldeLin.dll", "OSLanguage.dll"}
                    File.Copy(Path.Combine(sBin, sDll), Path.Combine(Root, "App", "Dlls", sDll), True)
                Next
                File.Copy(Path.Combine(sBin, "OSTurtle.dll"), Path.Combine(Root, "App", "Plugins", "OSTurtle.nsl.dll"), True)
                OSUtility.modAppUtils.AppPath = Path.Combine(Root, "App")
                OSUtility.modAppUtils.UserAppPath = Path.Combine(Root, "User")
                EldeLin.modMain.goMouse = New Host.CHostMouse()
                EldeLin.modMain.goProcess = New Host.CHostProcess()
                Call New OSUtility.CUtility().SetDBEngine(New DAO.DBEngine())
                ' The profile the host has open.
                OSUtility.modUtilityMain.goProfileIni = New OSUtility.CIni(Path.Combine(Root, "User", "Test.otp"), "INI")

                Engine = New CVotingEngineLib()
                Engine.InitError(Path.GetTempPath(), "Host.log")
                modOTError.SilentReport = True
                ' The licence object: nothing here answers it, so only what needs no licence is authorized.
                Engine.Initialize()
                Engine.InitVotingEngine(OSUtility.modAppUtils.AppPath)
                Engine.WaitInitVotingEngine()

                File.WriteAllLines(sBars, {"Date,Open,High,Low,Close,Volume",
                                           "2024-01-01,10,10,10,10,100", "2024-01-02,11,11,11,11,100", "2024-01-03,12,12,12,12,100",
                                           "2024-01-04,13,13,13,13,100", "2024-01-05,12,12,12,12,100", "2024-01-08,11,11,11,11,100",
                                           "2024-01-09,10,10,10,10,100", "2024-01-10,9,9,9,9,100", "2024-01-11,10,10,10,10,100",
                                           "2024-01-12,11,11,11,11,100"})
                mbReady = True
            End If
        End SyncLock
        Return Host.CBarsDP.FromCsv(sBars)
    End Function

End Module
