Imports JungleCore

''' <summary>
''' Orders the projects of the solution (Explorer.ProjectsList, the order SaveSolution writes). The
''' main project stays first, as the explorer takes entry 0 of the list as the main project.
''' </summary>
Public Class SolutionBuildOrder
    Inherits Form

    Private MyExplorer As Explorer
    Private Order As New List(Of String)
    Private Projects As New ListBox With {.Dock = DockStyle.Fill}
    Private WithEvents ButUp As New Button With {.Text = "Up", .Dock = DockStyle.Left}
    Private WithEvents ButDown As New Button With {.Text = "Down", .Dock = DockStyle.Left}
    Private WithEvents ButOk As New Button With {.Text = "OK", .Dock = DockStyle.Right}

    Public Sub New(ByVal Explorer As Explorer)
        MyExplorer = Explorer
        Text = "Solution build order"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(320, 240)
        Dim ButCancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Right, .DialogResult = DialogResult.Cancel}
        Dim Buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 26}
        Buttons.Controls.AddRange({ButOk, ButCancel, ButDown, ButUp})
        Controls.AddRange({Projects, Buttons})
        CancelButton = ButCancel
        ' Entries past the loaded projects may be Nothing after a project was removed.
        If Explorer.ProjectsList IsNot Nothing Then Order.AddRange(Explorer.ProjectsList.Where(Function(P) P IsNot Nothing))
        ShowOrder(0)
    End Sub

    Private Sub ShowOrder(ByVal Selected As Integer)
        Projects.Items.Clear()
        For Each P As String In Order
            Projects.Items.Add(UltraStrings.GetShortFileName(P))
        Next
        If Selected < Projects.Items.Count Then Projects.SelectedIndex = Selected
    End Sub

    Private Sub MoveSelected(ByVal Offset As Integer)
        Dim i As Integer = Projects.SelectedIndex
        ' Entry 0 is the main project: it neither moves nor gets swapped.
        If i < 1 Or i + Offset < 1 Or i + Offset >= Order.Count Then Exit Sub
        Dim P As String = Order(i)
        Order(i) = Order(i + Offset)
        Order(i + Offset) = P
        ShowOrder(i + Offset)
    End Sub

    Private Sub ButUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButUp.Click
        MoveSelected(-1)
    End Sub

    Private Sub ButDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButDown.Click
        MoveSelected(1)
    End Sub

    Private Sub ButOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButOk.Click
        MyExplorer.ProjectsList = Order.ToArray
        MyExplorer.Solution.Modified = True
        DialogResult = DialogResult.OK
    End Sub

End Class
