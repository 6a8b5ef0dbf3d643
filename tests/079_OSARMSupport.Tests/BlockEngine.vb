''' <summary>
''' The host's part for the indicators that read strategy blocks: its folders (the application folder with the suite's
''' libraries in Dlls, the user folder whose Strategies folder holds the strategy files), its data engine, and the voting
''' engine started as the host starts it.
''' </summary>
Friend Module BlockEngine

    Friend ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "OSARMSupport.Tests." & Process.GetCurrentProcess().Id)
    Private moEngine As OSVotingEngine.CVotingEngineLib

    Friend Sub Start()
        SyncLock Root
            If moEngine IsNot Nothing Then Return
            Dim sBin As String = AppDomain.CurrentDomain.BaseDirectory
            Directory.CreateDirectory(Path.Combine(Root, "App", "Dlls"))
            Directory.CreateDirectory(Path.Combine(Root, "App", "Plugins"))
            Directory.CreateDirectory(Path.Combine(Root, "User", "Strategies"))
            ' The host ships the indicator library as OSIndicators.dll.
            File.Copy(Path.Combine(sBin, "OSIndi.dll"), Path.Combine(Root, "App", "Dlls", "OSIndicators.dll"), True)
            For Each sDll As String In {"OSStops.dll", "WelmeLor.dll", "OSVotingEngine.dll", "EldeLin.dll", "OSLanguage.dll"}
                File.Copy(Path.Combine(sBin, sDll), Path.Combine(Root, "App", "Dlls", sDll), True)
            Next
            ' This library as a plug-in of the engine: its systems are inputs the AI blocks can read.
            File.Copy(Path.Combine(sBin, "OSARMSupport.dll"), Path.Combine(Root, "App", "Plugins", "OSARMSupport.nsl.dll"), True)
            OSUtility.modAppUtils.AppPath = Path.Combine(Root, "App")
            OSUtility.modAppUtils.UserAppPath = Path.Combine(Root, "User")
            EldeLin.modMain.goMouse = New Global.Host.CHostMouse()
            EldeLin.modMain.goProcess = New Global.Host.CHostProcess()
            Call New OSUtility.CUtility().SetDBEngine(New DAO.DBEngine())
            moEngine = New OSVotingEngine.CVotingEngineLib()
            moEngine.InitError(Path.GetTempPath(), "Host.log")
            EldeLin.modOTError.SilentReport = True
            ' The licence object: nothing here answers it, so only what needs no licence is authorized.
            moEngine.Initialize()
            moEngine.InitVotingEngine(OSUtility.modAppUtils.AppPath)
            moEngine.WaitInitVotingEngine()
            ' The host's profile and strategy manager, which the blocks ask about the strategies.
            OSUtility.modUtilityMain.goProfileIni = New OSUtility.CIni(Path.Combine(Root, "User", "Profile.otp"), "Profile")
            OSUtility.modUtilityMain.goVote = New OSVotingEngine.CStrategyManager()
        End SyncLock
    End Sub

End Module
