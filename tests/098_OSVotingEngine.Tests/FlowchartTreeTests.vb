''' <summary>
''' The flowchart's strategy tree after a block is dragged away from its parent and dropped clear of every block (which
''' takes it out of the strategy), with the drag state a mouse-down leaves (the block, the parent to its right); and what
''' a paste makes of the clipboard's bytes.
''' </summary>
Public Class FlowchartTreeTests

    Private Shared Sub SetField(ByVal oChart As ctlStrategyFlowChart, ByVal sName As String, ByVal oValue As Object)
        GetType(ctlStrategyFlowChart).GetField(sName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(oChart, oValue)
    End Sub

    ''' <summary>Drops sBlock clear of every block, dragged from the parent sStartParent, and returns the tree's block IDs.</summary>
    Private Shared Function DropClear(ByVal oTree As CVotingTree, ByVal sBlock As String, ByVal sStartParent As String) As String()
        Using oChart As New ctlStrategyFlowChart()
            SetField(oChart, "moTree", oTree)
            SetField(oChart, "msBlockID", sBlock)
            SetField(oChart, "msStartParentBlockID", sStartParent)
            GetType(ctlStrategyFlowChart).GetMethod("MoveTree", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oChart, {oTree.GetTreeCollection()})
        End Using
        Return oTree.GetTreeCollection().Keys.Cast(Of String)().ToArray()
    End Function

    <Fact>
    Public Sub DraggingAParentsFirstInputAwayKeepsItsOtherInputs()
        Dim oVote As New CVotingTree(VotingTests.CreateBlock("CBlockClassicOTVoting"), "Vote", 2)
        oVote.maoTree(0) = New CVotingTree(VotingTests.CreateBlock("CBlockSystemTesting"), "Systems", 0)
        oVote.maoTree(1) = New CVotingTree(VotingTests.CreateBlock("CBlockSystemTesting"), "Side", 0)

        Assert.Equal({"Side", "Vote"}, DropClear(oVote, "Systems", "Vote"))
    End Sub

    <Fact>
    Public Sub DraggingAParentsOnlyInputAwayTakesItOut()
        Dim oVote As New CVotingTree(VotingTests.CreateBlock("CBlockClassicOTVoting"), "Vote", 1)
        oVote.maoTree(0) = New CVotingTree(VotingTests.CreateBlock("CBlockSystemTesting"), "Systems", 0)

        ' No parent to its right was recorded at the mouse-down: the tree that holds the block is its parent.
        Assert.Equal({"Vote"}, DropClear(oVote, "Systems", ""))
    End Sub

    ''' <summary>An object of the test's own, noted as it is made of serialized bytes.</summary>
    <Serializable>
    Private Class CMade
        Friend Shared Made As Boolean
        <Runtime.Serialization.OnDeserialized> Private Sub Done(ByVal oContext As Runtime.Serialization.StreamingContext)
            Made = True
        End Sub
    End Class

    ''' <summary>
    ''' Bytes another program put on the clipboard (a serialized tuple of an object) are refused as they are read: no
    ''' object is made of them.
    ''' </summary>
    <Fact>
    Public Sub PastingAnotherProgramsBytesMakesNoObjectOfThem()
        HostEngine.Bars()
        Dim oStream As New MemoryStream()
        Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(oStream, Tuple.Create(New CMade()))
        Clipboard.SetDataObject(New DataObject("System.Byte[]", oStream.ToArray()))
        Using oChart As New ctlStrategyFlowChart()
            ' The paste fails either way (its error handling lets the error out here); what counts is what it made.
            Try
                oChart.BlockPaste()
            Catch
            End Try
        End Using
        Assert.False(CMade.Made)
    End Sub

End Class
