''' <summary>
''' Runs a wizard that creates a new solution by copying a template folder and renaming its
''' contents. As the user presses Next, the handler reads the template folder, target solution file
''' and project name from the page being left and stores them in fields. On the finish page it
''' builds the solution instead of moving on. Building copies the template into the target file's
''' directory, renames the .jungle file and its layout file, renames the main project through
''' TemplatesAPI, offers to delete build folders, then loads the result through StartUp.Padre.
''' </summary>
Public Class NewSolutionFromTemplate

    Public TemplateSolutionFolder As String
    Private TargetSolutionFileName As String
    Private ProjectName As String

    Public Sub New()
        Font = SystemFonts.MessageBoxFont ' fix to avoid changing the global font by setting the Form.Font
        InitializeComponent()
        Icon = StartUp.Padre.Icon
        WizBrowser.Page = New FirstPage
    End Sub

    Private Sub WizBrowser_CloseRequested(ByVal sender As WizBrowser, ByVal e As System.EventArgs) Handles WizBrowser.CloseRequested
        Close()
    End Sub

    Private Sub WizBrowser_NextRequested(ByVal sender As WizBrowser, ByVal e As System.EventArgs, ByVal nextPage As WizPage) Handles WizBrowser.NextRequested
        ' Each value is read from the page being left, so all three fields are filled only after
        ' the user has passed through every page before FinishPage.
        If TypeOf sender.Page Is SelectTemplatePage Then
            TemplateSolutionFolder = CType(sender.Page, SelectTemplatePage).SelectedTemplateFolder
        End If
        If TypeOf sender.Page Is SolutionDetails Then
            TargetSolutionFileName = CType(sender.Page, SolutionDetails).solutionfilename
        End If
        If TypeOf sender.Page Is ProjectName Then
            ProjectName = CType(sender.Page, ProjectName).EnteredProjectName
        End If

        ' Next on FinishPage creates the solution and closes the wizard instead of moving to
        ' another page.
        If TypeOf sender.Page Is FinishPage Then
            CreateAndLoadSolution()
            Close()
        Else
            WizBrowser.Page = nextPage
        End If
    End Sub

    Private Sub CreateAndLoadSolution()
        Try
            Dim targetdir As String = IO.Path.GetDirectoryName(TargetSolutionFileName)
            ' The template's contents land in the folder of the chosen solution file;
            ' CopyDirectory throws if a file already exists there, which ends creation before any
            ' renaming.
            My.Computer.FileSystem.CopyDirectory(TemplateSolutionFolder, IO.Path.GetDirectoryName(TargetSolutionFileName))
        Catch ex As Exception
            JungleCore.IOUtils.Msg("Could not copy the template files to the desired location. Error: " + ex.Message)
            Return
        End Try

        If Not RenameThings() Then
            JungleCore.IOUtils.Msg("An error prevented the new solution from being created with the given name, at the given location.")
        End If
    End Sub

    Public Function RenameThings() As Boolean
        ' Steps run in order: solution file, then project, then build cleanup, then loading; a
        ' False result from either rename stops before loading.
        If Not RenameSolutionFile() Then Return False
        If Not RenameProjectFile() Then Return False
        CleanBuilds()
        StartUp.Padre.LoadSolution(TargetSolutionFileName)
        Return True
    End Function

    Private Sub CleanBuilds()
        ' Folders anywhere below the solution folder whose names contain ".build" are found.
        Dim buildfolders() As String = IO.Directory.GetDirectories(JungleCore.UltraStrings.GetFolder(TargetSolutionFileName), "*.build*", IO.SearchOption.AllDirectories)
        If Not buildfolders Is Nothing AndAlso buildfolders.Length > 0 Then
            If JungleCore.IOUtils.AskBox("The new solution distination folder has some build folders. Do you want to delete them?") = DialogResult.Yes Then
                For Each bf As String In buildfolders
                    Try
                        StartUp.WriteInConsole(bf, True)
                        My.Computer.FileSystem.DeleteDirectory(bf, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    Catch ex As Exception
                    End Try
                Next
            End If
        End If
    End Sub

    Public Function RenameSolutionFile() As Boolean
        Dim solutiondir As String = JungleCore.UltraStrings.GetFolder(TargetSolutionFileName)
        ' The template folder must hold at least one .jungle file; only the first one returned is
        ' used.
        Dim filesInNewFolder As String() = IO.Directory.GetFiles(TemplateSolutionFolder, "*.jungle")
        Dim templatesol As String = filesInNewFolder(0)
        ' This is where the copied template solution ended up.
        templatesol = solutiondir + IO.Path.GetFileName(templatesol)
        ' If the template file already has the target name, for example Basic.jungle copied to a
        ' target of Basic.jungle, no rename is needed.
        If Not templatesol.Equals(TargetSolutionFileName, StringComparison.InvariantCultureIgnoreCase) Then
            Try
                ' RenameFile takes only the new file name, not a path.
                My.Computer.FileSystem.RenameFile(templatesol, JungleCore.UltraStrings.GetShortFileName(TargetSolutionFileName))
                ' The layout file is renamed alongside so it stays paired with the solution file.
                If IO.File.Exists(templatesol + ".JILayout") = True Then
                    My.Computer.FileSystem.RenameFile(templatesol + ".JILayout", JungleCore.UltraStrings.GetShortFileName(TargetSolutionFileName) + ".JILayout")
                End If
            Catch ex As Exception
                JungleCore.IOUtils.Msg("Could not set the solution name to " + TargetSolutionFileName + " becouse of the following system error:" + " " + ex.Message)
                Return False
            End Try
        End If
        Return True
    End Function

    Public Function RenameProjectFile() As Boolean
        ' Exceptions become False, so the caller shows its general error message.
        Try
            Return TemplatesAPI.RenameMainProject(TargetSolutionFileName, ProjectName, True)
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
