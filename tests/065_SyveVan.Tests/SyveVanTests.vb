''' <summary>
''' SyveVan's library entry, CBaseLib, which the host calls first; it works on EldeLin's error module and globals.
''' </summary>
Public Class SyveVanTests

    ''' <summary>
    ''' Each call makes a new empty folder under the temp path, named with a GUID, so every test
    ''' writes a log file that no other test touches.
    ''' </summary>
    Private Shared Function NewLogFolder() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "syvevan_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ''' <summary>
    ''' The test only checks that InitSDK keeps a delegate to this method; nothing in this file
    ''' calls it.
    ''' </summary>
    Private Shared Function CreateByName(ByVal sProgId As String) As CPlottableBase
        Return Nothing
    End Function

    <Fact>
    Public Sub InitErrorStartsTheLogAndKeepsTheHostObjectsForTheLibraries()
        Dim sDir As String = NewLogFolder()
        Dim oMouse As New Host.CHostMouse
        Dim oProcess As New Host.CHostProcess
        Dim oLib As New CBaseLib

        ' InitError has to come first: the Log call below writes into the file named here in sDir,
        ' and the assertion reads that file back.
        oLib.InitError(sDir, "syvevan.log", oMouse, oProcess)
        oLib.InitSDK(AddressOf CreateByName)
        modOTError.Log("SyveVan loaded {0} plottables", 2)

        ' The log file is path & "\" & name, as modOTError builds it.
        Assert.Contains("SyveVan loaded 2 plottables", File.ReadAllText(sDir & "\" & "syvevan.log"))
        Assert.Same(oMouse, EldeLin.modMain.goMouse)
        Assert.Same(oProcess, EldeLin.modMain.goProcess)
        ' Delegate equality compares the method and its target, so a new delegate over the same
        ' Shared method equals the one InitSDK stored.
        Assert.Equal(New modMain.DelegateCreatePlottable(AddressOf CreateByName), EldeLin.modMain.gdelCreatePlottable)
    End Sub

    <Fact>
    Public Sub TestErrorHandlingRaisesMinusOneWhenSolvedAndMinusTwoOtherwise()
        Dim oLib As New CBaseLib
        Dim nSolved, nOpen As Integer
        Dim sSource As String = ""
        Try
            oLib.TestErrorHandling(True)
        Catch ex As Exception
            ' Inside a Catch, VB's Err object holds the caught exception, so Err.Number and
            ' Err.Source give back what TestErrorHandling raised.
            nSolved = Err.Number
            sSource = Err.Source
        End Try
        Try
            oLib.TestErrorHandling(False)
        Catch ex As Exception
            nOpen = Err.Number
        End Try
        Assert.Equal(-1, nSolved)
        Assert.Equal(-2, nOpen)
        Assert.Equal("CSystemsLib.TestErrorHandling", sSource)
    End Sub

    <Fact>
    Public Sub ErrorStateIsTheLibrarysOwnAndResetClearsIt()
        Dim sDir As String = NewLogFolder()
        Dim oLib As New CBaseLib
        oLib.InitError(sDir, "state.log", New Host.CHostMouse, New Host.CHostProcess)
        ' modOTError is called through its module name, so its state is shared; resetting it here
        ' keeps errors from earlier tests out of the checks below.
        oLib.ResetError()

        ' An error logged by another assembly (here the tests) is kept under that assembly, not SyveVan.
        Dim oEx As New InvalidOperationException("quote feed lost")
        LogError(oEx, 7, "quote feed lost", True, True)
        Assert.True(modOTError.ErrorOccurred())
        Assert.False(oLib.ErrorOccurred())
        Assert.Contains("Error 7: quote feed lost.", File.ReadAllText(sDir & "\" & "state.log"))
        ' Clears the module's error state that LogError set, so the next test starts with no error
        ' recorded.
        modOTError.ResetError()
        Assert.False(modOTError.ErrorOccurred())
    End Sub

    <Fact>
    Public Sub AConfigurationAttributeKeepsItsIdAndNameThroughSerialization()
        Dim oFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Using oStream As New MemoryStream()
            oFormatter.Serialize(oStream, New OTConfigurationAttribute("B1", "Voting"))
            ' The stream has to be rewound after Serialize, or Deserialize would start reading at
            ' its end.
            oStream.Position = 0
            Dim oCopy As OTConfigurationAttribute = CType(oFormatter.Deserialize(oStream), OTConfigurationAttribute)
            Assert.Equal("B1", oCopy.Id)
            Assert.Equal("Voting", oCopy.Name)
        End Using
    End Sub

End Class
