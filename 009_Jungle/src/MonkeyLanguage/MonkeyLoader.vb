Imports System.IO
Imports System.Threading

<Assembly: Runtime.CompilerServices.InternalsVisibleTo("JungleTests")>

Namespace MonkeyLanguage
    ''' <summary>
    ''' Finds the configured compiler folder and loads the module database (the KeyWord tree of
    ''' every module under the compiler's modules folder and the additional modules folder) into
    ''' MonkeyLanguageDocument.MonkModsFramework: read from Settings\MonkeyDB.dat while it is
    ''' fresh, otherwise built by parsing the modules and saved there.
    ''' </summary>
    Public Class MonkeyLoader

        ''' <summary>Set once the load started by BackgroundLoad_Threaded has ended, well or not.</summary>
        Public Shared FirstLoadAttempted As Boolean
        ''' <summary>1 while the database is being loaded, built or saved, else 0.</summary>
        Public Shared LoadingDatabase As Integer
        ''' <summary>Words the Monkey lexer colours as keywords: the top-level names of the language module.</summary>
        Public Shared additionalKW As List(Of String)

        Private Shared _desktopManager As DesktopManager
        ''' <summary>Made on first use (the first-run SDK installer can ask before the main form does).</summary>
        Public Shared Property desktopManager As DesktopManager
            Get
                If _desktopManager Is Nothing Then _desktopManager = New DesktopManager
                Return _desktopManager
            End Get
            Set(value As DesktopManager)
                _desktopManager = value
            End Set
        End Property

        Public Shared Function MonkeyLocation() As String
            Return Preferences.Prefs.Page("Monkey").Value("MONKEYFOLDER", "").TrimEnd("\"c, "/"c)
        End Function

        Private Shared Function DatabaseFile() As String
            Return JungleCore.Persistence.Folders.Settings() & "\MonkeyDB.dat"
        End Function

        ''' <summary>The compiler's modules folder and the additional modules folder, those that exist.</summary>
        Private Shared Function ModuleFolders() As String()
            Dim extra As String = Preferences.Prefs.Page("Monkey").Value("AdditionalModFolder", "").TrimEnd("\"c, "/"c)
            Return {MonkeyLocation() & "\modules", extra}.Where(Function(f) f <> "" AndAlso Directory.Exists(f)).Distinct.ToArray
        End Function

        ''' <summary>
        ''' The source files under a modules folder that an Import can name: Monkey extensions, in
        ''' folders whose names are identifiers (so no .build or .data folders, no templates with
        ''' spaces in their names).
        ''' </summary>
        Private Shared Function ModuleFiles(folder As String) As IEnumerable(Of String)
            Dim exts = Intellisenser.GetMonkeyExtensions().Select(Function(e) e.Trim.ToLowerInvariant)
            Return From f In Directory.GetFiles(folder, "*", SearchOption.AllDirectories)
                   Let dirs = f.Substring(folder.Length + 1).Replace("/"c, "\"c).Split("\"c).Reverse.Skip(1)
                   Where exts.Contains(Path.GetExtension(f).ToLowerInvariant) AndAlso
                       dirs.All(Function(d) Text.RegularExpressions.Regex.IsMatch(d, "^[A-Za-z_][A-Za-z0-9_]*$"))
                   Select f
        End Function

        ''' <summary>Starts LoadMonkey on a background thread once the preferences are loaded.</summary>
        Public Shared Sub BackgroundLoad_Threaded()
            Dim loader As New Thread(
                Sub()
                    Try
                        Do Until Preferences.PrefsLoaded()
                            Thread.Sleep(10)
                        Loop
                        LoadMonkey()
                    Catch ex As Exception
                        StartUp.WriteInConsole("Could not load the Monkey modules database: " & ex.Message, True)
                    Finally
                        FirstLoadAttempted = True
                    End Try
                End Sub)
            loader.IsBackground = True
            loader.Start()
        End Sub

        ''' <summary>Loads the database unless it is loaded already; True when it is.</summary>
        Public Shared Function EnsureMonkeyIsLoaded() As Boolean
            If IsLoaded() Then Return True
            If MonkeyLanguageDocument.Instanceless IsNot Nothing Then Return MonkeyLanguageDocument.Instanceless.StartLanguage()
            LoadMonkey()
            Return IsLoaded()
        End Function

        Private Shared Function IsLoaded() As Boolean
            Return MonkeyLanguageDocument.MonkModsFramework IsNot Nothing AndAlso MonkeyLanguageDocument.MonkModsFramework.Framework IsNot Nothing
        End Function

        ''' <summary>Reads the saved database, or builds and saves it when it is missing or stale.</summary>
        Public Shared Sub LoadMonkey()
            BeginLoading()
            Try
                If Not ReadDatabase() Then Build()
            Finally
                EndLoading()
            End Try
        End Sub

        ''' <summary>Parses every module again and saves the result.</summary>
        Public Shared Sub BuildFramework()
            BeginLoading()
            Try
                Build()
            Finally
                EndLoading()
            End Try
        End Sub

        Public Shared Sub SerializeMonkeyDB()
            BeginLoading()
            Try
                Save()
            Finally
                EndLoading()
            End Try
        End Sub

        ''' <summary>Saves the database on a background thread.</summary>
        Public Shared Sub InvokeSaveMonkeyDB()
            Dim saver As New Thread(AddressOf SerializeMonkeyDB)
            saver.IsBackground = True
            saver.Start()
        End Sub

        ''' <summary>
        ''' One load, build or save at a time (the parser and KeyWord's reading and writing keep
        ''' shared state). A waiting UI thread keeps pumping messages, so the loading thread's
        ''' writes to the console still get through.
        ''' </summary>
        Private Shared Sub BeginLoading()
            While Interlocked.CompareExchange(LoadingDatabase, 1, 0) <> 0
                If Not Thread.CurrentThread.IsBackground Then Application.DoEvents()
                Thread.Sleep(10)
            End While
        End Sub

        Private Shared Sub EndLoading()
            Interlocked.Exchange(LoadingDatabase, 0)
        End Sub

        ''' <summary>
        ''' False when the file is missing or unreadable, was built from other module folders, or a
        ''' module file is newer than it.
        ''' </summary>
        Private Shared Function ReadDatabase() As Boolean
            Dim db As String = DatabaseFile()
            If Not File.Exists(db) Then Return False
            Dim fw As New MonkeyFramework
            Try
                Using fs As New FileStream(db, FileMode.Open, FileAccess.Read)
                    fw.ReadNewKWFromStream(fs)
                End Using
            Catch ex As Exception
                Return False
            End Try
            Dim folders As String() = ModuleFolders()
            If fw.Framework Is Nothing OrElse Not fw.RootModuleFolders.SequenceEqual(folders) Then Return False
            Dim built As Date = File.GetLastWriteTime(db)
            If folders.Any(Function(f) ModuleFiles(f).Any(Function(m) File.GetLastWriteTime(m) > built)) Then Return False
            ' Saved before the targets were known (see Save).
            If fw.Targets.Length = 0 Then fw.Targets = Nothing
            SetFramework(fw)
            Return True
        End Function

        Private Shared Sub Build()
            Dim fw As New MonkeyFramework With {.RootModuleFolders = ModuleFolders()}
            If MonkeyLocation() <> "" AndAlso Directory.Exists(MonkeyLocation()) Then
                fw.Framework = New KeyWord With {.Kind = eKeywordType.Framework, .Children = New List(Of KeyWord)}
                For Each folder In fw.RootModuleFolders
                    For Each file In ModuleFiles(folder)
                        fw.Framework.Children.Add(ParseModule(folder, file))
                    Next
                Next
            End If
            SetFramework(fw)
            If fw.Framework Is Nothing Then Return
            If CBool(Preferences.Prefs.Page("Monkey").Value("Optimizedb", "True")) Then
                ' Each module's imports resolved now and kept in the saved database.
                Dim files As New Dictionary(Of String, KeyWord)
                For Each m In fw.Framework.Children
                    If Not files.ContainsKey(m.DefinitionFile) Then files.Add(m.DefinitionFile, m)
                Next
                For Each m In fw.Framework.Children
                    Intellisenser.GetModulesScope(m, files)
                Next
            End If
            Save()
        End Sub

        ''' <summary>A module file as an Import names it: "mojo\graphics.monkey" is module graphics in context mojo.</summary>
        Private Shared Function ParseModule(folder As String, file As String) As KeyWord
            Dim rel As String = file.Substring(folder.Length + 1).Replace("/"c, "\"c)
            Dim name As String = JungleCore.UltraStrings.GetShortFileName(rel)
            Dim data As New MonkeyParserData With {.IsModuleDatabase = True, .FileOnDisk = folder & "\" & rel, .Text = IO.File.ReadAllText(file),
                .ModuleName = Left(name, InStr(name, ".") - 1),
                .ContextPath = Left(rel, rel.Length - name.Length).TrimEnd("\"c).Replace("\"c, "."c)}
            MonkeyDocParser.ParseDoc(data)
            MonkeyDocLoader.LoadMonkeydoc(data.KeywordResult)
            Return data.KeywordResult
        End Function

        Private Shared Sub SetFramework(fw As MonkeyFramework)
            MonkeyLanguageDocument.MonkModsFramework = fw
            If fw.Framework Is Nothing Then Return
            Dim lang As String = Preferences.Prefs.Page("Monkey").Value("DefaultImport", "") & ".lang"
            additionalKW = (From m In fw.Framework.Children Where m.ModulePath = lang AndAlso m.Children IsNot Nothing
                            From k In m.Children Where k.Kind = eKeywordType.Class OrElse k.Kind = eKeywordType.Interface OrElse k.Kind = eKeywordType.Function
                            Select k.Shortname).Distinct.ToList
        End Sub

        ''' <summary>
        ''' The target list is asked of the compiler later (OrganizeCompiler); until then it is
        ''' saved empty and read back as not known.
        ''' </summary>
        Private Shared Sub Save()
            Dim fw = MonkeyLanguageDocument.MonkModsFramework
            If fw Is Nothing OrElse fw.Framework Is Nothing Then Return
            Dim copy As New MonkeyFramework With {.Targets = If(fw.Targets, New String() {}), .RootModuleFolders = fw.RootModuleFolders, .Framework = fw.Framework}
            Using fs As New FileStream(DatabaseFile(), FileMode.Create, FileAccess.Write)
                copy.WriteToStream(fs)
            End Using
        End Sub

    End Class
End Namespace
