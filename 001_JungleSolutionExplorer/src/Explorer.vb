' A user control that shows a solution as a tree of projects, folders and files, and turns tree
' gestures into disk changes and events for its host. These gestures are label edits, context-menu
' commands, toolbar buttons, double-clicks and drag and drop. The tree is kept through the
' SolutionManager in Solution, and many Solution events are re-raised unchanged under this
' control's own event names. A node's kind is read from its ImageIndex or SelectedImageIndex
' against CustomImageList.ImageType. A file node drawn with SolutionManager.UnselectedFont is on
' disk but not part of its project. ProjectsList holds the project file paths in solution order,
' and MnuMainProj treats slot 0 as the main project. Sorting after renames is deferred through
' IntTimer, so RequestSort can be called freely.
Imports JungleCore
Imports JungleCore.CoreCompiler
Imports System.Runtime.InteropServices

Public Class Explorer

    ''' <summary>
    ''' ANSI entry point of the Win32 message call; in this class it is called only from
    ''' Arbol_DragOver, to scroll the tree while a drag hovers near its top or bottom edge.
    ''' </summary>
    <DllImport("user32", EntryPoint:="SendMessageA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    ''' <summary>
    ''' Passed to BeforeAddNewFile handlers before CreateNewFile, MnuAddFile or MnuAddThisFile touch
    ''' the disk or the tree; any handler that sets Cancel to True stops the operation, and with no
    ''' handlers it stays False and the operation goes ahead.
    ''' </summary>
    Public Class CancelableEvent
        Public Property Cancel As Boolean = False
    End Class

    ''' <summary>
    ''' Raised from Explorer_VisibleChanged with ToolBar1, so the host can skin the toolbar whenever
    ''' the control is shown or hidden.
    ''' </summary>
    Public Event RequestToolbarSkin(ByVal Barra As TD.SandBar.ToolBar)

    ''' <summary>
    ''' Raised by RefreshCreateNewFile with an empty root node; handlers add a two-level tree of
    ''' menu names and template entries to it.
    ''' </summary>
    Public Event RequestCreateNewFileFillMenu(menuItem As JungleSuperTree.SuperTreeNode)
    ''' <summary>
    ''' Created in New with this control as its owner; its events are caught by the Solution_*
    ''' handlers below.
    ''' </summary>
    Public WithEvents Solution As SolutionManager
    ''' <summary>
    ''' Project file paths of the form folder + project name + ".jiproj". Rename and remove match
    ''' entries by exact string, and MnuMainProj matches them ignoring case. Code that uses UBound
    ''' on it needs the array to be non-Nothing.
    ''' </summary>
    Public ProjectsList() As String
    ''' <summary>
    ''' A handler sets CancelLoad to True when the document can't be loaded; AddFileToNode then
    ''' reports a misconfiguration and adds no node.
    ''' </summary>
    Public Event RequestLoadFile(Doc As Document, ByRef CancelLoad As Boolean)

    ''' <summary>
    ''' Raised with a Document that carries only its Filename, after a file is added or renamed, so
    ''' the host can refresh the definitions it keeps for that file.
    ''' </summary>
    Public Event RequestInternalDefs(doc As Document)
    Public Event RequestShowFile(Filename As String, IsExternal As Boolean)
    Public Event RequestFillDoc(Doc As Document)
    Public Event SolutionSaved()
    Public Event ProjectSaved(Filename As String)
    Public Event RequestSaveSolution()
    Public Event RequestDirectCloseSolutionFiles()
    Public Event RequestFillCompilerOptions(ByVal Ev As CompilerOptionsRequester)
    Public Event RequestSetCompilerConfiguration(ByVal Doc As Document, ByVal CompilerConfig As CompilerConfiguration)
    Public Event RefreshCompiler()
    Public Event RequestFolderNameChanged(ByVal OldName As String, ByVal NewName As String)
    ''' <summary>
    ''' StandAlone is True when the renamed node is drawn in the unselected font, that is, when the
    ''' file is on disk but not part of the project.
    ''' </summary>
    Public Event NotifyRenameFile(ByVal OldName As String, ByVal NewName As String,
                                  ByVal StandAlone As Boolean)
    Public Event RequestBeforeDeleteFile(ByVal Filename As String)
    ''' <summary>
    ''' Raised by a tree drag and drop with the file's old and new full paths, before the node is
    ''' moved in the tree.
    ''' </summary>
    Public Event RequestSaveDocMoved(ByVal oldfilename As String, ByVal newfilename As String)
    Public Event LoadSolution()
    Public Event RequestMakeStandAlone(ByVal Filename As String)
    Public Event NotifyFilesNotFound(ByVal ProjectName As String, ByVal Files As List(Of String))
    ''' <summary>
    ''' In the rename path the identifier is the full path of a project's entry-point file, so
    ''' renaming that file removes the old cluster and creates a new one.
    ''' </summary>
    Public Event NewCompilationCluster(ByVal Identifier As String)
    Public Event DeleteCompilationCluster(ByVal Identifier As String)

    ''' <summary>
    ''' Solution is built only after InitializeComponent, since it receives this control and the
    ''' tree that InitializeComponent creates.
    ''' </summary>
    Public Sub New()


        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Solution = New SolutionManager(Me)
        ' Once this sorter is set, every SolutionTree.Sort call in this class orders nodes with
        ' it.
        SolutionTree.TreeViewNodeSorter = New TreeViewNodeSorter
    End Sub

    ''' <summary>
    ''' Returns the disk locations of all entry-point file nodes in the solution. Each path is
    ''' returned as GetNodeLocationInDisk gives it, without the trailing-backslash trim that
    ''' NodeDoubleClick applies.
    ''' </summary>
    Public Function ListMainFiles() As List(Of String)
        Dim mainFiles As New List(Of String)
        Dim allNodes = Solution.GenerateFullNodesList
        For Each node In allNodes
            If node.SelectedImageIndex = CustomImageList.ImageType.MainSourceFile Then
                mainFiles.Add(Solution.GetNodeLocationInDisk(node))
            End If
        Next
        Return mainFiles
    End Function
    ''' <summary>
    ''' Any exception from a skinning handler is swallowed, so a failed skin never stops the control
    ''' from being shown.
    ''' </summary>
    Private Sub Explorer_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try
            RaiseEvent RequestToolbarSkin(ToolBar1)
        Catch

        End Try


    End Sub

    Public Event LoadSolutionEnd(ByVal HasError As Boolean)
    Public Event FileChangedOnDisk(ByVal sender As ProjectManagement, ByVal e As System.IO.FileSystemEventArgs)

    ''' <summary>
    ''' The Solution_* handlers from here on pass Solution's events to this control's own listeners
    ''' with the same arguments.
    ''' </summary>
    Private Sub Solution_FileChangedOnDisk(ByVal sender As ProjectManagement, ByVal e As System.IO.FileSystemEventArgs) Handles Solution.FileChangedOnDisk
        RaiseEvent FileChangedOnDisk(sender, e)
    End Sub

    Private Sub Solution_LoadSolutionEnd(ByVal HasError As Boolean) Handles Solution.LoadSolutionEnd
        RaiseEvent LoadSolutionEnd(HasError)
    End Sub

    Private Sub Solution_NotifyFilesNotFound(ByVal Projectname As String, ByVal files As List(Of String)) Handles Solution.NotifyFilesNotFound
        RaiseEvent NotifyFilesNotFound(Projectname, files)
    End Sub

    Private Sub Solution_RefreshCompiler() Handles Solution.RefreshCompiler
        RaiseEvent RefreshCompiler()
    End Sub

    ''' <summary>
    ''' The event's ByRef argument is passed through, so a Cancel value set by the host's handler
    ''' reaches SolutionManager.
    ''' </summary>
    Private Sub Solution_LoadFile(ByVal Doc As Document, ByRef Cancel As Boolean) Handles Solution.RequestLoadFile
        RaiseEvent RequestLoadFile(Doc, Cancel)
    End Sub

    ''' <summary>
    ''' Commits a tree label edit as a rename on disk, and the node kind picks the branch: project,
    ''' folder, or source file. A Label of Nothing means the edit was dropped without a new value,
    ''' and nothing happens. An empty label is refused.
    ''' </summary>
    Private Sub SolutionTree_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles SolutionTree.AfterLabelEdit
        Dim label As String = e.Label
        Dim node As TreeNode = e.Node
        Dim i As Integer
        If Not e.Label Is Nothing Then
            If e.Label = "" Then
                e.CancelEdit = True
                Exit Sub
            End If
            ' The edit starts out cancelled, so every early Exit Sub keeps the old text; only a
            ' successful project or folder rename sets CancelEdit back to False.
            e.CancelEdit = True
            ' Cleared because a rename can change which path the cached main file would resolve
            ' to.
            Solution.mainFileCache = ""
            If node.ImageIndex = CustomImageList.ImageType.MainProject Or node.ImageIndex = CustomImageList.ImageType.Project Then
                ' For a project whose location is C:\Sol\App\ and whose text is App, the old file
                ' is C:\Sol\App\App.jiproj, and a new name of Core gives C:\Sol\App\Core.jiproj in
                ' the same folder.
                Dim OldFileName As String = Solution.GetNodeLocationInDisk(node) & node.Text & ".jiproj"
                Dim NewFileName As String = Solution.GetNodeLocationInDisk(node) & label & ".jiproj"
                If IO.File.Exists(NewFileName) Then
                    IOUtils.Msg("There's already a project with the same name at the same disk location. Rename operation was not canceled.")
                    Exit Sub
                End If
                If Not UltraStrings.IsValidFileName(label, True) Then
                    IOUtils.Msg("The project name is not valid.")
                    Exit Sub
                End If
                ' Updates the matching ProjectsList entry in place, so the solution save below
                ' lists the new project file.
                For i = 0 To UBound(ProjectsList)
                    If ProjectsList(i) = OldFileName Then
                        ProjectsList(i) = NewFileName
                    End If
                Next
                node.Text = label

                ' The save runs after node.Text has changed and before the old file is deleted;
                ' the catch message below depends on the project already existing under its new
                ' name.
                Solution.SaveSolution()
                Dim proj = TryCast(node.Tag, ProjectManagement)
                If proj IsNot Nothing Then
                    proj.ProjectName = label
                End If
                Try
                    ' The old project file and its ".JIPO" companion are deleted only when the two
                    ' paths differ, so that a rename that keeps the same file name doesn't delete
                    ' the file just saved.
                    If Not UltraStrings.StrEquals(OldFileName, NewFileName, -1) Then
                        Kill(OldFileName)
                        If IO.File.Exists(OldFileName & ".JIPO") Then Kill(OldFileName & ".JIPO")
                    End If

                Catch ex As Exception
                    IOUtils.Msg(OldFileName & " could not be renamed. A copy of the projct with the new name has been created instead.")
                End Try
                ' Lets the TreeView commit the typed label, which here equals node.Text.
                e.CancelEdit = False
                RequestSort()
                Solution.Modified = True
            ElseIf node.ImageIndex = CustomImageList.ImageType.Folder Then
                ' OldLocation ends in a backslash. With OldLocation C:\Sol\App\Src\ and label Lib,
                ' the trimmed path is C:\Sol\App\Src, and GetFolder of it followed by the label
                ' gives C:\Sol\App\Lib\.
                Dim OldLocation As String = Solution.GetNodeLocationInDisk(node)
                Dim NewLocation As String = Solution.GetNodeLocationInDisk(node)
                NewLocation = Strings.Left(OldLocation, Len(OldLocation) - 1)
                NewLocation = UltraStrings.GetFolder(NewLocation) & label & "\"
                Try
                    ' RenameDirectory takes only the new folder name, not a full path.
                    FileIO.FileSystem.RenameDirectory(OldLocation, label)
                    node.Text = label
                    e.CancelEdit = False
                    Dim AllSubNodes = Solution.GenerateFullNodesList()
                    Dim CurNode As TreeNode
                    ' Node Names hold disk paths, so every node under the old folder gets its
                    ' prefix replaced. For example, C:\Sol\App\Src\a.txt becomes
                    ' C:\Sol\App\Lib\a.txt, because Mid keeps everything after the old prefix.
                    For Each CurNode In AllSubNodes
                        If UltraStrings.Begins(CurNode.Name, OldLocation) Then
                            CurNode.Name = NewLocation & Mid(CurNode.Name, Len(OldLocation) + 1)
                        End If
                    Next
                    ' Raised only after the node names are rewritten, so handlers see the tree and
                    ' the disk in agreement.
                    RaiseEvent RequestFolderNameChanged(OldLocation, NewLocation)
                    Solution.Modified = True
                Catch ex As Exception
                    ' Solution is marked modified even when the rename fails, and the exception
                    ' text is shown as is.
                    Solution.Modified = True
                    IOUtils.Msg(ex.Message)
                    Exit Sub
                End Try
                RequestSort()
            ElseIf node.ImageIndex = CustomImageList.ImageType.SourceFile Or
                node.ImageIndex = CustomImageList.ImageType.MainSourceFile Then
                ' A file node's location ends in a backslash, which is trimmed here to give the
                ' file path.
                Dim OldLocation As String = Solution.GetNodeLocationInDisk(node)
                OldLocation = Strings.Left(OldLocation, Len(OldLocation) - 1)
                Dim NewLocation As String = UltraStrings.GetFolder(OldLocation) & label
                Dim FileExt As String = IO.Path.GetExtension(OldLocation)
                If Not FileExt = "" AndAlso Not label.Contains(".") Then
                    label = label & FileExt
                    NewLocation = UltraStrings.GetFolder(OldLocation) & label
                End If
                ' Dots are turned into underscores before the check, so the validator sees the
                ' extension's dot as an ordinary character.
                If Not UltraStrings.IsValidFileName(label.Replace(".", "_"), False) Then
                    IOUtils.Msg("New file name is not valid.")
                    Exit Sub
                End If
                ' A rename that changes only letter case gets its own branch, because File.Exists
                ' on the new path would find the file itself and refuse the rename.
                If OldLocation.Equals(NewLocation, StringComparison.InvariantCultureIgnoreCase) Then
                    ' The file isn't moved here; the rename on disk is left to NotifyRenameFile
                    ' handlers.
                    RaiseEvent NotifyRenameFile(OldLocation, NewLocation, node.NodeFont Is SolutionManager.UnselectedFont)
                    node.Text = label
                    ' The edit stays cancelled because node.Text was set directly, and may carry
                    ' an added extension, so the TreeView must not overwrite it with the raw typed
                    ' label.
                    e.CancelEdit = True
                    Solution.SaveSolution()
                    ' A throwaway Document carrying only the new path is enough to ask the host to
                    ' refresh definitions for the renamed file.
                    Dim temp As New Document
                    temp.Filename = NewLocation
                    RaiseEvent RequestInternalDefs(temp)
                    ' Compilation clusters are keyed by the entry-point path, so renaming that
                    ' file swaps the old cluster for a new one.
                    If node.ImageIndex = CustomImageList.ImageType.MainSourceFile Then
                        RaiseEvent DeleteCompilationCluster(OldLocation)
                        RaiseEvent NewCompilationCluster(NewLocation)
                    End If
                ElseIf Not IO.File.Exists(NewLocation) Then
                    ' This is the normal rename, taken when no file already has the new name; it
                    ' does the same steps as the case-only branch.
                    RaiseEvent NotifyRenameFile(OldLocation, NewLocation, node.NodeFont Is SolutionManager.UnselectedFont)
                    node.Text = label
                    e.CancelEdit = True
                    Solution.SaveSolution()
                    Dim temp As New Document
                    temp.Filename = NewLocation
                    RaiseEvent RequestInternalDefs(temp)
                    If node.ImageIndex = CustomImageList.ImageType.MainSourceFile Then
                        RaiseEvent DeleteCompilationCluster(OldLocation)
                        RaiseEvent NewCompilationCluster(NewLocation)
                    End If
                Else
                    ' Another file already has the target name, so the edit stays cancelled and
                    ' nothing is raised.
                    IOUtils.Msg("There's a file with the same name at the same location. Renaming has been canceled.")
                    Exit Sub
                End If
                RequestSort()
                Solution.Modified = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' A WinForms timer, so its Tick runs on the UI thread and may touch the tree directly.
    ''' </summary>
    Private WithEvents IntTimer As New Timer

    ''' <summary>
    ''' Defers sorting. Calls made before the tick lead to a single sort, since IntTimer_Tick sorts
    ''' once and then disables the timer.
    ''' </summary>
    Public Sub RequestSort()
        If Not IntTimer.Enabled Then
            IntTimer.Enabled = True
        End If
        IntTimer.Interval = 100
    End Sub

    ''' <summary>
    ''' A right-click selects the node first, because every context-menu command and
    ''' TreeContextMenu_BeforePopup act on SelectedNode.
    ''' </summary>
    Private Sub SolutionTree_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles SolutionTree.NodeMouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            SolutionTree.SelectedNode = e.Node
            TreeContextMenu.Show(SolutionTree, e.Location)
        End If
    End Sub

    Private Sub SolutionTree_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles SolutionTree.NodeMouseDoubleClick
        NodeDoubleClick(e.Node)
    End Sub

    ''' <summary>
    ''' Only source and entry-point file nodes open a document. IsExternal is True for a file that
    ''' is not part of its project, shown in the unselected font.
    ''' </summary>
    Friend Sub NodeDoubleClick(ByVal TN As TreeNode)
        If TN.SelectedImageIndex = CustomImageList.ImageType.SourceFile Or TN.SelectedImageIndex = CustomImageList.ImageType.MainSourceFile Then
            Dim Filename As String = Solution.GetNodeLocationInDisk(TN)
            If Filename.EndsWith("\") Then
                Filename = Strings.Left(Filename, Len(Filename) - 1)
            End If
            RaiseEvent RequestShowFile(Filename, TN.NodeFont Is SolutionManager.UnselectedFont)
        End If
    End Sub

    ''' <summary>
    ''' An empty SolutionFilename means no solution is loaded; several toolbar commands check this
    ''' first.
    ''' </summary>
    Public ReadOnly Property SolutionLoaded As Boolean
        Get
            Return Not Solution.SolutionFilename = ""
        End Get
    End Property

    ''' <summary>
    ''' Applies the Show All Files toggle to each top-level folder or project node. The tree is
    ''' frozen during the change and sorted once at the end.
    ''' </summary>
    Private Sub ButShowAllFiles_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButShowAllFiles.Activate
        If SolutionLoaded Then
            Dim CN As TreeNode
            SolutionTree.BeginUpdate()
            For Each CN In SolutionTree.Nodes
                If CN.ImageIndex = CustomImageList.ImageType.Folder Or
                    CN.ImageIndex = CustomImageList.ImageType.Project Or
                    CN.ImageIndex = CustomImageList.ImageType.MainProject Then
                    ProcessShowAllFiles(CN, ButShowAllFiles.Checked)
                End If
            Next
            SolutionTree.Sort()
            SolutionTree.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' With ShowFiles False, removes every unselected-font file node under Node, recursing into
    ''' folders and projects. With ShowFiles True, adds a gray unselected node for each disk file in
    ''' the folder that no project node already covers.
    ''' </summary>
    Public Sub ProcessShowAllFiles(ByVal Node As TreeNode, ByVal ShowFiles As Boolean)
        If Not ShowFiles Then
            ' Nodes to hide are gathered first and removed after the loop, since removing a node
            ' while enumerating Node.Nodes would change the collection being walked.
            Dim Lista As New List(Of TreeNode)
            For Each A As TreeNode In Node.Nodes
                If A.NodeFont Is SolutionManager.UnselectedFont Then
                    Lista.Add(A)
                ElseIf A.ImageIndex = CustomImageList.ImageType.Folder Or
                    A.ImageIndex = CustomImageList.ImageType.Project Or
                    A.ImageIndex = CustomImageList.ImageType.MainProject Then
                    ProcessShowAllFiles(A, ShowFiles)
                End If
            Next
            For Each Z As TreeNode In Lista
                Z.Remove()
            Next
        Else
            Dim NodDefinidos As New List(Of TreeNode)
            ' Keyed by the trimmed disk path of each project file node at this level, so disk
            ' files already in the project are skipped below.
            Dim NodeHash As New Hashtable


            For Each A As TreeNode In Node.Nodes
                If A.NodeFont Is SolutionManager.UnselectedFont Then
                    NodDefinidos.Add(A)
                ElseIf A.ImageIndex = CustomImageList.ImageType.Folder Or
                    A.ImageIndex = CustomImageList.ImageType.Project Or
                    A.ImageIndex = CustomImageList.ImageType.MainProject Then
                    ProcessShowAllFiles(A, ShowFiles)
                Else
                    Dim Location As String = Solution.GetNodeLocationInDisk(A)
                    If Location.EndsWith("\") Then
                        Location = Strings.Left(Location, Len(Location) - 1)
                    End If
                    ' Hashtable.Add throws if two child nodes resolve to the same path.
                    NodeHash.Add(Location, A)
                End If
            Next

            Dim DiskFiles() As String = Nothing
            ' Only files directly in this folder are listed; subfolders are reached through the
            ' recursive calls above.
            If IO.Directory.Exists(Solution.GetNodeLocationInDisk(Node)) Then
                Try
                    ' Slashes are normalized to backslashes so the paths compare equal to NodeHash
                    ' keys. A failure to list the folder leaves DiskFiles as Nothing, and nothing
                    ' is added.
                    DiskFiles = IO.Directory.GetFiles(Solution.GetNodeLocationInDisk(Node)).Select(Function(F) F.Replace("\/", "\").Replace("/", "\")).ToArray
                Catch

                End Try
                If Not DiskFiles Is Nothing Then
                    For Each A As String In DiskFiles
                        If Not NodeHash.ContainsKey(A) Then
                            ' The new node shows only the file's short name, and its gray color
                            ' and unselected font mark it as not part of the project.
                            Dim Z As TreeNode = Node.Nodes.Add(UltraStrings.GetShortFileName(A))
                            Z.ImageIndex = &H1
                            Z.SelectedImageIndex = Z.ImageIndex
                            Z.NodeFont = SolutionManager.UnselectedFont
                            Z.ForeColor = SystemColors.GrayText
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only root nodes are projects, so Remove Project is enabled just for them. The image preview
    ''' is then updated for the new selection.
    ''' </summary>
    Private Sub SolutionTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles SolutionTree.AfterSelect
        ButRemoveProject.Enabled = False
        If Not e.Node Is Nothing Then
            If e.Node.Parent Is Nothing Then ButRemoveProject.Enabled = True
        End If
        CheckPreview()
    End Sub

    ''' <summary>
    ''' Shows the image preview pane only when the selected node is a plain source file, exists on
    ''' disk, and has one of the listed image extensions. Entry-point files are never previewed. A
    ''' file that fails to load hides the pane.
    ''' </summary>
    Public Sub CheckPreview()
        Dim DisplayPreview As Boolean = False
        If Not SolutionTree.SelectedNode Is Nothing Then
            With SolutionTree.SelectedNode
                If .SelectedImageIndex = CustomImageList.ImageType.SourceFile Then
                    Dim Filename As String = Solution.GetNodeLocationInDisk(SolutionTree.SelectedNode)
                    If Filename.EndsWith("\") Then
                        Filename = Strings.Left(Filename, Len(Filename) - 1)
                    End If
                    If IO.File.Exists(Filename) Then
                        Select Case IO.Path.GetExtension(Filename).ToLowerInvariant
                            Case ".png", ".jpg", ".gif", ".bmp", ".jpeg"
                                Try
                                    ImagePreview1.LoadFile(Filename)
                                    ImagePreview1.Center()
                                    ImagePreview1.ResetZoom()
                                    DisplayPreview = True
                                Catch
                                    DisplayPreview = False
                                End Try
                        End Select
                    End If
                End If
            End With
        End If
        ' The splitter is shown and hidden together with the preview, and visibility is changed
        ' only when it differs from the current state.
        If DisplayPreview Then
            If Not ImagePreview1.Visible Then
                Splitter1.Visible = True
                ImagePreview1.Visible = True
            End If
        Else
            If ImagePreview1.Visible Then
                Splitter1.Visible = False
                ImagePreview1.Visible = False
            End If
        End If
    End Sub

    Private Sub Solution_ProjectSaved(ByVal ProjectFileName As String) Handles Solution.ProjectSaved
        RaiseEvent ProjectSaved(ProjectFileName)
    End Sub

    Private Sub Solution_RequestFillCompilerOptions(ByVal Ev As CompilerOptionsRequester) Handles Solution.RequestFillCompilerOptions
        RaiseEvent RequestFillCompilerOptions(Ev)
    End Sub

    Private Sub Solution_RequestFillDoc(ByVal Doc As Document) Handles Solution.RequestFillDoc
        RaiseEvent RequestFillDoc(Doc)
    End Sub

    ''' <summary>
    ''' An empty ProjectName after the dialog means no project was chosen. Solution is marked
    ''' modified either way.
    ''' </summary>
    Private Sub ButAddProject_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButAddProject.Activate
        If Not SolutionLoaded Then
            IOUtils.Msg("Projects can only be created inside a solution. Create a new solution first.")
            Exit Sub
        End If
        Dim AddNew As New AddNewProjectForm
        AddNew.Solution = Solution
        AddNew.Owner = TryCast(TopLevelControl, Form)
        AddNew.ShowDialog()
        If Not AddNew.ProjectName = "" Then
            Solution.CreateNewProject(AddNew.ProjectName, AddNew.ProjectLocation)
        End If
        Solution.Modified = True
    End Sub

    Private Sub ButAddExistingProject_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButAddExistingProject.Activate
        If Not SolutionLoaded Then
            IOUtils.Msg("A solution is requiered to load the project. Projects are loaded into solutions.")
            Exit Sub
        End If
        Dim Ofd1 As New OpenFileDialog
        Ofd1.Filter = "Jungle project|*.jiproj"
        Ofd1.ShowDialog()
        ' An empty FileName means the dialog was cancelled.
        If Not Ofd1.FileName = "" Then
            ' The path in the form LoadSolution gives the listed projects ("\" between names).
            Dim ProjectFile As String = UltraStrings.ProcessFileModifiers(Ofd1.FileName)
            ' Duplicates are found by exact string match against the normalized path.
            For Each Project In ProjectsList
                If Project = ProjectFile Then
                    IOUtils.Msg("This project is already loaded in this solution")
                    Exit Sub
                End If
            Next
            ' AppendProject returns an empty string on failure, and ProjectsList is then left
            ' unchanged; on success the normalized path is appended, not the returned value.
            If Solution.AppendProject(ProjectFile) = "" Then Exit Sub
            ReDim Preserve ProjectsList(UBound(ProjectsList) + 1)
            ProjectsList(UBound(ProjectsList)) = ProjectFile
            Solution.Modified = True
        End If
    End Sub

    Private Sub Solution_SolutionSaved() Handles Solution.SolutionSaved
        RaiseEvent SolutionSaved()
    End Sub

    ''' <summary>
    ''' Removes a top-level project node from the solution, then saves and reloads the solution so
    ''' SolutionManager rebuilds everything from the file.
    ''' </summary>
    Private Sub ButRemoveProject_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButRemoveProject.Activate
        If Not SolutionTree.SelectedNode Is Nothing Then
            Dim node As TreeNode = SolutionTree.SelectedNode
            If Not node.Parent Is Nothing Then
                ButRemoveProject.Enabled = False
                Exit Sub
            End If
            ' At least one project must stay in the solution.
            If SolutionTree.Nodes.Count = 1 Then
                IOUtils.Msg("Empty solutions are not allowed.")
                Exit Sub
            End If
            ' Only Yes continues; No and Cancel both leave the solution untouched.
            If MsgBox("In order to remove this project from the solution, the solution will be saved and reloaded. Do you want to continue?", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
                ' The project file path is built the same way as in the project rename.
                Dim projfilename As String = Solution.GetNodeLocationInDisk(node) & node.Text & ".jiproj"
                If projfilename.EndsWith("\") Then
                    projfilename = Strings.Left(projfilename, Len(projfilename) - 1)
                End If
                Dim TempArray() As String
                ' The new array has the old length and is filled from the front, skipping matches.
                ' Removing b from [a, b, c] gives [a, c, Nothing].
                ReDim Preserve TempArray(UBound(ProjectsList))
                Dim pos As Integer = 0
                For Each Item In ProjectsList
                    If Not Item = projfilename Then
                        TempArray(pos) = Item
                        pos += 1
                    End If
                Next
                ProjectsList = TempArray
                SolutionTree.Nodes.Remove(node)
                ' The filename is read before ClearAll, because it is needed to reload after the
                ' solution is cleared.
                Dim FilenameSol As String = Solution.SolutionFilename
                RaiseEvent RequestSaveSolution()
                Solution.ClearAll()
                RaiseEvent RequestDirectCloseSolutionFiles()
                Solution.LoadSolution(FilenameSol)
            End If
        End If
    End Sub

    Private Sub Solution_RequestSetCompilerConfiguration(ByVal Doc As Document, ByVal CompilerConfig As CompilerConfiguration) Handles Solution.RequestSetCompilerConfiguration
        RaiseEvent RequestSetCompilerConfiguration(Doc, CompilerConfig)
    End Sub

    ''' <summary>
    ''' The build-order dialog gets this control and opens only when a solution is loaded.
    ''' </summary>
    Private Sub ButSolutionBuildOrder_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButSolutionBuildOrder.Activate
        If SolutionLoaded Then
            Dim Frm As New SolutionBuildOrder(Me)
            Frm.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Creates a new folder on disk in the selected project or folder, or in the folder that holds
    ''' a selected file, then starts a label edit so the user names it. That edit goes through
    ''' AfterLabelEdit's folder branch, which renames the folder on disk.
    ''' </summary>
    Private Sub MnuCreateFolder_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuCreateFolder.Activate
        Dim CurNode As TreeNode = SolutionTree.SelectedNode
        If CurNode Is Nothing Then
            IOUtils.Msg("The selected location for the new file is not valid")
            Exit Sub
        End If
        CurNode = GetFolderNodeForNode(CurNode)
        Dim DiskLocation As String = ""
        If CurNode.ImageIndex = CustomImageList.ImageType.MainProject Or
            CurNode.ImageIndex = CustomImageList.ImageType.Project Then
            DiskLocation = Solution.GetNodeLocationInDisk(CurNode)
        ElseIf CurNode.ImageIndex = CustomImageList.ImageType.Folder Then
            DiskLocation = Solution.GetNodeLocationInDisk(CurNode)
        Else
            IOUtils.Msg("Error in nodes structure!")
            Exit Sub
        End If

        Dim NewFilename As String = "New Folder"
        ' Both folders and files count as taken names, so the result is New Folder, or New
        ' Folder2, New Folder3 and so on, whichever is free first.
        If IO.Directory.Exists(DiskLocation & NewFilename) Or IO.File.Exists(DiskLocation & NewFilename) Then
            Dim i As Integer = 2
            Do While IO.Directory.Exists(DiskLocation & NewFilename & i) Or IO.File.Exists(DiskLocation & NewFilename & i)
                i += 1
            Loop
            NewFilename = NewFilename & i
        End If

        ' Any failure to create the folder is swallowed, and no node is added.
        Try
            IO.Directory.CreateDirectory(DiskLocation & NewFilename)
            Dim NewNode As New TreeNode
            NewNode.Text = NewFilename
            NewNode.ImageIndex = CustomImageList.ImageType.Folder
            NewNode.SelectedImageIndex = NewNode.ImageIndex

            CurNode.Nodes.Add(NewNode)
            SolutionTree.Sort()
            SolutionTree.SelectedNode = NewNode
            NewNode.BeginEdit()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' BeginEdit starts a label edit, and the rename itself happens when the edit ends in
    ''' SolutionTree_AfterLabelEdit.
    ''' </summary>
    Private Sub MnuRename_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuRename.Activate
        If Not SolutionTree.SelectedNode Is Nothing Then
            SolutionTree.SelectedNode.BeginEdit()
        End If
    End Sub

    Private Sub MnuNewFile_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuNewFile.Activate
        CreateNewFile("")
    End Sub

    ''' <summary>
    ''' Creates a new file in the selected location, empty or filled with the contents of the
    ''' template file at loadTemplate. It then adds the file to the project and opens a label edit
    ''' to name it. Nothing or an empty string means no template.
    ''' </summary>
    Public Sub CreateNewFile(ByVal loadTemplate As String)
        Dim ev As New CancelableEvent
        RaiseEvent BeforeAddNewFile(ev)
        If ev.Cancel Then Exit Sub
        Dim CurNode As TreeNode = SolutionTree.SelectedNode
        If CurNode Is Nothing Then
            IOUtils.Msg("The selected location for the new file is not valid")
            Exit Sub
        End If
        CurNode = GetFolderNodeForNode(CurNode)
        Dim DiskLocation As String = ""
        If CurNode.ImageIndex = CustomImageList.ImageType.MainProject Or
            CurNode.ImageIndex = CustomImageList.ImageType.Project Then
            DiskLocation = Solution.GetNodeLocationInDisk(CurNode)
        ElseIf CurNode.ImageIndex = CustomImageList.ImageType.Folder Then
            DiskLocation = Solution.GetNodeLocationInDisk(CurNode)
        Else
            IOUtils.Msg("Error in nodes structure!")
            Exit Sub
        End If
        ' The name is newfile plus Solution.DefaultFileExtension, or newfile2, newfile3 and so on
        ' if that file exists.
        Dim NewFilename As String = "newfile"
        If IO.File.Exists(DiskLocation & NewFilename & Solution.DefaultFileExtension) Then
            Dim i As Integer = 2
            Do While IO.File.Exists(DiskLocation & NewFilename & i & Solution.DefaultFileExtension)
                i += 1
            Loop
            NewFilename = NewFilename & i
        End If
        ' SecureFileStream may return Nothing, which is checked below; FileMode.Create truncates
        ' any existing file.
        Dim FStream As IO.FileStream = Persistence.SecureFileStream _
            (DiskLocation & NewFilename & Solution.DefaultFileExtension, IO.FileMode.Create, IO.FileAccess.Write)
        If Not FStream Is Nothing Then
            ' The whole template is read into memory and written out unchanged.
            If Not loadTemplate Is Nothing AndAlso Not loadTemplate = "" Then
                Dim FStream2 As IO.FileStream = Persistence.SecureFileStream _
                    (loadTemplate, IO.FileMode.Open, IO.FileAccess.Read)
                If Not FStream2 Is Nothing Then
                    Dim SR2 As New IO.StreamReader(FStream2)
                    Dim Content As String = SR2.ReadToEnd
                    SR2.Close()
                    Dim SW2 As New IO.StreamWriter(FStream)
                    SW2.Write(Content)
                    SW2.Close()
                End If
            End If
            FStream.Close()
        End If

        ' If the host refuses to load the new document, the file just created is deleted and
        ' nothing is added.
        Dim NewFileNode As TreeNode = AddFileToNode(CurNode, DiskLocation & NewFilename & Solution.DefaultFileExtension, True)
        If NewFileNode Is Nothing Then
            Try
                Kill(DiskLocation & NewFilename & Solution.DefaultFileExtension)
            Catch
            End Try
            Exit Sub
        End If
        NewFileNode.BeginEdit()
        Solution.Modified = True
    End Sub

    ''' <summary>
    ''' Climbs from a file node to the nearest ancestor that is not a file. Project and folder nodes
    ''' are returned as they are. A file node needs a non-file ancestor, or Parent becomes Nothing
    ''' inside the loop.
    ''' </summary>
    Public Function GetFolderNodeForNode(ByVal Node As TreeNode) As TreeNode
        Do While (Node.ImageIndex = CustomImageList.ImageType.MainSourceFile Or
            Node.ImageIndex = CustomImageList.ImageType.SourceFile)
            Node = Node.Parent
        Loop
        Return Node
    End Function

    ''' <summary>
    ''' Builds a Document for Filename with no bookmarks, the cursor at 0,0, and DocumentOpen set
    ''' from DocOpen. It asks the host to load it, then adds a project file node under Node and
    ''' selects it. It returns the new node, or Nothing when the host reports an error through
    ''' RequestLoadFile.
    ''' </summary>
    Public Function AddFileToNode(ByVal Node As TreeNode, ByVal Filename As String, ByVal DocOpen As Boolean) As TreeNode
        Dim Doc As New Document
        Doc.Filename = Filename
        Doc.Bookmarks = Nothing
        Doc.CursorPos = New Point(0, 0)
        Doc.DocumentOpen = DocOpen
        Dim err As Boolean = False
        RaiseEvent RequestLoadFile(Doc, err)
        If err Then
            IOUtils.Msg("File could not be added because of a misconfiguration problem.")
            Return Nothing
        End If
        ' Definitions are requested only after a successful load.
        RaiseEvent RequestInternalDefs(Doc)
        Dim temp = Node.Nodes.Add(UltraStrings.GetShortFileName(Doc.Filename))
        ' The node keeps the tree's default font, which marks the file as part of the project,
        ' unlike the gray nodes added by Show All Files.
        temp.ImageIndex = CustomImageList.ImageType.SourceFile
        temp.SelectedImageIndex = temp.ImageIndex
        SolutionTree.Sort()
        SolutionTree.SelectedNode = temp
        Return temp
    End Function

    Public Event BeforeAddNewFile(ByVal e As CancelableEvent)

    ''' <summary>
    ''' Adds one or more existing files to the selected project or folder. Files from elsewhere are
    ''' copied into it first; files already in that folder are used where they are.
    ''' </summary>
    Private Sub MnuAddFile_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuAddFile.Activate
        Try
            Dim ev As New CancelableEvent
            RaiseEvent BeforeAddNewFile(ev)
            If ev.Cancel Then Exit Sub
            Dim CurNode As TreeNode = SolutionTree.SelectedNode
            If CurNode Is Nothing Then
                IOUtils.Msg("The selected destination for the file is not valid. Select a proper solution node first")
                Exit Sub
            End If
            CurNode = GetFolderNodeForNode(CurNode)

            Dim DiskLocation As String = ""
            If CurNode.ImageIndex = CustomImageList.ImageType.MainProject Or
                CurNode.ImageIndex = CustomImageList.ImageType.Project Then
                DiskLocation = Solution.GetNodeLocationInDisk(CurNode)
            ElseIf CurNode.ImageIndex = CustomImageList.ImageType.Folder Then
                DiskLocation = Solution.GetNodeLocationInDisk(CurNode)
            Else
                IOUtils.Msg("Error in nodes structure!")
                Exit Sub
            End If


            Dim Ofd1 As New OpenFileDialog
            Ofd1.Filter = "All files|*.*"
            Ofd1.Multiselect = True
            Ofd1.ShowDialog()
            ' A cancelled dialog leaves FileNames empty.
            If Ofd1.FileNames.Length = 0 Then Exit Sub

            Dim NotAddedFiles As New List(Of String)

            For Each Filename In Ofd1.FileNames
                Dim ofname As String = Filename
                Dim FilePath As String = UltraStrings.GetFolder(Filename)
                If Not FilePath.EndsWith("\") Then
                    FilePath = FilePath & "\"
                End If

                Dim Destination As String = (DiskLocation & UltraStrings.GetShortFileName(Filename))

                ' A copy is made only when the file's folder differs from the destination folder.
                ' A name clash at the destination stops the whole loop, so later files are not
                ' processed and Solution is not marked modified.
                If Not UltraStrings.StrEquals(UltraStrings.GetFolder(ofname), DiskLocation, -1) Then
                    If Not IO.File.Exists(Destination) Then
                        IO.File.Copy(Filename, Destination)
                    Else
                        IOUtils.Msg("There's a file with the same name at the same location. Append operation could not be completed")
                        Exit Sub
                    End If
                End If

                Dim Nodos = Solution.GenerateFullNodesList
                ' File node locations end in a backslash, so one is added and both sides are
                ' lowercased to compare regardless of case.
                Dim Cmp As String = (Destination & "\").ToLowerInvariant
                Dim Dup As Boolean = False
                For Each ListNode As TreeNode In Nodos
                    If Solution.GetNodeLocationInDisk(ListNode).ToLowerInvariant = Cmp And ListNode.ImageIndex = CustomImageList.ImageType.SourceFile Then
                        ' A gray, not-included node for the same file is removed and replaced by
                        ' the proper node added below, while an included one makes the file a
                        ' duplicate.
                        If ListNode.NodeFont Is SolutionManager.UnselectedFont Then
                            ListNode.Remove()
                        Else
                            Dup = True
                        End If
                    End If
                Next

                If Dup Then
                    NotAddedFiles.Add(Filename)
                Else
                    ' The document is opened only when a single file was chosen.
                    Dim selected As Boolean = (Ofd1.FileNames.Length = 1)
                    AddFileToNode(CurNode, Destination, selected)
                End If
            Next
            If NotAddedFiles.Count > 0 Then
                Dim Z As String = "The following file(s) could not be added to the solution because they are already loaded:" & Chr(13)
                For Each fileName In NotAddedFiles
                    Z &= fileName & Chr(13)
                Next
                IOUtils.Msg(Z)
            End If
            Solution.Modified = True
        Catch ex2 As Exception
            IOUtils.Msg(ex2.ToString.Replace(".vb line", ".bf line"))
        End Try
    End Sub

    ''' <summary>
    ''' Solution is marked modified even when ExcludeFile refuses the node.
    ''' </summary>
    Private Sub MnuExcludeFile_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuExcludeFile.Activate
        Dim CurNode As TreeNode = SolutionTree.SelectedNode
        ExcludeFile(CurNode, False)
        Solution.Modified = True
    End Sub

    Private Sub MnuExcludeAndDelete_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuExcludeAndDelete.Activate
        Dim CurNode As TreeNode = SolutionTree.SelectedNode
        ExcludeFile(CurNode, True)
        Solution.Modified = True
    End Sub

    ''' <summary>
    ''' Removes a project file node from its project, either keeping the file as a standalone
    ''' document or deleting it from disk after confirmation. The node must not be Nothing.
    ''' Entry-point files, non-file nodes and files not already in the project are refused.
    ''' </summary>
    Public Sub ExcludeFile(ByVal node As TreeNode, ByVal Delete As Boolean)
        If node.ImageIndex = CustomImageList.ImageType.MainSourceFile Then
            IOUtils.Msg("Can't exclude the entry point file of the project.")
            Exit Sub
        End If
        If Not node.ImageIndex = CustomImageList.ImageType.SourceFile Then
            IOUtils.Msg("Only files can be excluded from the project.")
            Exit Sub
        End If

        If node.NodeFont Is SolutionManager.UnselectedFont Then
            IOUtils.Msg("The document [" & node.Text & "] is not included in the project, so it can't be excluded from it.")
            Exit Sub
        End If
        Dim Filename As String = Solution.GetNodeLocationInDisk(node)
        If Filename.EndsWith("\") Then
            Filename = Strings.Left(Filename, Len(Filename) - 1)
        End If
        If Not Delete Then
            ' With Show All Files on, the node stays in the tree in the unselected font, since the
            ' file is still on disk; otherwise it leaves the tree.
            RaiseEvent RequestMakeStandAlone(Filename)
            If ButShowAllFiles.Checked Then
                node.NodeFont = SolutionManager.UnselectedFont
            Else
                node.Remove()
            End If
        Else
            If MsgBox("Are you sure you want to delete the file " & Filename & " from disk? This can't be undone", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question) = MsgBoxResult.Ok Then
                ' Raised before deletion, so handlers still find the file on disk. A failed Kill
                ' of a file still on disk is reported, and the node is kept.
                RaiseEvent RequestBeforeDeleteFile(Filename)
                Try
                    Kill(Filename)
                Catch ex As Exception When IO.File.Exists(Filename)
                    IOUtils.Msg("The file could not be deleted." & Chr(13) & ex.Message)
                    Exit Sub
                Catch
                End Try
                node.Remove()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected folder, or the folder holding the selected file, from disk and from the
    ''' tree, but only when the folder node has no children. Directory.Delete is not recursive, so a
    ''' folder that still has files on disk fails, and the error is shown.
    ''' </summary>
    Private Sub MnuDeleteFolder_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuDeleteFolder.Activate
        Dim CurNode As TreeNode = SolutionTree.SelectedNode
        If CurNode Is Nothing Then
            IOUtils.Msg("The selected destination for the file is not valid. Select a proper solution node first")
            Exit Sub
        End If
        CurNode = GetFolderNodeForNode(CurNode)
        If Not CurNode.ImageIndex = CustomImageList.ImageType.Folder Then
            IOUtils.Msg("Selected node is not a folder.")
            Exit Sub
        End If
        If CurNode.Nodes.Count > 0 Then
            IOUtils.Msg("Folder must be empty.")
            Exit Sub
        End If
        Dim Location As String = Solution.GetNodeLocationInDisk(CurNode)
        If Location.EndsWith("\") Then
            Location = Strings.Left(Location, Len(Location) - 1)
        End If
        Try
            IO.Directory.Delete(Location)
            CurNode.Remove()
        Catch ex As Exception
            IOUtils.Msg("The folder could not be deleted." & Chr(13) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' While tree nodes or file-name data are dragged over the tree, the node under the cursor is
    ''' made the selected node, because Arbol_DragDrop takes its target from SelectedNode. Near the
    ''' top or bottom edge the tree is scrolled one step per DragOver.
    ''' </summary>
    Private Sub Arbol_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SolutionTree.DragOver
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) _
            Or e.Data.GetDataPresent("filenameW", True) Then
            Dim tree As TreeView = CType(sender, TreeView)
            Dim pos As Point
            pos = CType(sender, TreeView).PointToClient(New Point(e.X, e.Y))
            ' retrieve the node at the drop location
            Dim targetNode As TreeNode = tree.GetNodeAt(pos)
            ' retrieve the node that was dragged
            If Not tree.SelectedNode Is targetNode Then
                tree.SelectedNode = targetNode
                If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
                    Dim draggedNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
                Else
                    tree.SelectedNode = targetNode
                    SolutionTree.HideSelection = False
                End If
            End If
            ' set scroll location
            pos = tree.PointToClient(Cursor.Position)
            ' Within 10 pixels of the bottom edge the tree scrolls down, and within 10 pixels of
            ' the top it scrolls up.
            If pos.Y + 10 > tree.Height Then
                ' scroll down
                SendMessage(tree.Handle, &H115, 1, 1)
            ElseIf pos.Y < tree.Top + 10 Then
                ' scroll up
                SendMessage(tree.Handle, &H115, 0, 1)
            End If

        ElseIf e.Data.GetDataPresent("filenameW", True) Then

        End If

    End Sub

    Private Sub Arbol_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles SolutionTree.ItemDrag
        ' The dragged node itself is the drag data, offered for moving only.
        DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub
    ''' <summary>
    ''' Allows dragging file nodes of this tree, and file-name data from outside. Root project
    ''' nodes, nodes from other trees, and nodes whose location is an existing directory (folders)
    ''' get no drop effect.
    ''' </summary>
    Private Sub Arbol_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SolutionTree.DragEnter
        e.Effect = DragDropEffects.None
        Dim draggedNode As TreeNode
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            draggedNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
            If draggedNode.Parent Is Nothing Then Exit Sub
            If draggedNode.TreeView IsNot Me.SolutionTree Then Exit Sub
            Dim DragStr As String = Solution.GetNodeLocationInDisk(draggedNode)
            If DragStr.EndsWith("\") Then
                DragStr = Strings.Left(DragStr, Len(DragStr) - 1)
            End If
            If Not IO.Directory.Exists(DragStr) Then e.Effect = DragDropEffects.Move
        ElseIf e.Data.GetDataPresent("filenameW", True) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    ''' <summary>
    ''' Moves a dragged file node to the folder of the drop target. Dropping on a file uses the
    ''' folder that holds that file. The file on disk is not moved here; the move is left to
    ''' RequestSaveDocMoved handlers, and the solution is saved afterwards.
    ''' </summary>
    Private Sub Arbol_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles SolutionTree.DragDrop
        Dim tree As TreeView
        Dim sourceNode As TreeNode
        Dim targetNode As TreeNode
        Dim DirectoryName As String
        Dim strDroppedDir As String
        Dim NodeIsValid As Boolean

        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            tree = CType(sender, TreeView)
            sourceNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
            targetNode = tree.SelectedNode

            If Not targetNode Is Nothing AndAlso Not targetNode Is sourceNode Then

                DirectoryName = Solution.GetNodeLocationInDisk(targetNode)
                If DirectoryName.EndsWith("\") Then
                    DirectoryName = Strings.Left(DirectoryName, Len(DirectoryName) - 1)
                End If

                ' Climbs from the target until its location is an existing directory. If the climb
                ' reaches a root that is not a directory, the marker "$:F\" makes the next check
                ' leave without moving anything.
                Do Until IO.Directory.Exists(DirectoryName)
                    If Not targetNode.Parent Is Nothing Then
                        targetNode = targetNode.Parent
                        DirectoryName = Solution.GetNodeLocationInDisk(targetNode)
                        If DirectoryName.EndsWith("\") Then
                            DirectoryName = Strings.Left(DirectoryName, Len(DirectoryName) - 1)
                        End If
                    Else
                        ' target is not a file, or directory, or root project. Return
                        DirectoryName = "$:F\"
                        Exit Do
                    End If
                Loop

                If DirectoryName = "$:F\" Then Exit Sub


                strDroppedDir = Solution.GetNodeLocationInDisk(sourceNode)
                If strDroppedDir.EndsWith("\") Then strDroppedDir = Strings.Left(strDroppedDir, Len(strDroppedDir) - 1)

                NodeIsValid = True

                ' An entry-point file may move only within its own project, which is checked by
                ' comparing the root nodes of source and target.
                If sourceNode.ImageIndex = CustomImageList.ImageType.MainSourceFile Then
                    Dim SRCProj As TreeNode = sourceNode
                    Dim DestProj As TreeNode = targetNode
                    Do Until SRCProj.Parent Is Nothing
                        SRCProj = SRCProj.Parent
                    Loop
                    Do Until DestProj.Parent Is Nothing
                        DestProj = DestProj.Parent
                    Loop
                    If Not SRCProj Is DestProj Then
                        IOUtils.Msg("Can't change the starting point of a project to another project.")
                        Exit Sub
                    End If
                End If

                If NodeIsValid Then
                    Dim newdirname As String = DirectoryName
                    newdirname &= ("\" & sourceNode.Text)
                    ' A file with the same name at the destination blocks the move. When that file
                    ' is the dragged file itself, the drop is ignored without a message.
                    If IO.File.Exists(newdirname) Then
                        If String.Compare(newdirname, strDroppedDir, True, Globalization.CultureInfo.InvariantCulture) <> 0 Then
                            IOUtils.Msg("Can't place this file in the selected location, because there's an existing file with the same name, at the same location.")
                        End If
                    Else
                        RaiseEvent RequestSaveDocMoved(strDroppedDir, newdirname)
                        sourceNode.Remove()
                        ' The node is detached before being re-added, since a TreeNode can't
                        ' belong to two collections.
                        targetNode.Nodes.Add(sourceNode)
                        SolutionTree.Sort()
                        sourceNode.EnsureVisible()
                        tree.SelectedNode = sourceNode
                        Solution.Modified = True
                        RaiseEvent RequestSaveSolution()
                    End If
                End If
            End If


        ElseIf e.Data.GetDataPresent("filenameW", True) Then
            Dim FileList As Array = CType(e.Data.GetData("FileDrop"), Array)
            Dim Carpeta As String
            Dim z As TreeNode = CType(sender, TreeView).SelectedNode

            For Each droppedFile In FileList
                Carpeta = CType(droppedFile, String)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Makes the selected project file the entry point of its project. Every other entry-point node
    ''' in the same project goes back to a plain source file, so each project keeps at most one.
    ''' Nodes in the unselected font are refused.
    ''' </summary>
    Private Sub MnuEntryPoint_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuEntryPoint.Activate
        Solution.mainFileCache = ""
        Dim Node As TreeNode = SolutionTree.SelectedNode
        If Not Node Is Nothing Then
            If Not Node.ImageIndex = CustomImageList.ImageType.SourceFile Then
                If Node.ImageIndex = CustomImageList.ImageType.MainSourceFile Then
                    IOUtils.Msg("Selected file is the entry point of its project.")
                    Exit Sub
                Else
                    IOUtils.Msg("Only documents can be set as entry points for a project.")
                    Exit Sub
                End If
            End If
            If Node.NodeFont Is SolutionManager.UnselectedFont Then
                IOUtils.Msg("Only project files can be set as the entry point for a project.")
                Exit Sub
            End If
            Dim Root As TreeNode = Node
            Do Until Root.Parent Is Nothing
                Root = Root.Parent
            Loop
            Dim Nodos = Solution.GenerateProjectNodesList(Root)
            For Each ListNode In Nodos
                If ListNode Is Node Then
                    ListNode.ImageIndex = CustomImageList.ImageType.MainSourceFile
                Else
                    If ListNode.ImageIndex = CustomImageList.ImageType.MainSourceFile Then
                        ListNode.ImageIndex = CustomImageList.ImageType.SourceFile
                    End If
                End If
                ' SelectedImageIndex is kept equal to ImageIndex, because ListMainFiles, SetTarget
                ' and NodeDoubleClick read SelectedImageIndex.
                ListNode.SelectedImageIndex = ListNode.ImageIndex
            Next
            RaiseEvent RefreshCompiler()
            Solution.Modified = True
        End If
    End Sub

    ''' <summary>
    ''' Makes the project of the selected node the main project. Its path is found in ProjectsList
    ''' ignoring case and swapped into slot 0. With [a, b, c] and c selected, the list becomes [c,
    ''' b, a].
    ''' </summary>
    Private Sub MnuMainProj_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuMainProj.Activate
        Solution.mainFileCache = ""
        Dim Node As TreeNode = SolutionTree.SelectedNode
        If Not Node Is Nothing Then
            Dim Root As TreeNode = Node
            Do Until Root.Parent Is Nothing
                Root = Root.Parent
            Loop
            If Root.ImageIndex = CustomImageList.ImageType.MainProject Then
                IOUtils.Msg("Selected node is the Main project for this solution.")
                Exit Sub
            End If

            Dim location As String = Solution.GetNodeLocationInDisk(Root) & Root.Text & ".jiproj"
            Dim i As Integer, i2 As Integer
            For Each Z As String In ProjectsList
                If String.Compare(Z, location, True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                    i2 = i
                    Exit For
                End If
                i += 1
            Next
            ' If the path isn't found, i2 stays 0 and the swap changes nothing.
            Dim temp As String = ProjectsList(0)
            ProjectsList(0) = ProjectsList(i2)
            ProjectsList(i2) = temp


            Solution.RefreshMainProject()
            Solution.Modified = True
        End If
    End Sub

    ''' <summary>
    ''' Turns a gray, not-included file node into a project file. The node is removed, and
    ''' AddFileToNode adds a new one at the same path under the same parent, after the host loads
    ''' it.
    ''' </summary>
    Private Sub MnuAddThisFile_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuAddThisFile.Activate
        Dim ev As New CancelableEvent
        RaiseEvent BeforeAddNewFile(ev)
        If ev.Cancel Then Exit Sub
        Dim CurNode As TreeNode = SolutionTree.SelectedNode
        If Not CurNode Is Nothing Then
            If Not CurNode.ImageIndex = CustomImageList.ImageType.SourceFile Then
                IOUtils.Msg("Only documents can be referenced inside projects.")
                Exit Sub
            ElseIf CurNode.NodeFont IsNot SolutionManager.UnselectedFont Then
                IOUtils.Msg("This document is already referenced in the project.")
                Exit Sub
            End If
            Dim NodeLocation As String = Solution.GetNodeLocationInDisk(CurNode)
            If NodeLocation.EndsWith("\") Then
                NodeLocation = Strings.Left(NodeLocation, Len(NodeLocation) - 1)
            End If
            Dim NodeParent As TreeNode = CurNode.Parent
            ' Updates are suspended so the tree isn't redrawn between removing the old node and
            ' adding the new one.
            SolutionTree.BeginUpdate()
            CurNode.Remove()
            AddFileToNode(NodeParent, NodeLocation, True)
            ' The second Remove is wrapped in Try, since the node was already detached above.
            Try : CurNode.Remove() : Catch : End Try
            SolutionTree.EndUpdate()
            Solution.Modified = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the template submenu each time the context menu opens. Top-level nodes filled in by
    ''' handlers become submenus and their children become items; any deeper levels are ignored.
    ''' Each item keeps its tree node in Tag for MnuNewDocFromTemplate.
    ''' </summary>
    Public Sub RefreshCreateNewFile()
        MnuCreateNewFile.Items.Clear()
        Dim menus As New JungleSuperTree.SuperTreeNode
        RaiseEvent RequestCreateNewFileFillMenu(menus)

        For Each menuItem As JungleSuperTree.SuperTreeNode In menus.Nodes
            Dim menu As New TD.SandBar.MenuButtonItem(menuItem.DisplayName)
            MnuCreateNewFile.Items.Add(menu)
            For Each subitem As JungleSuperTree.SuperTreeNode In menuItem.Nodes
                Dim itemsubmenu As New TD.SandBar.MenuButtonItem(subitem.DisplayName)
                itemsubmenu.Tag = subitem
                menu.Items.Add(itemsubmenu)
                AddHandler itemsubmenu.Activate, AddressOf MnuNewDocFromTemplate
            Next

        Next
    End Sub

    ''' <summary>
    ''' Uses the clicked item's ClickLink as the template path for CreateNewFile, which opens it as
    ''' a file; an empty link gives an empty new file.
    ''' </summary>
    Private Sub MnuNewDocFromTemplate(sender As Object, e As EventArgs)
        Dim itemsubmenu = TryCast(sender, TD.SandBar.MenuButtonItem)
        If itemsubmenu IsNot Nothing Then
            Dim subitem = TryCast(itemsubmenu.Tag, JungleSuperTree.SuperTreeNode)
            If subitem IsNot Nothing Then
                Dim url As String = subitem.ClickLink

                CreateNewFile(url)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every item is first reset to visible and enabled, then the template submenu is rebuilt. With
    ''' nothing selected, all items are disabled. Otherwise visibility is set per node kind. The
    ''' loops cast every item to MenuButtonItem, so the menu must hold only that type.
    ''' </summary>
    Private Sub TreeContextMenu_BeforePopup(ByVal sender As Object, ByVal e As TD.SandBar.MenuPopupEventArgs) Handles TreeContextMenu.BeforePopup
        Dim CurNode As TreeNode = SolutionTree.SelectedNode
        For Each BT As TD.SandBar.MenuButtonItem In TreeContextMenu.Items
            BT.Enabled = True
            BT.Visible = True
        Next
        RefreshCreateNewFile()

        If CurNode Is Nothing Then
            For Each BT As TD.SandBar.MenuButtonItem In TreeContextMenu.Items
                BT.Enabled = False
            Next
            Exit Sub
        End If
        Select Case CurNode.ImageIndex
            Case CustomImageList.ImageType.SourceFile
                MnuMainProj.Visible = False
                MnuEntryPoint.Visible = True
                MnuRename.Visible = True

                MnuNewFile.Visible = False
                MnuAddFile.Visible = False

                MnuExcludeFile.Visible = True
                MnuAddThisFile.Visible = True
                MnuExcludeAndDelete.Visible = True
                MnuCreateFolder.Visible = False
                MnuDeleteFolder.Visible = False

                MnuSetTarget.Visible = True

                MnuProjectOptions.Visible = False


                ' Gray, not-included files can only be added to the project, while included files
                ' can be excluded, deleted or made the entry point, but not added again.
                If CurNode.NodeFont Is SolutionManager.UnselectedFont Then
                    MnuExcludeAndDelete.Visible = False
                    MnuExcludeFile.Visible = False
                    MnuEntryPoint.Visible = False
                Else
                    MnuAddThisFile.Visible = False
                End If

            Case CustomImageList.ImageType.MainSourceFile
                MnuMainProj.Visible = False
                MnuEntryPoint.Visible = False
                MnuRename.Visible = True

                MnuNewFile.Visible = False
                MnuAddFile.Visible = False

                MnuExcludeFile.Visible = True
                MnuAddThisFile.Visible = False
                MnuExcludeAndDelete.Visible = True
                MnuCreateFolder.Visible = False
                MnuDeleteFolder.Visible = False


                MnuSetTarget.Visible = True

                MnuProjectOptions.Visible = False

            ' The main project can't be made main again, so only plain Project nodes show
            ' MnuMainProj below.
            Case CustomImageList.ImageType.MainProject
                MnuMainProj.Visible = False
                MnuEntryPoint.Visible = False
                MnuRename.Visible = True

                MnuNewFile.Visible = True
                MnuAddFile.Visible = True

                MnuExcludeFile.Visible = False
                MnuAddThisFile.Visible = False
                MnuExcludeAndDelete.Visible = False
                MnuCreateFolder.Visible = True
                MnuDeleteFolder.Visible = True

                MnuSetTarget.Visible = True

                MnuProjectOptions.Visible = True

            Case CustomImageList.ImageType.Folder
                MnuMainProj.Visible = False
                MnuEntryPoint.Visible = False
                MnuRename.Visible = True

                MnuNewFile.Visible = True
                MnuAddFile.Visible = True

                MnuExcludeFile.Visible = False
                MnuAddThisFile.Visible = False
                MnuExcludeAndDelete.Visible = False
                MnuCreateFolder.Visible = True
                MnuDeleteFolder.Visible = True

                MnuSetTarget.Visible = False

                MnuProjectOptions.Visible = False
            Case CustomImageList.ImageType.Project
                MnuMainProj.Visible = True
                MnuEntryPoint.Visible = False
                MnuRename.Visible = True

                MnuNewFile.Visible = True
                MnuAddFile.Visible = True

                MnuExcludeFile.Visible = False
                MnuAddThisFile.Visible = False
                MnuExcludeAndDelete.Visible = False
                MnuCreateFolder.Visible = True
                MnuDeleteFolder.Visible = True

                MnuSetTarget.Visible = False

                MnuProjectOptions.Visible = True
        End Select
    End Sub

    Private Sub Solution_SolutionLoaded() Handles Solution.SolutionLoaded
        RaiseEvent LoadSolution()
    End Sub

    Public Event LoadSolutionStarts()

    Private Sub Solution_LoadSolutionStarts() Handles Solution.LoadSolutionStarts
        RaiseEvent LoadSolutionStarts()
    End Sub

    ''' <summary>
    ''' Sorting can change the selection, so the selected node is saved first and restored
    ''' afterwards; disabling the timer makes each RequestSort a single sort.
    ''' </summary>
    Private Sub IntTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IntTimer.Tick
        Dim tmp As TreeNode = SolutionTree.SelectedNode
        SolutionTree.Sort()
        IntTimer.Enabled = False
        SolutionTree.SelectedNode = tmp
    End Sub

    Private Sub SolutionTree_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles SolutionTree.BeforeLabelEdit
    End Sub

    ''' <summary>
    ''' Reloads the solution from disk. The host saves its documents, the solution file is written,
    ''' open files are closed, the tree is cleared, and the solution is loaded again from the
    ''' filename taken before clearing.
    ''' </summary>
    Private Sub ButRefreshSolution_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButRefreshSolution.Activate
        If SolutionLoaded Then
            Dim solutionFilename As String = Solution.SolutionFilename
            RaiseEvent RequestSaveSolution()
            Solution.SaveSolution()
            RaiseEvent RequestDirectCloseSolutionFiles()
            Solution.ClearAll()
            Solution.LoadSolution(solutionFilename)
        End If
    End Sub

    Public Event ShowSetTargetDialog(ByVal mainfilename As String)

    ''' <summary>
    ''' Resolves the entry-point file whose compilation target should be edited and asks the host to
    ''' show the target dialog for it.
    ''' </summary>
    Private Sub MnuSetTarget_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuSetTarget.Activate
        Dim CurNode As TreeNode = SolutionTree.SelectedNode
        If CurNode IsNot Nothing Then
            ' For a root project node, the first plain source file found in project order is used;
            ' failing that, the entry-point file seen last. A project with no files stays a
            ' project node and is refused below.
            If CurNode.Parent Is Nothing Then
                'This is a project node
                For Each P As TreeNode In Solution.GenerateProjectNodesList(CurNode)
                    If P.SelectedImageIndex = CustomImageList.ImageType.SourceFile Then
                        'There's a sourcefile inside this project (we priorice this node than the main one)
                        CurNode = P : Exit For
                    ElseIf P.SelectedImageIndex = CustomImageList.ImageType.MainSourceFile Then
                        CurNode = P
                    End If
                Next
            End If
            If CurNode.SelectedImageIndex = CustomImageList.ImageType.Project Or
                CurNode.SelectedImageIndex = CustomImageList.ImageType.MainProject Then
                IOUtils.Msg("Could not modify the project compilation target")
                Exit Sub
            End If
            Dim SourceLocation As String = Solution.GetNodeLocationInDisk(CurNode)
            If SourceLocation.EndsWith("\") Then SourceLocation = Strings.Left(SourceLocation, Len(SourceLocation) - 1)
            ' The selected source file is mapped to the main file it belongs to, and the dialog
            ' gets that path.
            Dim mainsource As String = Solution.GetMainFileFromFileName(SourceLocation)
            RaiseEvent ShowSetTargetDialog(mainsource)
            Solution.Modified = True
        End If
    End Sub

    Private Sub Solution_NewCompilationCluster(ByVal Identifier As String) Handles Solution.NewCompilationCluster
        RaiseEvent NewCompilationCluster(Identifier)
    End Sub

    ''' <summary>
    ''' Solution's RemoveCompilationCluster is exposed as DeleteCompilationCluster, the same event
    ''' the rename path raises.
    ''' </summary>
    Private Sub Solution_RemoveCompilationCluster(ByVal Identifier As String) Handles Solution.RemoveCompilationCluster
        RaiseEvent DeleteCompilationCluster(Identifier)
    End Sub

    Private Sub ImagePreview1_Load(sender As Object, e As EventArgs) Handles ImagePreview1.Load

    End Sub

    ''' <summary>
    ''' Opens a modeless, larger view of the previewed image, owned by the parent form.
    ''' </summary>
    Private Sub ImagePreview1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ImagePreview1.MouseDoubleClick
        Dim GP As New GraphicPreview(ImagePreview1.Image, ImagePreview1.Filename)
        GP.Owner = ParentForm
        GP.Show()
    End Sub

    Private Sub MnuCreateNewFile_Activate(sender As Object, e As EventArgs) Handles MnuCreateNewFile.Activate
    End Sub

    ''' <summary>
    ''' When set, builds the control that holds the project settings UI; when Nothing, a new
    ''' floating Form is used.
    ''' </summary>
    Public ProjectSettingsContainerFactory As ProjectSettingsContainerFactoryDelegate
    ' REMARKS: we can define ui parts of Jungleide ... by default it's a floating form
    Public Delegate Function ProjectSettingsContainerFactoryDelegate(projManager As ProjectManagement) As Control

    ''' <summary>
    ''' Opens the settings of the selected node's project. The root node's Tag must be a
    ''' ProjectManagement with a SerializableProject, or nothing is shown. The settings UI fills the
    ''' container, whichever way the container was made, and the container is then shown.
    ''' </summary>
    Private Sub MnuProjectOptions_Activate(sender As Object, e As EventArgs) Handles MnuProjectOptions.Activate
        Dim Node As TreeNode = Solution.GetRootNode(SolutionTree.SelectedNode)
        If Node.ImageIndex = CustomImageList.ImageType.MainProject Or
            Node.ImageIndex = CustomImageList.ImageType.Project Then

            Dim projManager As ProjectManagement = TryCast(Node.Tag, ProjectManagement)
            If projManager IsNot Nothing AndAlso projManager.SerializableProject IsNot Nothing Then
                Dim ProjectForm As Control

                If ProjectSettingsContainerFactory IsNot Nothing Then
                    ProjectForm = ProjectSettingsContainerFactory(projManager)
                Else
                    ProjectForm = New Form()
                End If
                Dim ProjectSettingsUI As New ProjectSettings(projManager.SerializableProject)

                ProjectForm.Controls.Add(ProjectSettingsUI)
                ProjectSettingsUI.Dock = DockStyle.Fill
                ProjectForm.Show()

            End If
        End If
    End Sub

End Class
