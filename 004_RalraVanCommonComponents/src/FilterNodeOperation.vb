' Tree-list operation that makes every descendant of a visible node visible and expands each
' visible node that has children.
Imports DevExpress.XtraTreeList.Nodes.Operations
Imports DevExpress.XtraTreeList.Nodes
Friend Class FilterNodeOperation
    Inherits TreeListOperation

    Public Sub New()
    End Sub

    Public Overrides Sub Execute(ByVal node As TreeListNode)
        If node.Visible AndAlso node.HasChildren Then
            node.Expand(False)


            For i As Integer = 0 To node.Nodes.Count - 1
                ' The child is shown before recursing because Execute only descends into visible
                ' nodes.
                node.Nodes(i).Visible = True
                Execute(node.Nodes(i))
            Next
            node.Expand(False)
        End If
    End Sub

End Class
