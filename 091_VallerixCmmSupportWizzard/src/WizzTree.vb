''' <summary>
''' The wizard's page list: one node per visible page, in key order. Choosing a node raises
''' NodeSelected with the page key; SetNode only marks the shown page.
''' </summary>
Public Class WizzTree
    Inherits UserControl

    Public Event NodeSelected(ByVal key As String)

    Private WithEvents tree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False, .BorderStyle = BorderStyle.None}
    Private setting As Boolean

    Public Sub New()
        Controls.Add(tree)
    End Sub

    Public Sub AddNode(ByVal key As Integer, ByVal title As String)
        If tree.Nodes.ContainsKey(CStr(key)) Then Return
        Dim i As Integer = 0
        While i < tree.Nodes.Count AndAlso CInt(tree.Nodes(i).Name) < key
            i += 1
        End While
        tree.Nodes.Insert(i, CStr(key), title)
    End Sub

    Public Sub RemoveNode(ByVal key As Integer)
        tree.Nodes.RemoveByKey(CStr(key))
    End Sub

    Public Sub SetNode(ByVal key As Integer)
        Dim n() As TreeNode = tree.Nodes.Find(CStr(key), False)
        setting = True
        If n.Length > 0 Then tree.SelectedNode = n(0)
        setting = False
    End Sub

    Private Sub tree_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tree.AfterSelect
        If Not setting Then RaiseEvent NodeSelected(e.Node.Name)
    End Sub
End Class
