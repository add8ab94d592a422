' Keeps a Windows Forms tree of projects, folders and source files in step with the XML solution,
' project and per-user option files on disk, and reports changes to a host through events. Loading
' runs LoadSolution, then AppendProject, then LoadProjectNode, then LoadFolders and LoadFiles.
' Files listed in a project go into a path-keyed cache and are matched against the real directory
' listing; whatever stays unmatched is reported as missing. Saving runs the other way:
' SaveSolution calls SaveProject for each root node, which rebuilds the file lists from the tree.
' GetNodeLocationInDisk rebuilds file paths from the root node's Name plus the ancestors' Text,
' and most lookups rely on that, while MyExplorer.ProjectsList keeps project paths with the main
' project first.
Imports System.IO
Imports JungleCore

Public Class SolutionManager

    ''' <summary>
    ''' Owning explorer; it supplies the tree view, the ProjectsList array and the show-all-files
    ''' button that loading and saving read and write.
    ''' </summary>
    Friend MyExplorer As Explorer

    ''' <summary>
    ''' Shared across instances and created only by the first constructor call, sized from that
    ''' explorer's font. It marks nodes for files on disk that are not part of the project.
    ''' SaveProject skips those nodes and LoadFiles removes them by comparing the font reference
    ''' with Is, so such nodes must be given this exact instance.
    ''' </summary>
    Friend Shared UnselectedFont As Font


#Region "Events :)"

    ''' <summary>
    ''' Raised by LoadFiles for each listed file found on disk. A handler that sets Cancel to True
    ''' keeps the file out of the tree, and the file then appears in the missing-files report.
    ''' </summary>
    Public Event RequestLoadFile(ByVal Doc As Document, ByRef Cancel As Boolean)
    Public Event SolutionSaved()
    ''' <summary>
    ''' SaveProject raises this so the host can fill the per-document fields (cursor, outlining,
    ''' split, bookmarks) before they are split into project and user-option data.
    ''' </summary>
    Public Event RequestFillDoc(ByVal Doc As Document)
    Public Event RequestFillCompilerOptions(ByVal ev As CompilerOptionsRequester)
    Public Event ProjectSaved(ByVal ProjectFileName As String)
    Public Event RequestSetCompilerConfiguration(ByVal Doc As Document, ByVal CompilerConfig As CompilerConfiguration)
    Public Event RefreshCompiler()
    Public Event SolutionLoaded()
    Public Event NotifyFilesNotFound(ByVal Projectname As String, ByVal files As List(Of String))

    ''' <summary>
    ''' Keyed by the main source file's absolute path without a trailing backslash.
    ''' </summary>
    Public Event NewCompilationCluster(ByVal ID As String)
    Public Event RemoveCompilationCluster(ByVal ID As String)

    Public Event LoadingSolutionChanged(ByVal currentlyloading As Boolean)

#End Region

    Friend Sub New(ByVal MyExplorer_ As Explorer)
        MyExplorer = MyExplorer_
        If UnselectedFont Is Nothing Then
            UnselectedFont = New Font("Verdana", MyExplorer.Font.Size, FontStyle.Italic)
        End If
        Modified = False
    End Sub

    Property DefaultFileExtension As String = ".cxs" 'Solutions galore ;-) 
    Property IgnoreDotFolders As Boolean = False
    ''' <summary>
    ''' Set True by AppendProject and CreateNewProject, and reset by a successful SaveSolution and
    ''' at the end of LoadSolution.
    ''' </summary>
    Property Modified As Boolean = False
    Dim internalloadingSolution As Boolean
    ''' <summary>
    ''' The setter raises LoadingSolutionChanged only on a real change, so the repeated False
    ''' assignments in LoadSolution's error paths and Finally block notify listeners once.
    ''' </summary>
    Private Property _Loadingsolution As Boolean
        Get
            Return internalloadingSolution
        End Get
        Set(ByVal value As Boolean)
            If value <> internalloadingSolution Then
                internalloadingSolution = value
                RaiseEvent LoadingSolutionChanged(value)
            End If
        End Set
    End Property

    ReadOnly Property LoadingSolution As Boolean
        Get
            Return _Loadingsolution
        End Get
    End Property

    Public Property SolutionFilename As String
    ''' <summary>
    ''' Marks as main project the root node whose project path equals ProjectsList(0), compared
    ''' case-insensitively. For a root node GetNodeLocationInDisk returns just its Name, so Name
    ''' "C:\p\" and Text "App" give "C:\p\App.jiproj". ProjectsList must hold at least one entry.
    ''' </summary>
    Public Sub RefreshMainProject()
        For Each N As TreeNode In MyExplorer.SolutionTree.Nodes
            Dim mpn As String = GetNodeLocationInDisk(N) & N.Text & ".jiproj"
            If mpn.EndsWith("\") Then mpn = Microsoft.VisualBasic.Left(mpn, Len(mpn) - 1)
            If LCase(mpn) = LCase(MyExplorer.ProjectsList(0)) Then
                N.ImageIndex = CustomImageList.ImageType.MainProject
            Else
                N.ImageIndex = CustomImageList.ImageType.Project
            End If
            N.SelectedImageIndex = N.ImageIndex
        Next
    End Sub

    ''' <summary>
    ''' Cached result of GetMainFileOfMainProject; an empty value means not cached. SaveSolution
    ''' empties it so the next call rescans the tree.
    ''' </summary>
    Friend mainFileCache As String = ""

    ''' <summary>
    ''' Writes the solution file after saving each project through SaveProject, and requires
    ''' SolutionFilename to be set. Modified is cleared and SolutionSaved raised only when the
    ''' output stream could be opened.
    ''' </summary>
    Sub SaveSolution()
        mainFileCache = "" 'SolutionWasModified.            
        Dim sln As New JungleSolution
        If SolutionFilename = "" Then
            MsgBox("Tried to save a unnamed solution!!!")
            Exit Sub
        End If

        Dim sfl As String = UltraStrings.GetFolder(SolutionFilename)

        For Each Nod As TreeNode In MyExplorer.SolutionTree.Nodes
            Dim mpn As String = GetNodeLocationInDisk(Nod) & Nod.Text & ".jiproj" 'mpn= My project name

            ' Grows the array by one entry per root node, keeping tree order.
            If sln.Projects Is Nothing Then
                ReDim sln.Projects(0)
            Else
                ReDim Preserve sln.Projects(UBound(sln.Projects) + 1)
            End If

            sln.Projects(UBound(sln.Projects)) = mpn
            SaveProject(Nod)
        Next
        ' Reorders the paths to follow ProjectsList, keeping the main project at index 0. Example:
        ' with ProjectsList {B, A} and tree order {A, B}, the pass at i = 0, j = 1 matches B and
        ' swaps, giving {B, A}. The comparison is exact and case-sensitive.
        If MyExplorer.ProjectsList IsNot Nothing Then
            'Ahora hacemos un arreglo para mantener organizado el proyecto principal.            
            For i As Integer = 0 To MyExplorer.ProjectsList.GetUpperBound(0)
                For j As Integer = i To sln.Projects.GetUpperBound(0)
                    If Not (i = j) And MyExplorer.ProjectsList(i) = sln.Projects(j) Then
                        Dim t As String = sln.Projects(j)
                        sln.Projects(j) = sln.Projects(i)
                        sln.Projects(i) = t
                    End If
                Next
            Next
        End If
        ' ------------
        For i As Integer = 0 To sln.Projects.GetUpperBound(0)
            ' Stored relative to the solution's folder; LoadSolution resolves them against that
            ' folder again.
            sln.Projects(i) = Relatives.GetRelativePathFolderToFile(sfl, sln.Projects(i))
        Next

        Dim Serializator As New Xml.Serialization.XmlSerializer(sln.GetType)

        Dim fs As FileStream = Persistence.SecureFileStream(SolutionFilename, FileMode.Create, FileAccess.ReadWrite)
        If fs IsNot Nothing Then
            Serializator.Serialize(fs, sln)
            fs.Close()
            Modified = False
            RaiseEvent SolutionSaved()
        End If
    End Sub

    Public Event LoadSolutionStarts()
    Public Event LoadSolutionEnd(ByVal HasError As Boolean)
    ''' <summary>
    ''' Reads the solution XML, loads each listed project into the tree and announces one
    ''' compilation cluster per main source file. Only one load may run at a time. The
    ''' LoadingSolution flag is held for the whole call and cleared on every exit path by the
    ''' Finally block.
    ''' </summary>
    Sub LoadSolution(ByVal FileToLoad As String)
        If LoadingSolution Then Throw New Exception("A solution is already being loaded.")
        Try
            _Loadingsolution = True
            RaiseEvent LoadSolutionStarts()
            Dim Solu As JungleSolution = Nothing
            Dim Serializator As New Xml.Serialization.XmlSerializer(GetType(JungleSolution))
            Dim fs As FileStream

            fs = Persistence.SecureFileStream(FileToLoad, FileMode.Open, FileAccess.ReadWrite)
            Try
                ' A read or parse failure is shown to the user, the stream is closed and
                ' LoadSolutionEnd is raised with True before leaving.
                Solu = Serializator.Deserialize(fs)
            Catch ex As Exception
                IOUtils.Msg("Error loading the solution " & FileToLoad & ControlChars.Cr & ControlChars.Cr & ex.Message)
                fs.Close()
                _Loadingsolution = False
                RaiseEvent LoadSolutionEnd(True)
                Exit Sub
            End Try
            'Deberemos de revisarlo para que no marque error.     

            fs.Close()

            If Solu Is Nothing Then Exit Sub

            SolutionFilename = FileToLoad
            ' ProjectsList first takes the stored relative paths, then is overwritten in place
            ' with the absolute paths AppendProject returns, packed from index 0. If one project
            ' fails, later successes shift down, so the first project that loads becomes entry 0,
            ' the main project. Trailing entries keep their original strings.
            MyExplorer.ProjectsList = Solu.Projects

            Dim ProjectCount As Integer = 0
            ' Show-all-files is switched off while loading so LoadFiles adds no gray nodes. It is
            ' turned back on afterwards only when at least one project loaded.
            Dim viewfiles As Boolean = MyExplorer.ButShowAllFiles.Checked
            MyExplorer.ButShowAllFiles.Checked = False

            For Each ProjectFile As String In Solu.Projects
                ' A path beginning with a single backslash gets a leading dot before being
                ' appended to the solution folder. UNC paths starting with two backslashes are
                ' left as they are.
                If UltraStrings.Begins(ProjectFile, "\") And Not UltraStrings.Begins(ProjectFile, "\\") Then
                    ProjectFile = "." & ProjectFile
                End If
                Dim pr As String = UltraStrings.ProcessFileModifiers(UltraStrings.GetFolder(SolutionFilename) & ProjectFile)
                Dim tstr As String = AppendProject(pr)
                If tstr <> "" Then
                    MyExplorer.ProjectsList(ProjectCount) = tstr
                    ProjectCount += 1
                End If
            Next
            ' When no project loaded, the tree is cleared and the load ends as a failure.
            If ProjectCount = 0 Then
                IOUtils.Msg("Solution could not be loaded. All projects inside the solution are missing.")
                ClearAll()
                _Loadingsolution = False
                RaiseEvent LoadSolutionEnd(True)
                Exit Sub
            Else
                If viewfiles Then MyExplorer.ButShowAllFiles.PerformActivate()
            End If
            RefreshMainProject()
            RaiseEvent LoadSolutionEnd(False)
            RaiseEvent SolutionLoaded()
            ' Cluster keys are main-file paths with the trailing backslash from
            ' GetNodeLocationInDisk removed, so "C:\p\main.cxs\" becomes "C:\p\main.cxs". ClearAll
            ' removes the clusters using the same form.
            For Each nod In GenerateFullNodesList()
                If nod.SelectedImageIndex = CustomImageList.ImageType.MainSourceFile Then
                    Dim nc As String = GetNodeLocationInDisk(nod)
                    If nc.EndsWith("\") Then nc = Microsoft.VisualBasic.Left(nc, Len(nc) - 1)
                    RaiseEvent NewCompilationCluster(nc)
                End If
            Next
            ' AppendProject sets Modified for each project, so it is reset once the whole load is
            ' done.
            Modified = False
        Catch ex As Exception
            _Loadingsolution = False
            Throw
        Finally
            _Loadingsolution = False
        End Try
    End Sub

    ''' <summary>
    ''' Deserializes a project file and its optional .JIPO user-options file, builds the project's
    ''' subtree and returns the project path it loaded, or an empty string when nothing was added.
    ''' Deserialization errors are swallowed and show up as a null project. When the file is
    ''' missing, the user may pick a replacement; it is loaded recursively and its path is returned
    ''' instead.
    ''' </summary>
    Function AppendProject(ByVal ProjectFileName As String) As String
        If File.Exists(ProjectFileName) Then
            ' Suponemos que el proyecto se cargará.           

            Dim fs As FileStream
            Dim SerializaProj As New Xml.Serialization.XmlSerializer(GetType(JiProj))
            Dim Proj As JiProj = Nothing
            Dim Serializa As New Xml.Serialization.XmlSerializer(GetType(JiProjUserOptions))
            Dim ProjOpt As JiProjUserOptions = Nothing
            fs = Persistence.SecureFileStream(ProjectFileName, FileMode.Open, FileAccess.Read)

            Try
                Proj = SerializaProj.Deserialize(fs)

            Catch
            End Try
            fs.Close()
            If Proj Is Nothing Then
                IOUtils.Msg("Error loading the project " & ProjectFileName)
                Return ""
            End If
            ' Without a .JIPO file, ProjOpt stays Nothing and both the document merge and the
            ' folder-state restore are skipped. An unreadable one becomes an empty options object.
            If File.Exists(ProjectFileName & ".JIPO") Then
                fs = Persistence.SecureFileStream(ProjectFileName & ".JIPO", FileMode.Open, FileAccess.Read)
                Try
                    ProjOpt = Nothing
                    ProjOpt = Serializa.Deserialize(fs)
                Catch
                End Try
                fs.Close()
                If ProjOpt Is Nothing Then ProjOpt = New JiProjUserOptions
                If Proj IsNot Nothing AndAlso ProjOpt IsNot Nothing Then
                    'Hacemos una garrafal Iteración CuadráticaTrinitaria para nuestros desgraciados usuarios.
                    For Each Fl As Document In Proj.Files
                        For Each FlOpt As DocUserOptions In ProjOpt.Files
                            If Fl.Filename = FlOpt.Filename Then
                                Fl.CursorPos = FlOpt.CursorPos
                                Fl.DocGUID = FlOpt.DocGUID
                                Fl.DocumentOpen = FlOpt.DocumentOpen
                                Fl.OutLiningSerialization = FlOpt.OutLiningSerialization
                                Fl.OutLiningSplitSerialization = FlOpt.OutLiningSplitSerialization
                                Fl.SplitIsVertical = FlOpt.SplitIsVertical
                                Fl.SplitView = FlOpt.SplitView
                                Fl.SplitSize = FlOpt.SplitSize
                                Fl.Bookmarks = FlOpt.Bookmarks
                                If Fl.DocGUID Is Nothing Or Fl.DocGUID = "" Then
                                    Fl.DocumentOpen = False
                                    Fl.DocGUID = Guid.NewGuid.ToString
                                End If
                            End If
                        Next
                    Next
                End If
            End If
            'At this point we have the entire file ready to be attached under the project container.            
            If Proj IsNot Nothing Then
                Proj.OriginalDiskLocation = UltraStrings.MTrim(Proj.OriginalDiskLocation)
                ' When the project file's actual folder differs from the stored location, the
                ' actual folder wins, so listed files are resolved relative to where the project
                ' now sits.
                If Proj.OriginalDiskLocation <> UltraStrings.MTrim(UltraStrings.GetFolder(ProjectFileName)) Then
                    'If the file was moved from its original location. This will happen especially when opening solutions created in other systems.
                    Proj.OriginalDiskLocation = UltraStrings.MTrim(UltraStrings.GetFolder(ProjectFileName))
                End If

                'Lets load the file in the treeview.
                Dim rootnode As TreeNode = LoadProjectNode(Proj)
                ' Restores folder expansion saved by SaveProject, keyed by TreeNode.FullPath; for
                ' duplicate paths the first entry wins. Nodes without an entry are collapsed.
                If ProjOpt IsNot Nothing AndAlso ProjOpt.folders IsNot Nothing AndAlso ProjOpt.Folders.Count > 0 Then
                    Dim fl As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)
                    For Each fol As JiProjUserOptions.FolderStatus In ProjOpt.Folders
                        If Not fl.ContainsKey(fol.NodePath) Then fl.Add(fol.NodePath, fol.Expanded)
                    Next
                    For Each node As TreeNode In GenerateProjectNodesList(rootnode)
                        If fl.ContainsKey(node.FullPath) Then
                            Dim expnd As Boolean = fl.Item(node.FullPath)
                            If node.IsExpanded <> expnd Then
                                If expnd Then
                                    node.Expand()
                                Else
                                    node.Collapse()
                                End If
                            End If
                        Else
                            If node.IsExpanded Then node.Collapse()
                        End If
                    Next
                End If

                ' An exact, case-sensitive match against ProjectsList(0) sets the main-project
                ' icon here. During a solution load, RefreshMainProject sets it again with a
                ' case-insensitive comparison.
                If MyExplorer.ProjectsList IsNot Nothing AndAlso MyExplorer.ProjectsList.GetLength(0) > 0 AndAlso MyExplorer.ProjectsList(0) = ProjectFileName Then
                    'this project was the main project.
                    rootnode.ImageIndex = CustomImageList.ImageType.MainProject
                    rootnode.SelectedImageIndex = rootnode.ImageIndex

                End If

            End If

        Else
            ' A cancelled dialog leaves FileName empty, and the function then returns an empty
            ' string.
            If IOUtils.AskBox("The project file " & ProjectFileName & " was not found in the system. Do you want to manually locate it?") = Windows.Forms.DialogResult.Yes Then
                Dim opf As New OpenFileDialog
                opf.Title = "Locate " & UltraStrings.GetShortFileName(ProjectFileName)
                opf.Filter = "Jungle Ide Projects|*.jiproj"
                opf.ShowDialog()
                If opf.FileName <> "" Then
                    Return AppendProject(opf.FileName)
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End If
        'EntireSolutionWasScanned.
        RaiseEvent RefreshCompiler()
        Modified = True
        Return ProjectFileName
    End Function


    ''' <summary>
    ''' Rebuilds a project from its subtree and writes two files next to it: name.jiproj.JIPO with
    ''' per-user document and folder state, then name.jiproj with the shared data. Gray nodes
    ''' carrying UnselectedFont are skipped, so only loaded source files are listed. When the root's
    ''' Tag holds a ProjectManagement, its SerializableProject object is reused and its Files and
    ''' CompilerConfig are replaced.
    ''' </summary>
    Friend Sub SaveProject(ByVal Node As TreeNode)
        Dim Project As JiProj
        Dim pN As ProjectManagement = Node.Tag
        If pN IsNot Nothing Then
            Project = pN.SerializableProject
        Else
            Project = New JiProj
        End If
        Dim OptionsProject As New JiProjUserOptions
        Project.ProjectName = Node.Text

        ' For a root node this is its Name. File paths are made relative to it, and the .jiproj is
        ' written there.
        Project.OriginalDiskLocation = UltraStrings.MTrim(GetNodeLocationInDisk(Node))
        Project.CompilerConfig = Nothing
        Project.Files = New List(Of Document)
        OptionsProject.Files = New List(Of DocUserOptions)

        For Each FileNode As TreeNode In GenerateProjectNodesList(Node)
            If (FileNode.ImageIndex = CustomImageList.ImageType.SourceFile Or FileNode.ImageIndex = CustomImageList.ImageType.MainSourceFile) AndAlso FileNode.NodeFont IsNot UnselectedFont Then
                Dim DocF As New Document
                Dim DocO As New DocUserOptions
                DocF.Filename = GetNodeLocationInDisk(FileNode)
                If DocF.Filename.EndsWith("\") Then DocF.Filename = Microsoft.VisualBasic.Left(DocF.Filename, Len(DocF.Filename) - 1)
                ' Keeps the absolute path for the compiler-options request, since DocF.Filename
                ' becomes relative below.
                Dim fn As String = DocF.Filename
                RaiseEvent RequestFillDoc(DocF)
                DocF.Filename = Relatives.GetRelativePathFolderToFile(Project.OriginalDiskLocation, DocF.Filename)
                DocO.Filename = DocF.Filename
                DocO.CursorPos = DocF.CursorPos
                DocO.DocGUID = DocF.DocGUID
                DocO.DocumentOpen = DocF.DocumentOpen
                DocO.OutLiningSerialization = DocF.OutLiningSerialization
                DocO.OutLiningSplitSerialization = DocF.OutLiningSplitSerialization
                DocO.SplitIsVertical = DocF.SplitIsVertical
                DocO.SplitSize = DocF.SplitSize
                DocO.SplitView = DocF.SplitView
                DocO.Bookmarks = DocF.Bookmarks
                OptionsProject.Files.Add(DocO)
                Project.Files.Add(DocF)
                ' CompilerConfig stays Nothing unless a main source node is found. The host fills
                ' it through RequestFillCompilerOptions, which is keyed by the absolute path.
                If FileNode.ImageIndex = CustomImageList.ImageType.MainSourceFile Then
                    Project.MainFile = DocF.Filename
                    Dim CCO As New CompilerOptionsRequester
                    CCO.Filename = fn
                    CCO.CompilerOptions = Nothing
                    RaiseEvent RequestFillCompilerOptions(CCO)
                    Project.CompilerConfig = CCO.CompilerOptions
                End If
            ElseIf FileNode.ImageIndex = CustomImageList.ImageType.Folder Then 'Meaning, its a folder.
                Dim F As New JiProjUserOptions.FolderStatus
                F.NodePath = FileNode.FullPath
                F.Expanded = FileNode.IsExpanded
                OptionsProject.Folders.Add(F)
            End If
        Next

        'WE FINISHED HERE WITH THE TREENODE TO JI_JISTERN_PROJ format. :)         

        Dim FileName As String = Project.OriginalDiskLocation & Node.Text & ".jiproj"
        Dim Serializator As New Xml.Serialization.XmlSerializer(OptionsProject.GetType)
        Dim fs As FileStream = Persistence.SecureFileStream(FileName & ".JIPO", FileMode.Create, FileAccess.ReadWrite)
        If fs IsNot Nothing Then
            Serializator.Serialize(fs, OptionsProject)
            fs.Close()
            ' With the user state already written to .JIPO, those fields are reset on the
            ' documents so the .jiproj holds only shared data. The reset runs only when the .JIPO
            ' stream opened.
            For Each Doc As Document In Project.Files
                Doc.Bookmarks = Nothing
                Doc.CursorPos = Nothing
                Doc.DocGUID = ""
                Doc.DocumentOpen = False
                Doc.OutLiningSerialization = Nothing
                Doc.OutLiningSplitSerialization = Nothing
                Doc.SplitIsVertical = False
                Doc.SplitSize = 150
                Doc.SplitView = False
            Next

        End If

        Serializator = New Xml.Serialization.XmlSerializer(Project.GetType)
        fs = Persistence.SecureFileStream(FileName, FileMode.Create, FileAccess.ReadWrite)
        If fs IsNot Nothing Then
            Serializator.Serialize(fs, Project)
            fs.Close()
            RaiseEvent ProjectSaved(FileName)
        End If
    End Sub

    ''' <summary>
    ''' Adds a project to the tree and expands its root.
    ''' </summary>
    Sub GenerateProjectNode(ByVal Project As JiProj)
        Dim rootnode = LoadProjectNode(Project)
        If rootnode IsNot Nothing Then rootnode.Expand()
    End Sub

    Public Event FileChangedOnDisk(ByVal sender As ProjectManagement, ByVal e As FileSystemEventArgs)

    ''' <summary>
    ''' Relays a file-system notification from a ProjectManagement to the host.
    ''' </summary>
    Public Sub InformOnFileChange(ByVal sender As ProjectManagement, ByVal e As FileSystemEventArgs)
        RaiseEvent FileChangedOnDisk(sender, e)
    End Sub


    ''' <summary>
    ''' Removes compilation clusters using the key form LoadSolution used to add them. This has to
    ''' happen before the tree they are read from is cleared.
    ''' </summary>
    Sub ClearAll()
        For Each n As TreeNode In GenerateFullNodesList()
            If n.SelectedImageIndex = CustomImageList.ImageType.MainSourceFile Then
                Dim t As String = GetNodeLocationInDisk(n)
                If t.EndsWith("\") Then t = Microsoft.VisualBasic.Left(t, Len(t) - 1)
                RaiseEvent RemoveCompilationCluster(t)
            End If
        Next
        MyExplorer.SolutionTree.Nodes.Clear()
        SolutionFilename = ""
        MyExplorer.ProjectsList = Nothing
    End Sub

    ''' <summary>
    ''' Creates the root node for a project and fills it from the real directory contents. The
    ''' root's Name is the project location, which GetNodeLocationInDisk uses as the prefix of every
    ''' path below it. Listed files go into a cache keyed by absolute,
    ''' ProcessFileModifiers-processed path. LoadFiles removes each file it places, so whatever
    ''' remains is reported through NotifyFilesNotFound.
    ''' </summary>
    Friend Function LoadProjectNode(ByVal Project As JiProj) As TreeNode
        'First we will look for the Directories inside that path
        Dim arrDir As String() = Directory.GetDirectories(Project.OriginalDiskLocation)
        'We will create and fill a tree with the directories in the path
        Dim nodo As New TreeNode
        nodo.Name = Project.OriginalDiskLocation
        nodo.Text = Project.ProjectName
        nodo.ImageIndex = CustomImageList.ImageType.Project

        nodo.SelectedImageIndex = nodo.ImageIndex
        MyExplorer.SolutionTree.Nodes.Add(nodo)
        Dim hs As New Hashtable

        'As fast as posible, on this block we will convert and duplicate-filter all files in c-style nomenclature.
        ' Moreover we cache absolute disk loadation.         
        For Each NewFile As Document In Project.Files
            ' A single leading backslash is dropped so the name joins the location with one
            ' separator: location "C:\p\" and "\src\a.cxs" give "C:\p\src\a.cxs".
            If UltraStrings.Begins(NewFile.Filename, "\") And Not UltraStrings.Begins(NewFile.Filename, "\\") Then
                NewFile.Filename = Microsoft.VisualBasic.Mid(NewFile.Filename, 2)
            End If
            Dim tfn As String = Project.OriginalDiskLocation 'which isn't abosolutely correct.             
            If tfn.EndsWith("\") Then tfn &= NewFile.Filename Else tfn &= "\" & NewFile.Filename
            tfn = UltraStrings.ProcessFileModifiers(tfn)
            ' For duplicate entries the first Document is kept.
            If Not hs.ContainsKey(tfn) Then
                hs.Add(tfn, NewFile)
            End If
        Next

        Dim sename As String, ni As TreeNode
        MyExplorer.SolutionTree.BeginUpdate()


        For Each sename In arrDir
            ' Dot-prefixed folders are skipped only when IgnoreDotFolders is set.
            If UltraStrings.GetShortFileName(sename).StartsWith(".") AndAlso IgnoreDotFolders Then
            Else
                ni = New TreeNode()
                ni.Name = sename
                nodo.Nodes.Add(ni)
                ni.Text = UltraStrings.GetShortFileName(sename)
                ni.Name = UltraStrings.GetFolder(sename)
                ni.ImageIndex = CustomImageList.ImageType.Folder
                ni.SelectedImageIndex = ni.ImageIndex
                ' LoadFolders already ends by calling LoadFiles on this node, so the next call is
                ' a second pass. Files placed the first time are no longer in the cache and are
                ' not added again, while gray show-all nodes are removed and added again.
                LoadFolders(ni, Project, hs)
                LoadFiles(ni, Project, hs)
            End If
        Next
        LoadFiles(nodo, Project, hs)
        ' Sort orders the whole tree, not only this project.
        MyExplorer.SolutionTree.Sort()
        nodo.Expand()
        MyExplorer.SolutionTree.EndUpdate()

        If hs.Count > 0 Then
            'Las siguientes lineas pueden notificar de la ausencia de archivos.
            Dim t As New List(Of String)
            Dim ien As IDictionaryEnumerator = hs.GetEnumerator
            While ien.MoveNext
                Dim kvp As DictionaryEntry = ien.Current
                t.Add(kvp.Key)
            End While

            RaiseEvent NotifyFilesNotFound(nodo.Text, t)
        End If
        ' The Tag is attached last; SaveProject and GetJiProj read it back from the root node.
        nodo.Tag = New ProjectManagement(UltraStrings.GetFolder(nodo.Name), nodo.Text, Me, Project)

        'We finished with the Treeview :)         
        Return nodo
    End Function

    ''' <summary>
    ''' Creates the project folder if needed, plus an empty main file named from the lowercased
    ''' project name and DefaultFileExtension. On a name clash it numbers from 2: with app.cxs
    ''' present, it tries app2.cxs, then app3.cxs. ProjectLocation is concatenated directly, so it
    ''' must end with a separator.
    ''' </summary>
    Friend Sub CreateNewProject(ByVal ProjectName As String, ByVal ProjectLocation As String)
        If Not Directory.Exists(ProjectLocation) Then
            Directory.CreateDirectory(ProjectLocation)
        End If

        Dim fname As String = ProjectName.ToLower
        If File.Exists(ProjectLocation & fname & DefaultFileExtension) Then
            Dim i As Integer = 2
            While File.Exists(ProjectLocation & fname & CStr(i) & DefaultFileExtension)
                i += 1
            End While
            fname &= CStr(i)
        End If

        Dim mainfilename As String = fname & DefaultFileExtension
        Dim fs As FileStream = Persistence.SecureFileStream(ProjectLocation & mainfilename, FileMode.Create, FileAccess.ReadWrite)
        If fs Is Nothing Then
            IOUtils.Msg("The new project has not been created properly.")
            Exit Sub
        End If
        fs.Close()

        Dim Project As New JiProj
        Project.ProjectName = ProjectName
        Project.MainFile = mainfilename
        Project.OriginalDiskLocation = UltraStrings.MTrim(ProjectLocation)
        Project.Files = New List(Of Document)
        Dim D As New Document
        D.Filename = mainfilename
        ' The main document starts open, with the cursor at the origin.
        D.CursorPos = New Drawing.Point(0, 0)
        D.DocumentOpen = True
        D.SplitView = False
        Project.Files.Add(D)
        Dim nd As TreeNode = LoadProjectNode(Project)
        ' The new path is appended at the end, so a new project does not become the main project
        ' here.
        ReDim Preserve MyExplorer.ProjectsList(UBound(MyExplorer.ProjectsList) + 1)
        MyExplorer.ProjectsList(UBound(MyExplorer.ProjectsList)) = GetNodeLocationInDisk(nd) & nd.Text & ".jiproj"
        RaiseEvent RefreshCompiler()
        ' Keyed by the main file's absolute path, as LoadSolution announces and ClearAll removes it.
        RaiseEvent NewCompilationCluster(GetNodeLocationInDisk(nd) & Project.MainFile)
        Modified = True
    End Sub

    ''' <summary>
    ''' LoadFiles takes the files in directory treated as a node and fill the path tree. It's a recursive function
    ''' </summary>
    ''' <param name="Node">Should be the Treenode with the directory</param>
    ''' <remarks></remarks>
    Friend Sub LoadFiles(ByVal Node As TreeNode, ByVal Project As JiProj, ByVal FileCache As Hashtable)
        'Declare an array that will save the names of the .xxx archives
        ' Mono lists a folder given as "dir\" as "dir\/name": each name gets the "\" form of the keys.
        Dim arrFic As String() = Directory.GetFiles(GetNodeLocationInDisk(Node)).Select(Function(F) F.Replace("\/", "\").Replace("/", "\")).ToArray
        ' Absolute main-file path built from the root's location plus the project's MainFile; it
        ' is used to pick out the main source node.
        Dim mainfname As String = UltraStrings.ProcessFileModifiers(GetNodeLocationInDisk(GetRootNode(Node)) & Project.MainFile)
        If Node.Nodes.Count > 0 Then
            Dim resb As New List(Of TreeNode)
            'first lets clean up previous failed to load tree nodes. Its better to loose data trying to avoid mem leaks.             
            For Each lnode As TreeNode In Node.Nodes
                If lnode.NodeFont Is UnselectedFont Then
                    resb.Add(lnode)
                End If
            Next

            If resb.Count > 0 Then
                For Each n As TreeNode In resb
                    Node.Nodes.Remove(n)
                Next
            End If
        End If

        For Each sFic As String In arrFic
            If FileCache.ContainsKey(sFic) Then
                Dim Doc As Document = FileCache.Item(sFic)
                Doc.Filename = sFic
                Dim Cancel As Boolean = False
                ' Handlers may veto a file. A vetoed file stays in the cache and is later reported
                ' as not found.
                RaiseEvent RequestLoadFile(Doc, Cancel)
                If Not Cancel Then
                    ' Removal marks the file as found for LoadProjectNode's missing-files report.
                    FileCache.Remove(sFic)
                    Dim MyNode As TreeNode = Node.Nodes.Add(UltraStrings.GetShortFileName(sFic))
                    ' The node's location ends with a backslash after its own name; it is trimmed
                    ' before comparing with the main-file path.
                    Dim nl As String = GetNodeLocationInDisk(MyNode)
                    If nl.EndsWith("\") Then nl = Microsoft.VisualBasic.Left(nl, Len(nl) - 1)
                    If nl = mainfname Then
                        MyNode.ImageIndex = CustomImageList.ImageType.MainSourceFile
                        RaiseEvent RequestSetCompilerConfiguration(Doc, Project.CompilerConfig)
                    Else
                        MyNode.ImageIndex = CustomImageList.ImageType.SourceFile
                    End If
                    MyNode.SelectedImageIndex = MyNode.ImageIndex
                End If
            ElseIf MyExplorer.ButShowAllFiles.Checked Then
                'Se agregará el archivo con las propiedades de archivo no cargado.
                Dim MyNode As TreeNode = Node.Nodes.Add(UltraStrings.GetShortFileName(sFic))
                MyNode.ImageIndex = CustomImageList.ImageType.SourceFile
                MyNode.SelectedImageIndex = MyNode.ImageIndex
                MyNode.NodeFont = UnselectedFont
                MyNode.ForeColor = SystemColors.GrayText
            End If
        Next
    End Sub

    ''' <summary>
    ''' LoadFolders shoul be used when the base directory and basetreenode is loaded, and we want to add all child directories.
    ''' <c>BaseTreeNode</c> is the treenode to add.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub LoadFolders(ByVal BaseTreeNode As TreeNode, ByVal Project As JiProj, ByVal FilesCache As Hashtable)
        'Primero buscamos los directorios que existen dentro del path
        Dim arrDir As String() = Directory.GetDirectories(GetNodeLocationInDisk(BaseTreeNode))
        ' Recurses depth-first into each subfolder before listing this folder's files, so files in
        ' deeper folders are placed first.
        For Each sname As String In arrDir
            If UltraStrings.GetShortFileName(sname).StartsWith(".") AndAlso IgnoreDotFolders Then
            Else
                Dim Nd As New TreeNode
                Nd.Name = sname
                Nd.Text = UltraStrings.GetShortFileName(sname)
                BaseTreeNode.Nodes.Add(Nd)
                LoadFolders(Nd, Project, FilesCache)
                Nd.ImageIndex = CustomImageList.ImageType.Folder
                Nd.SelectedImageIndex = Nd.ImageIndex
            End If
        Next
        LoadFiles(BaseTreeNode, Project, FilesCache)
    End Sub

    ''' <summary>
    ''' Caluclates the hierarchy referenced in the tree knowing its base node.
    ''' </summary>
    ''' <param name="BaseTreeNode"></param>
    ''' <returns></returns>
    Friend Function GetNodeLocationInDisk(ByVal BaseTreeNode As TreeNode) As String
        ' Walks up to the root, prefixing each node's Text and a backslash, then prepends the
        ' root's Name. Root Name "C:\p\", folder "src" and file "a.cxs" give "C:\p\src\a.cxs\",
        ' and callers trim the last backslash for files. A root node returns its Name alone.
        Dim MyNode As TreeNode = BaseTreeNode
        Dim strPath As String = ""
        While Not MyNode.Parent Is Nothing
            strPath = MyNode.Text & "\" & strPath
            MyNode = MyNode.Parent
        End While
        Return MyNode.Name & strPath
    End Function

    ''' <summary>
    ''' Return false if the file was not found in the solution.
    ''' </summary>
    Function SelectFileName(ByVal FullPath As String) As Boolean
        Dim N As TreeNode = LocateSolutionNode(FullPath)
        If N IsNot Nothing Then
            MyExplorer.SolutionTree.SelectedNode = N
            Return True
        Else
            Return False
        End If
    End Function

    Function OpenFileName(ByVal FullPath As String) As Boolean
        ' Selects the matching node, then opens it through the explorer's double-click handler;
        ' returns False when no node matches.
        Dim N As TreeNode = LocateSolutionNode(FullPath)
        If N IsNot Nothing Then
            MyExplorer.SolutionTree.SelectedNode = N
            MyExplorer.NodeDoubleClick(N)
            Return True
        Else
            Return False
        End If
    End Function

    ' Locates existing nodes in cash found fastly.         
    Friend Function LocateSolutionNode(ByVal Filename As String) As TreeNode
        ' Linear scan over every node in the solution, roots included.
        Dim L As List(Of TreeNode) = GenerateFullNodesList()
        ' Both names are read alike, whichever separator each was built with.
        Filename = UltraStrings.ProcessFileModifiers(Filename)
        For Each Node As TreeNode In L
            If UltraStrings.ProcessFileModifiers(GetNodeLocationInDisk(Node)) = Filename Then Return Node
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' This will allow to generate a full node list. This is needed in the modification of every single Node.
    ''' </summary>
    ''' <returns>Returns a generic.list of treenodes.</returns>
    Friend Function GenerateFullNodesList() As List(Of TreeNode)
        ' Pre-order list of all nodes: each root followed by its descendants.
        Dim Nlist As New List(Of TreeNode)


        For Each N As TreeNode In MyExplorer.SolutionTree.Nodes
            Nlist.Add(N)
            AddTreeNodesToList(N, Nlist)
        Next

        Return Nlist
    End Function

    Friend Function GenerateProjectNodesList(ByVal Node As TreeNode) As List(Of TreeNode)
        ' Same pre-order walk for one subtree, without the given node itself.
        Dim Nlist As New List(Of TreeNode)


        For Each N As TreeNode In Node.Nodes
            Nlist.Add(N)
            AddTreeNodesToList(N, Nlist)
        Next

        Return Nlist
    End Function

    Sub AddTreeNodesToList(ByVal node As TreeNode, ByVal MyList As List(Of TreeNode))
        ' Adds all treenodes inside the node recursively to the list.
        For Each N As TreeNode In node.Nodes
            MyList.Add(N)
            If N.Nodes.Count > 0 Then AddTreeNodesToList(N, MyList)
        Next
    End Sub

    Function GetRootNode(ByVal node As TreeNode) As TreeNode

        While node.Parent IsNot Nothing
            node = node.Parent
        End While
        Return node
    End Function

    ''' <summary>
    ''' The project data lives in the root node's Tag as a ProjectManagement; the function returns
    ''' Nothing when the Tag is empty.
    ''' </summary>
    Function GetJiProj(ByVal node As TreeNode) As JiProj
        Dim rootnode As TreeNode = GetRootNode(node)
        If rootnode IsNot Nothing Then
            Dim pM As ProjectManagement = rootnode.Tag
            If pM IsNot Nothing Then Return pM.SerializableProject
        End If
        Return Nothing
    End Function

    Function GetJiProj(ByVal filename As String) As JiProj
        Dim tnode = GetNodeFromFileName(filename, True)
        If tnode IsNot Nothing Then
            Return GetJiProj(tnode)
        Else
            Return Nothing
        End If
    End Function

    Function GetNodeFromFileName(ByVal Filename As String, ByVal IgnoreGray As Boolean) As TreeNode
        Filename = UltraStrings.ProcessFileModifiers(Filename)
        Dim L As List(Of TreeNode) = GenerateFullNodesList()
        If L Is Nothing Then Return Nothing
        For Each Node As TreeNode In L
            If UltraStrings.ProcessFileModifiers(GetNodeLocationInDisk(Node)) = Filename Then
                If IgnoreGray Then
                    ' Gray nodes are show-all entries that are not in the project. Skipping them
                    ' keeps the search going for a loaded node with the same path.
                    If Node.ForeColor = SystemColors.GrayText Then
                        Continue For
                    End If
                End If
                Return Node

            End If
        Next
        Return Nothing
    End Function

    Function GetProjectNameFromFileName(ByVal Filename As String) As String
        Dim nf As TreeNode = GetNodeFromFileName(Filename, True)
        If nf IsNot Nothing Then
            nf = GetRootNode(nf)
            If nf IsNot Nothing Then Return nf.Text
        End If
        Return ""
    End Function

    Function GetMainFileFromFileName(ByVal filename As String) As String
        ' Finds the project that holds the file, then returns its first main source node in
        ' pre-order, without the trailing backslash; returns empty when there is none.
        Dim nf = GetNodeFromFileName(filename, True)
        If nf Is Nothing Then Return ""
        nf = GetRootNode(nf)
        If nf Is Nothing Then Return ""
        Dim MyNodes As List(Of TreeNode) = GenerateProjectNodesList(nf)
        For Each N As TreeNode In MyNodes
            If N.ImageIndex = CustomImageList.ImageType.MainSourceFile Then
                Dim str As String = GetNodeLocationInDisk(N)
                If str.EndsWith("\") Then str = Microsoft.VisualBasic.Left(str, Len(str) - 1)
                Return str
            End If
        Next
        Return ""
    End Function

    Function GetMainFileOfMainProject() As String
        ' Uses the first root node marked MainProject. A found path is cached, but an empty result
        ' is not, so the scan repeats on the next call.
        If mainFileCache <> "" Then Return mainFileCache
        Dim RNode As TreeNode = Nothing
        For Each N As TreeNode In MyExplorer.SolutionTree.Nodes
            If N.ImageIndex = CustomImageList.ImageType.MainProject Then RNode = N : Exit For
        Next

        If RNode Is Nothing Then Return ""
        For Each N As TreeNode In GenerateProjectNodesList(RNode)
            If N.ImageIndex = CustomImageList.ImageType.MainSourceFile Then
                Dim str As String = GetNodeLocationInDisk(N)
                If str.EndsWith("\") Then str = Microsoft.VisualBasic.Left(str, Len(str) - 1)
                mainFileCache = str
                Return str
            End If
        Next
        mainFileCache = ""
        Return ""
    End Function

End Class
