''' <summary>
''' The options panel of a project: its version fields and its pre-build commands, edited in place
''' on the JiProj, so the next save of the solution writes them to the .jiproj file.
''' </summary>
Public Class ProjectSettings
    Inherits UserControl

    Public Sub New(ByVal Project As JiProj)
        Dim Commands As New DataGridView With {.Dock = DockStyle.Fill,
            .DataSource = New BindingSource(Project.PreBuildCommands, "")}
        Dim Version As New PropertyGrid With {.Dock = DockStyle.Top, .Height = 180,
            .ToolbarVisible = False, .SelectedObject = Project.Version}
        ' Docking takes the last added control first, so the labels and the grid stack from the top.
        Controls.AddRange({Commands, New Label With {.Text = "Pre-build commands", .Dock = DockStyle.Top},
                           Version, New Label With {.Text = "Version", .Dock = DockStyle.Top}})
    End Sub

End Class
