Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' The orders (stops) block added to a new strategy, as the classic vote, advisor filtering, systems and filter blocks make
''' it: its default entry rules (from the "Highest High Price" indicator), its stops (from the stops library, "Fixed Loss
''' Stop" and "Eights Stop" enabled), then a copy of the block as the flowchart copies it.
''' </summary>
Public Class StopsBlockTests

    <Fact>
    Public Sub StopsBlockWritesItsDefaultsIntoANewStrategyAndCopies()
        HostEngine.Bars()
        ' The host's strategy manager, which the block asks whether its strategy is an AI strategy.
        If OSUtility.modUtilityMain.goVote Is Nothing Then OSUtility.modUtilityMain.goVote = New CStrategyManager()
        Dim sStrategy As String = Path.Combine(HostEngine.Root, "Stops.ots")
        Dim oBlock As CStrategyBlockBase = VotingTests.CreateBlock("CBlockStops")
        oBlock.UniqueID = "S1"
        Call New OSUtility.CIni(sStrategy, "S1").Dispose()
        oBlock.LoadSettings(sStrategy, "", "", "")

        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Dim dtEntry As DataTable = oConn.GetDataTable("SELECT * FROM [S1_EntryParameters] ORDER BY [Parameter]", "S1_EntryParameters")
            Assert.Equal({"TimeBoundary", "TimeBoundary", "Highest High Price", "Highest High Price"}, dtEntry.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("EntryRule"))).ToArray())
            Assert.Equal({"Minutes After Open", "Minutes Before Close", "Periods", "Time Limit"}, dtEntry.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ParameterName"))).ToArray())
            Dim dtStops As DataTable = oConn.GetDataTable("SELECT * FROM [S1_Stops] WHERE [Enabled] <> 0 ORDER BY [Stop]", "S1_Stops")
            Assert.Equal({"Eights Stop", "Fixed Loss Stop"}, dtStops.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Stop"))).ToArray())
            ' Every parameter row belongs to a stop of the block (the conversions of old strategies add none of their own).
            Assert.Equal(0, oConn.GetDataTable("SELECT * FROM [S1_Parameters] WHERE [Stop] NOT IN (SELECT [Stop] FROM [S1_Stops])", "S1_Parameters").Rows.Count)
        End Using

        ' The copy is made from the tables and settings the block holds.
        Dim oFormatter As New BinaryFormatter()
        Using oStream As New MemoryStream()
            oFormatter.Serialize(oStream, oBlock)
            oStream.Position = 0
            Assert.IsType(Of CBlockStops)(oFormatter.Deserialize(oStream))
        End Using
    End Sub

End Class
