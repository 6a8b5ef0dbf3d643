''' <summary>
''' 102's classes with code are built once: its library entry CBaseLib in EldeLin, its broker model
''' in 022_OTBase2021 (whose other jobs tests/022_OTBase2021.Tests runs). Tested here: the library
''' entry the host calls first, and the futures investment of the position P/L utilities.
''' </summary>
Public Class BaseLibAndInvestmentTests

    Private Class CPlottable
        Inherits CPlottableBase
    End Class

    Private Shared ReadOnly moCreated As New CPlottable

    Private Shared Function CreateByName(ByVal sProgId As String) As CPlottableBase
        Return If(sProgId = "OSStops.CStops_FixedLoss", moCreated, Nothing)
    End Function

    Private Shared Function LoadBlock(ByVal oPlottable As CPlottableBase) As CPlottableBase
        Return oPlottable
    End Function

    ''' <summary>
    ''' The host starts EldeLin's log, hands over its mouse, process status and plug-in factories,
    ''' then asks after the errors EldeLin logged: a log line whose format wants two values but gets
    ''' one is such an error, and once its type is filtered it is no longer logged.
    ''' </summary>
    <Fact>
    Public Sub TheHostStartsTheLogAndReadsAndFiltersTheLibrarysErrors()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "otbase2020_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Dim oMouse As New Host.CHostMouse, oProcess As New Host.CHostProcess
        Dim oLib As New CBaseLib
        Dim bSilent As Boolean = modOTError.SilentReport
        modOTError.SilentReport = True
        Try
            oLib.InitError(sDir, "sdk.log", oMouse, oProcess)
            oLib.InitSDK(AddressOf CreateByName, AddressOf LoadBlock)
            oLib.ResetError()
            oLib.ResetTaskError()
            Assert.Same(oMouse, modMain.goMouse)
            Assert.Same(oProcess, modMain.goProcess)
            Assert.Same(moCreated, modMain.gdelLoadPlottableStrategyBlock(modMain.gdelCreatePlottable("OSStops.CStops_FixedLoss")))

            modOTError.Log("{0} of {1} symbols scanned", 40)
            Dim sError As String = "none"
            Assert.True(oLib.ErrorOccurred())
            Assert.True(oLib.TaskErrorOccurred(sError))
            Assert.Contains("Index (zero based)", sError)
            Assert.Contains("Error", File.ReadAllText(sDir & "\" & "sdk.log"))

            oLib.ResetError()
            oLib.ResetTaskError()
            sError = "none"
            Assert.False(oLib.ErrorOccurred())
            Assert.False(oLib.TaskErrorOccurred(sError))
            Assert.Equal("none", sError)

            oLib.AddFilterException("FormatException")
            Dim nLength As Long = New FileInfo(sDir & "\" & "sdk.log").Length
            modOTError.Log("{0} of {1} symbols scanned", 40)
            Assert.False(oLib.ErrorOccurred())
            Assert.False(oLib.TaskErrorOccurred(sError))
            Assert.Equal(nLength, New FileInfo(sDir & "\" & "sdk.log").Length)
        Finally
            modOTError.SilentReport = bSilent
        End Try
    End Sub

    ''' <summary>
    ''' The money a futures position ties up: its open P/L plus the margin of each contract; a short
    ''' one's margin is counted against it. Long 2 from 100 to 101 at 50 a point with 5000 margin:
    ''' 100 + 10000. Short 2 from 100 to 99: 100 - 10000.
    ''' </summary>
    <Fact>
    Public Sub AFuturesPositionTiesUpItsOpenPLAndTheMarginOfEachContract()
        Assert.Equal(10100.0, OTBase2021.CPositionUtils.CalcFuturesInvestment(2, 101, 100, 5000, 50))
        Assert.Equal(-9900.0, OTBase2021.CPositionUtils.CalcFuturesInvestment(-2, 99, 100, 5000, 50))
        Assert.Equal(4850.0, OTBase2021.CPositionUtils.CalcFuturesInvestment(1, 97, 100, 5000, 50))
    End Sub

    ''' <summary>
    ''' A tick finer than 0.0001 prints in exponent form ("5E-07"); the price still snaps to it.
    ''' </summary>
    <Fact>
    Public Sub APriceSnapsToATickFinerThanATenThousandth()
        Assert.Equal(0.0012345, modBrokerSDK.RoundPrice(0.0012343, 0.0000005))
    End Sub

End Class
