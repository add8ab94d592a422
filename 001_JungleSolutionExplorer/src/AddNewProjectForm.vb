Imports JungleCore

''' <summary>
''' Asks the name and the folder of a new project of a solution. The project gets a subfolder of
''' its own name in that folder. ProjectName stays empty when the dialog is cancelled.
''' </summary>
Public Class AddNewProjectForm
    Inherits Form

    Public Property Solution As SolutionManager
    Public Property ProjectName As String = ""
    Public Property ProjectLocation As String = ""

    Private TxtName As New TextBox With {.Dock = DockStyle.Top}
    Private TxtFolder As New TextBox With {.Dock = DockStyle.Top}
    Private WithEvents ButBrowse As New Button With {.Text = "Browse...", .Dock = DockStyle.Top}
    Private WithEvents ButOk As New Button With {.Text = "OK", .Dock = DockStyle.Right}

    Public Sub New()
        Text = "Add a new project"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 130)
        Dim ButCancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Right, .DialogResult = DialogResult.Cancel}
        Dim Buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 26}
        Buttons.Controls.AddRange({ButOk, ButCancel})
        Controls.AddRange({Buttons, ButBrowse, TxtFolder, New Label With {.Text = "Folder:", .Dock = DockStyle.Top},
                           TxtName, New Label With {.Text = "Project name:", .Dock = DockStyle.Top}})
        AcceptButton = ButOk
        CancelButton = ButCancel
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If Solution IsNot Nothing Then TxtFolder.Text = UltraStrings.GetFolder(Solution.SolutionFilename)
        MyBase.OnLoad(e)
    End Sub

    Private Sub ButBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButBrowse.Click
        Dim Fbd As New FolderBrowserDialog With {.SelectedPath = TxtFolder.Text}
        If Fbd.ShowDialog(Me) = DialogResult.OK Then TxtFolder.Text = Fbd.SelectedPath
    End Sub

    Private Sub ButOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButOk.Click
        Dim Name As String = UltraStrings.MTrim(TxtName.Text)
        Dim Folder As String = UltraStrings.MTrim(TxtFolder.Text)
        If Not UltraStrings.IsValidFileName(Name, True) Or Folder = "" Then
            IOUtils.Msg("Type a valid project name and folder.")
            Exit Sub
        End If
        ' SolutionManager.CreateNewProject appends file names to the location, so it ends with "\";
        ' the explorer writes every path with "\".
        If Not (Folder.EndsWith("\") Or Folder.EndsWith("/")) Then Folder &= "\"
        ProjectName = Name
        ProjectLocation = (Folder & Name & "\").Replace("/", "\")
        DialogResult = DialogResult.OK
    End Sub

End Class
