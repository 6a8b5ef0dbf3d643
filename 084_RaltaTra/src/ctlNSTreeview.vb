''' <summary>
''' The scan-list tree of ctlLanraFen: a TreeView of folder and list nodes whose list nodes carry a check box
''' (checked, unchecked or locked for always-analyzed lists) and show their symbol count.
''' </summary>
Public Class ctlNSTreeview
    Inherits UserControl

    Public Event CheckBoxStateChange(ByVal oNodeSymbolList As CNSTreeNodeSymbolList)

    Private WithEvents moTree As TreeView
    Private mbLoadingTreeview As Boolean
    Private mbTriStateEnabled As Boolean
    Private mbSettingState As Boolean

    Public Sub New()
        moTree = New TreeView
        moTree.Dock = DockStyle.Fill
        moTree.CheckBoxes = True
        moTree.HideSelection = False
        Controls.Add(moTree)
    End Sub

    Public ReadOnly Property TreeView() As TreeView
        Get
            Return moTree
        End Get
    End Property

    Public ReadOnly Property Nodes() As TreeNodeCollection
        Get
            Return moTree.Nodes
        End Get
    End Property

    Public Property SelectedNode() As TreeNode
        Get
            Return moTree.SelectedNode
        End Get
        Set(ByVal value As TreeNode)
            moTree.SelectedNode = value
        End Set
    End Property

    ''' <summary>While True, check changes made by the code raise no CheckBoxStateChange.</summary>
    Public Property LoadingTreeview() As Boolean
        Get
            Return mbLoadingTreeview
        End Get
        Set(ByVal value As Boolean)
            mbLoadingTreeview = value
        End Set
    End Property

    Public Property TriStateEnabled() As Boolean
        Get
            Return mbTriStateEnabled
        End Get
        Set(ByVal value As Boolean)
            mbTriStateEnabled = value
        End Set
    End Property

    ''' <summary>Sets a node's check box state and shows it (a locked box shows checked).</summary>
    Public Sub SetTreeNodeState(ByVal oNode As TreeNode, ByVal nState As enuCheckBoxState)
        mbSettingState = True
        Try
            If TypeOf oNode Is CNSTreeNodeBase Then CType(oNode, CNSTreeNodeBase).CheckBoxState = nState
            oNode.Checked = (nState = enuCheckBoxState.enuChecked OrElse nState = enuCheckBoxState.enuLocked)
        Finally
            mbSettingState = False
        End Try
    End Sub

    Private Sub moTree_BeforeCheck(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles moTree.BeforeCheck
        If mbSettingState Then Exit Sub
        Dim oNode As CNSTreeNodeBase = TryCast(e.Node, CNSTreeNodeBase)
        ' Folders and locked lists keep their box as it is.
        If oNode Is Nothing OrElse oNode.CheckBoxState = enuCheckBoxState.enuNone OrElse oNode.CheckBoxState = enuCheckBoxState.enuLocked Then e.Cancel = True
    End Sub

    Private Sub moTree_AfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles moTree.AfterCheck
        If mbSettingState Then Exit Sub
        Dim oNode As CNSTreeNodeSymbolList = TryCast(e.Node, CNSTreeNodeSymbolList)
        If oNode Is Nothing Then Exit Sub
        oNode.CheckBoxState = CType(IIf(oNode.Checked, enuCheckBoxState.enuChecked, enuCheckBoxState.enuUnchecked), enuCheckBoxState)
        If Not mbLoadingTreeview Then RaiseEvent CheckBoxStateChange(oNode)
    End Sub

    ''' <summary>Shows each list node's name with its symbol count.</summary>
    Public Sub RefreshSymbolCount(ByVal bAnalyzedOnly As Boolean)
        RefreshNodes(moTree.Nodes, bAnalyzedOnly)
    End Sub

    Private Sub RefreshNodes(ByVal colNodes As TreeNodeCollection, ByVal bAnalyzedOnly As Boolean)
        For Each oNode As TreeNode In colNodes
            If TypeOf oNode Is CNSTreeNodeSymbolList Then RefreshNode(CType(oNode, CNSTreeNodeSymbolList), bAnalyzedOnly)
            RefreshNodes(oNode.Nodes, bAnalyzedOnly)
        Next
    End Sub

    Private Sub RefreshNode(ByVal oNode As CNSTreeNodeSymbolList, ByVal bAnalyzedOnly As Boolean)
        If bAnalyzedOnly AndAlso Not oNode.Checked Then Exit Sub
        Dim oList As CSymbolList = oNode.SymbolList
        If oList IsNot Nothing Then oNode.Text = oList.ListName & " " & oList.CountText
    End Sub

    Public Sub RefreshSelectedSymbolCount(ByVal bAnalyzedOnly As Boolean, ByVal bWithChildren As Boolean)
        Dim oNode As CNSTreeNodeSymbolList = TryCast(moTree.SelectedNode, CNSTreeNodeSymbolList)
        If oNode Is Nothing Then Exit Sub
        RefreshNode(oNode, bAnalyzedOnly)
        If bWithChildren Then RefreshNodes(oNode.Nodes, bAnalyzedOnly)
    End Sub

    ''' <summary>Selects the top-level node nIndex (if the selection is not already below it) and scrolls it into view.</summary>
    Public Sub EnsureSelectedNodeVisible(ByVal nIndex As Integer)
        If moTree.SelectedNode Is Nothing AndAlso nIndex >= 0 AndAlso nIndex < moTree.Nodes.Count Then moTree.SelectedNode = moTree.Nodes(nIndex)
        If moTree.SelectedNode IsNot Nothing Then moTree.SelectedNode.EnsureVisible()
    End Sub

    Public Sub RemoveSelectedNode()
        If moTree.SelectedNode IsNot Nothing Then moTree.SelectedNode.Remove()
    End Sub

    Public Sub ResetTreeview()
        moTree.Nodes.Clear()
    End Sub
End Class
