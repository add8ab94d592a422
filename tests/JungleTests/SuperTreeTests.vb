Imports JungleSuperTree
Imports Xunit

Public Class SuperTreeTests

    Private Class ClickableTree
        Inherits SuperTreeViewer
        Public Sub ClickAt(x As Integer, y As Integer)
            OnMouseClick(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub
    End Class

    <Fact>
    Public Sub ExpanderClicksToggleChildrenAndTextClicksRaiseNodeActionForTheNodeHit()
        Using tree As New ClickableTree With {.Size = New Size(300, 200)}
            Dim a As New SuperTreeNode With {.DisplayName = "A"}, b As New SuperTreeNode With {.DisplayName = "B"}
            Dim child As New SuperTreeNode With {.DisplayName = "A1"}
            a.Nodes.Add(child)
            tree.GetMainNode.Nodes.AddRange({a, b})
            Dim hit As New List(Of SuperTreeNode)
            AddHandler tree.NodeAction, Sub(n, e) hit.Add(n)

            tree.ClickAt(10, 10)   ' expander of A (rows are 21 high, the expander starts at the indent 5)
            Assert.True(a.Expanded)
            tree.ClickAt(60, 30)   ' second row: A's child
            tree.ClickAt(10, 10)   ' collapse A
            Assert.False(a.Expanded)
            tree.ClickAt(60, 30)   ' second row is now B
            Assert.Equal({child, b}, hit)
            Assert.Same(b, tree.SelectedNode)
        End Using
    End Sub

End Class
