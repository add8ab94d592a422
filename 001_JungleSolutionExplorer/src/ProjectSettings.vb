''' <summary>
''' The options panel of a project: its version fields and its pre-build commands, edited in place
''' on the JiProj, so the next save of the solution writes them to the .jiproj file.
''' </summary>
Public Class ProjectSettings
    Inherits UserControl

    Public Sub New(ByVal Project As JiProj)
        ' Rows are added through the button: Mono's DataGridView throws when the user's new row of a
        ' bound list is committed. Rows are removed with the Delete key.
        Dim Rows As New BindingSource(Project.PreBuildCommands, "")
        Dim Commands As New DataGridView With {.Dock = DockStyle.Fill, .DataSource = Rows, .AllowUserToAddRows = False}
        Dim AddCommand As New Button With {.Text = "Add a pre-build command", .Dock = DockStyle.Top}
        AddHandler AddCommand.Click, Sub() Rows.AddNew()
        Dim Version As New PropertyGrid With {.Dock = DockStyle.Top, .Height = 180,
            .ToolbarVisible = False, .SelectedObject = Project.Version}
        ' Docking takes the last added control first, so the labels and the grid stack from the top.
        Controls.AddRange({Commands, AddCommand, New Label With {.Text = "Pre-build commands", .Dock = DockStyle.Top},
                           Version, New Label With {.Text = "Version", .Dock = DockStyle.Top}})
    End Sub

End Class
