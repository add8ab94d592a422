Imports QWhale.Syntax
Imports JungleCore

''' <summary>
''' Maneja los archivos abiertos en el Ide y ofrece buscar por un nombre y encontrar el archivo editor asociado
''' Puede parecer un poco complicado el uso de sus metodos y propiedades pero es mejor pasar un rato decifrando que
''' encargarse uno mismo de buscar si el archivo está cargado, y si no lo está, crearlo, asociarlo, manejar problemas de ocultación, etc..
''' </summary>
Class DocCollection
    'Cada Editor guarda internamente el nombre de su archivo asociado en su propiedad "filename"
    'Todos los archivos tabulados que se abren estan en esta colección contenidos en la propiedad "DocumentFile"
    Friend Shared Files As New ObjectModel.Collection(Of BaseLanguage)
    Friend Shared LoadError As String
    Friend Shared _RecentSolutions As New RecentsHistory
    Friend Shared _RecentDocuments As New RecentsHistory

    ''' <summary>
    ''' The history file is read on first use only; later calls return the same list.
    ''' </summary>
    Friend Shared Function RecentSolutions() As RecentsHistory
        If _RecentSolutions.Loaded = False Then
            _RecentSolutions.Load(SolutionsHistoryFile) 'Recents History are lazy loaded
        End If
        Return _RecentSolutions
    End Function
    Friend Shared Function RecentDocuments() As RecentsHistory
        If _RecentDocuments.Loaded = False Then
            _RecentDocuments.Load(DocumentsHistoryFile)
        End If
        Return _RecentDocuments
    End Function

    ''' <summary>
    ''' Runs once, on first use of the class, so the close handler is attached a single time per
    ''' process.
    ''' </summary>
    Shared Sub New()
        AddHandler StartUp.Padre.JungleCloses, AddressOf ClosingJungle
    End Sub

    Public Shared Function SolutionsHistoryFile() As String
        Return JungleCore.Persistence.Folders.Settings & "\solutionshistory.txt"
    End Function

    Public Shared Function DocumentsHistoryFile() As String
        Return JungleCore.Persistence.Folders.Settings & "\documentshistory.txt"
    End Function

    Public Shared Sub ClosingJungle()
        ' Loading first means each file is written back from its stored entries, not from an empty
        ' list that was never read this session.
        If Not RecentSolutions.Loaded Then RecentSolutions.Load(SolutionsHistoryFile)
        If Not RecentDocuments.Loaded Then RecentDocuments.Load(DocumentsHistoryFile)
        RecentSolutions.Save(SolutionsHistoryFile)
        RecentDocuments.Save(DocumentsHistoryFile)
    End Sub

    ''' <summary>
    ''' Relative paths resolve against the current directory. Invalid path characters make
    ''' GetFullPath throw.
    ''' </summary>
    Public Shared Function QuickFullPath(path As String) As String
        Return System.IO.Path.GetFullPath(path)
    End Function

    ''' <summary>
    ''' Full path to NTFS file ID. An ID of 0 means "no ID" and never counts as a match.
    ''' </summary>
    Private Shared fileCache As New Dictionary(Of String, ULong)

    ''' <summary>
    ''' Cargas un archivo en memoria y le crea su DocumentoEditor si no tenía uno actualmente
    ''' </summary>
    ''' <param name="standalone">Indica si es o no un archivo independiente dentro de JI o asociado a un proyecto</param>
    ''' <returns>Un puntero al DocumentoEditor abierto. Si el archivo ya estaba abierto, devuelve un puntero a su editor asociado</returns>    
    Public Shared Function OpenAndShowFile(ByVal filename As String, ByVal standalone As Boolean) As BaseLanguage
        If filename Is Nothing OrElse filename.Equals("") Then
            Return Nothing
        Else
            filename = QuickFullPath(filename)
        End If

        ' A file already in memory is reused. LoadAFile would return Nothing for it.
        Dim loadedEditor As BaseLanguage = GetFileLoaded(filename)
        If loadedEditor IsNot Nothing Then
            If Not loadedEditor.EditorOpen Then
                loadedEditor.EditorOpen = True ' we do not like this , should be activated automatically by the open method of the editor control
            Else
                'Editor already loaded and visible
                loadedEditor.EditorControl.Open(TD.SandDock.WindowOpenMethod.Activate)
            End If


            ' A project request turns a stand-alone file into a project file. A stand-alone
            ' request never turns it back.
            If loadedEditor.IsStandAlone And Not standalone Then
                loadedEditor.IsStandAlone = False
            ElseIf loadedEditor.IsStandAlone = False And standalone Then
            End If

            Return loadedEditor
        Else
            ' On failure the reason is left in LoadError.
            Dim Editor As BaseLanguage = LoadAFile(filename, standalone)
            If Editor Is Nothing Then
                Return Nothing
            Else
                Editor.Ev_DocumentLoaded()

                'Dar la oportunidad cargada para hacer los documentos visibles
                If Editor.EditorOpen = False Then
                    Editor.EditorOpen = True
                Else
                    Editor.EditorControl.Open()
                End If

                Return Editor
            End If
        End If
    End Function
    ''' <summary>
    ''' Trata de cargar la información del archivo en JungleIde si está abierto
    ''' </summary>
    Public Shared Sub SetDocumentProperties(Doc As JungleSolutionExplorer.Document)
        ' Does nothing when the file is not loaded. Values go into the Serializer, which is
        ' created on first need.
        Dim Editor As BaseLanguage = GetFileLoaded(Doc.Filename)
        If Editor Is Nothing Then Exit Sub

        'solo leer los datos del serializador
        If Editor.Serializer Is Nothing Then Editor.Serializer = New EditorStatusPersistence

        Editor.Serializer.SerializerDocPos1 = Doc.CursorPos

        ' Outlining is copied only when StartUp.Registered is set.
        If StartUp.Registered Then          'if its a Pro edition.
            Editor.Serializer.Outlining1 = Doc.OutLiningSerialization
            Editor.Serializer.Outlining2 = Doc.OutLiningSplitSerialization
        End If

        ' The document stores the vertical flag and the serializer stores the horizontal one, so
        ' the value is inverted here and again in FillDocObject.
        Editor.Serializer.SplitIsHorizontal = Not Doc.SplitIsVertical
        Editor.Serializer.SplitSize = Doc.SplitSize
        Editor.Serializer.Split = Doc.SplitView

        ' Logica para alinear los bookmarks
        If Doc.Bookmarks IsNot Nothing Then
            For Each Mark As Point In Doc.Bookmarks
                ' Each mark is applied on its own. One that fails is skipped and the rest still go
                ' in.
                Try
                    Editor.TextSource.BookMarks.ToggleBookMark(Mark, Integer.MaxValue)
                Catch
                End Try

            Next
        End If

        'alinear visibilidad editor
        If Editor.EditorOpen <> Doc.DocumentOpen Then
            Editor.EditorOpen = Doc.DocumentOpen
        End If

        'Alinear las guid
        If Editor.EditorOpen Then
            ' Only an open editor has a dock control to update. An empty DocGUID keeps the
            ' control's own Guid, and PersistState is set only when the Guid is replaced.
            If Not Editor.EditorControl.Guid.ToString = Doc.DocGUID AndAlso Doc.DocGUID <> "" Then
                Editor.EditorControl.Guid = New Guid(Doc.DocGUID)
                Editor.EditorControl.PersistState = True
            End If
        End If

    End Sub
    Public Shared Function LoadAFile(filename As String, Standalone As Boolean) As BaseLanguage
        If filename Is Nothing OrElse filename.Equals("") Then
            Return Nothing
        Else
            filename = QuickFullPath(filename)
        End If

        ' Returns Nothing when the file is already loaded. Callers that want the existing editor
        ' go through OpenAndShowFile or GetFileLoaded.
        If GetFileLoaded(filename) IsNot Nothing Then Return Nothing

        Dim FileExtension As String = UltraStrings.GetShortFileName(filename)
        'fileExtension solo debe tener la extension quitarle el nombre al archivo
        Do While InStr(FileExtension, ".") <> 0
            FileExtension = Mid(FileExtension, InStr(FileExtension, ".") + 1)
        Loop

        'Crear un documento de manejo
        Dim Editor As BaseLanguage = LanguagesManager.CreateDocManagerForExtension(FileExtension)

        If Editor Is Nothing Then
            ' a lot of reports from a file has a unknown extension . It happens when we try to load very old projects
            LoadError = "The file " & UltraStrings.GetShortFileName(filename) & " has a unknown extension and can't be loaded."
            Return Nothing
        End If

        ' The editor joins Files only after its text has loaded, so a read error leaves nothing
        ' registered. LoadError is overwritten on every failure and is not cleared on success.
        Try
            Editor.FileName = filename
            Editor.TextSource.Text = UltraStrings.LoadTextfile(filename)
            Editor.IsStandAlone = Standalone
            Files.Add(Editor)
            StartUp.Padre.DcSuperTree1.NotifyChanges(Editor)
            ' Only stand-alone files update the language tool combos here.
            If Editor.IsStandAlone = True Then
                Editor.UpdateLangToolCombos()
            End If
            Return Editor
        Catch ex As Exception
            LoadError = (ex.Message)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Libera un documento de la memoria
    ''' </summary>
    Public Shared Sub FreeDocument(Editor As BaseLanguage)
        'Si está abierto el documento para editarlo hay que cerrarlo
        If Editor.EditorOpen Then Editor.EditorOpen = False

        'Liberar recursos antes de liberar el documento de la memoria
        Editor.ClearResources()

        'Eliminar el archivo temporal si es que aun existe
        If System.IO.File.Exists(Editor.RedirectDiscLocation) Then
            ' If the temp file cannot be deleted, freeing continues.
            Try
                Kill(Editor.RedirectDiscLocation)
            Catch ex As Exception

            End Try
        End If

        'Quitar el archivo de la lista de Files
        If Files.Contains(Editor) Then
            ' The tree entry is removed only when the editor was in Files.
            Files.Remove(Editor)
            StartUp.Padre.DcSuperTree1.RemoveDocument(Editor)
            Editor = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Da el objeto DocumentFile de la Ultistrings responsable del archivo que está cargado
    ''' </summary>
    ''' <param name="Filename">Nombre del archivo a buscar</param>
    ''' <returns>El objeto DocRedirect si lo tiene cargado</returns>
    ''' <remarks>
    ''' FILENAME DEBE SER EL NOMBRE DEL ARCHIVO CON LA ENCAPSULACION /, MANEJAR TODOS LOS TEMAS DE LOS ARCHIVOS CON 8 CARACTERES
    ''' SE HARA INTERNAMENTE EN LA RUTINA
    ''' </remarks>
    Public Shared Function GetFileLoaded(Filename As String) As BaseLanguage
        ' Plain path comparison comes first. With the "UseNTFFileID" preference on, a matching
        ' file ID also counts, so another path to the same file on disk finds its editor.
        If Filename Is Nothing Or Filename = "" Then Return Nothing
        Try
            Filename = QuickFullPath(Filename)
        Catch ex As Exception
            ' A path GetFullPath rejects is still searched, with forward slashes turned into
            ' backslashes.
            Filename = Filename.Replace("/", "\")
        End Try


        Dim fileID As ULong = 0

        ' File IDs are looked up only for files that exist, and each path is queried once and then
        ' served from fileCache.
        If System.IO.File.Exists(Filename) And CBool(Preferences.Prefs.Page("General").Value("UseNTFFileID", False)) Then
            If Not fileCache.ContainsKey(Filename) Then
                fileID = JungleWindowsExplorerIntegration.WinAPI.GetFileID(Filename)
                fileCache.Add(Filename, fileID)
            Else
                fileCache.TryGetValue(Filename, fileID)
            End If

        End If

        For Each Editor As BaseLanguage In Files
            If UltraStrings.StrEquals(Editor.FileName, Filename, -1) Then
                Return Editor
            ElseIf fileID <> 0 Then
                ' An editor's ID is filled in the first time it takes part in a comparison.
                If Editor.fileID = 0 And CBool(Preferences.Prefs.Page("General").Value("UseNTFFileID", False)) Then
                    If Not fileCache.ContainsKey(Editor.FileName) Then
                        Editor.fileID = JungleWindowsExplorerIntegration.WinAPI.GetFileID(Editor.FileName)
                        fileCache.Add(Editor.FileName, Editor.fileID)
                    Else
                        fileCache.TryGetValue(Editor.FileName, Editor.fileID)
                    End If
                End If

                If Editor.fileID = fileID And Editor.fileID <> 0 Then
                    Return Editor
                End If
            End If

        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Indica si un archivo está cargado o no
    ''' </summary>
    ''' <param name="filename">Archivo a buscar</param>
    ''' <returns>True si está cargado</returns>
    Public Shared Function IsFileLoaded(filename As String) As Boolean
        Return (GetFileLoaded(filename) IsNot Nothing)
    End Function

    ''' <summary>
    ''' The reverse of SetDocumentProperties: it copies the editor state into Doc. Returns True only
    ''' when the matching editor has no control but has a Serializer. In that case it stops at once
    ''' and leaves Doc.Bookmarks as it was. Every other match goes on through the loop and ends with
    ''' False.
    ''' </summary>
    Public Shared Function FillDocObject(Doc As JungleSolutionExplorer.Document) As Boolean
        'al no pasar parametros solo sirve para rellenar los datos no visibles
        For Each [Each] As BaseLanguage In Files
            If UltraStrings.StrEquals(UltraStrings.ProcessFileModifiers([Each].FileName), UltraStrings.ProcessFileModifiers(Doc.Filename), -1) Then
                Doc.DocumentOpen = [Each].EditorOpen

                If [Each].EditorControl IsNot Nothing AndAlso [Each].EditorControl.Codigo2 IsNot Nothing Then
                    Try
                        ' If the position cannot be read, Doc.CursorPos keeps its previous value.
                        Doc.CursorPos = [Each].EditorControl.Codigo2.Position
                    Catch
                    End Try

                    Doc.SplitIsVertical = ([Each].EditorControl.View2.Dock = DockStyle.Left)
                    Doc.SplitView = [Each].EditorControl.View2.Visible

                    ' The split size is the width when the second view is docked left, otherwise
                    ' the height.
                    If Doc.SplitIsVertical Then
                        Doc.SplitSize = [Each].EditorControl.View2.Width
                    Else
                        Doc.SplitSize = [Each].EditorControl.View2.Height
                    End If


                    If StartUp.Registered Then
                        Dim Serializer As New JungleFS.OutliningSerializer
                        Serializer.LoadRanges([Each].EditorControl.View1)
                        Doc.OutLiningSerialization = Serializer

                        Serializer = New JungleFS.OutliningSerializer
                        Serializer.LoadRanges([Each].EditorControl.View2)
                        Doc.OutLiningSplitSerialization = Serializer
                    End If
                End If

                '---- Alinear la GUId del control con el documento
                If [Each].EditorControl IsNot Nothing Then
                    If [Each].EditorControl IsNot Nothing AndAlso Not [Each].EditorControl.Guid.ToString = Doc.DocGUID Then
                        Doc.DocGUID = [Each].EditorControl.Guid.ToString
                    End If
                Else
                    If [Each].Serializer IsNot Nothing Then
                        Doc.CursorPos = [Each].Serializer.SerializerDocPos1

                        Doc.SplitIsVertical = Not [Each].Serializer.SplitIsHorizontal
                        Doc.SplitSize = [Each].Serializer.SplitSize
                        Doc.SplitView = [Each].Serializer.Split

                        If StartUp.Registered Then
                            Doc.OutLiningSerialization = [Each].Serializer.Outlining1
                            Doc.OutLiningSplitSerialization = [Each].Serializer.Outlining2
                        End If

                        Return True
                    End If

                    ' With no control and no Serializer, a registered edition gets empty
                    ' outlining, so the old ranges are not carried over.
                    If StartUp.Registered Then
                        Doc.OutLiningSerialization = New JungleFS.OutliningSerializer
                        Doc.OutLiningSplitSerialization = New JungleFS.OutliningSerializer
                    End If

                End If

                'Alinear Bookmarks -----------------------------------------
                Doc.Bookmarks = (From BM In [Each].TextSource.BookMarks Select BM.Position).ToList.ToArray
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Crea un archivo en el directorio de Temporales con la extensión indicada
    ''' </summary>
    ''' <param name="extension">Extensión del archivo ( con el punto )</param>
    ''' <returns>Devuelve el editor del archivo creado</returns>
    Public Shared Function CreateATempFile(ByVal extension As String) As BaseLanguage
        ' Picks the first free name: if untitled_1.vb exists or is loaded, untitled_2.vb is tried,
        ' and so on.
        Dim c As Integer = 1

        'Necesitamos estar seguros que la extensión está bien escrita
        extension = UltraStrings.MTrim(extension)
        ' "vb" and ".vb" both become ".vb".
        If Not extension.StartsWith(".") Then
            extension = "." & extension
        End If

        'Buscar un archivo temporal que no exista

        Dim TempFilename As String = Persistence.Folders.Temp & "\untitled_" & c & extension
        Do While System.IO.File.Exists(TempFilename) Or GetFileLoaded(TempFilename) IsNot Nothing
            c = c + 1
            TempFilename = Persistence.Folders.Temp & "\untitled_" & c & extension
        Loop

        Dim FileToCreate As System.IO.FileStream = Persistence.SecureFileStream(TempFilename, IO.FileMode.Create, IO.FileAccess.ReadWrite)

        If FileToCreate IsNot Nothing Then FileToCreate.Close()

        'Devolerle el filename
        Dim editor As BaseLanguage = LoadAFile(TempFilename, True)

        If editor IsNot Nothing AndAlso editor.EditorOpen = False Then
            editor.EditorOpen = True
        End If

        Return editor
    End Function

End Class
