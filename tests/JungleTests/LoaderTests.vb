Imports System.IO
Imports System.Xml.Serialization
Imports Jungle
Imports Jungle.MonkeyLanguage
Imports JungleIde.TemplatingSystem
Imports JungleSolutionExplorer
Imports JungleSystemPersistence
Imports Xunit

Public Class LoaderTests

    Private Shared Function NewFolder(name As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "loadertests-" & name & "-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub ModuleDatabaseIsBuiltSavedAndLoadedBackUntilAModuleIsNewer()
        If Environment.GetEnvironmentVariable("JUNGLEIDEFRAMEWORK") Is Nothing Then Environment.SetEnvironmentVariable("JUNGLEIDEFRAMEWORK", NewFolder("data"))
        Dim compiler As String = NewFolder("sdk")
        Dim source As String = Path.Combine(compiler, "modules", "game", "shapes.monkey")
        Directory.CreateDirectory(Path.GetDirectoryName(source))
        File.WriteAllText(source, "Strict" & vbLf & "Class Circle" & vbLf & vbTab & "Field radius:Float" & vbLf & "End" & vbLf &
                                  "Function Area:Float(c:Circle)" & vbLf & vbTab & "Return 0" & vbLf & "End" & vbLf &
                                  "Global sizes:Int[]" & vbLf & "Interface Container<T>" & vbLf & "End" & vbLf)
        Preferences.Prefs = New AppProperties
        Preferences.Prefs.Page("Monkey") = New SettingsPage
        Preferences.Prefs.Page("Monkey").Value("MONKEYFOLDER", "f") = compiler
        Preferences.Prefs.Page("Monkey").Value("Extensions", "f") = ".monkey"
        Preferences.Prefs.Page("Monkey").Value("Optimizedb", "f") = "False"
        Dim shapes = Function() MonkeyLanguageDocument.MonkModsFramework.Framework.Children.Single(Function(m) m.ModulePath = "game.shapes")

        MonkeyLoader.BuildFramework()
        ' A changed module that is still older than the database: the saved database is read.
        File.WriteAllText(source, "Strict" & vbLf & "Class Square" & vbLf & "End" & vbLf)
        File.SetLastWriteTime(source, Now.AddHours(-1))
        MonkeyLanguageDocument.MonkModsFramework = Nothing
        MonkeyLoader.LoadMonkey()
        Assert.Contains(shapes().Children, Function(k) k.Kind = eKeywordType.Class AndAlso k.Shortname = "Circle")
        Assert.Contains(shapes().Children, Function(k) k.Kind = eKeywordType.Function AndAlso k.Shortname = "Area")
        Assert.True(shapes().Children.Single(Function(k) k.Shortname = "sizes").Array)
        Assert.Equal("T", shapes().Children.Single(Function(k) k.Shortname = "Container").GenericsTemplate.Single().Shortname)

        ' A module newer than the database: it is built again.
        File.SetLastWriteTime(source, Now.AddHours(1))
        MonkeyLoader.LoadMonkey()
        Assert.Equal({"Square"}, shapes().Children.Select(Function(k) k.Shortname))

        ' A database cut short is built again, and the database saved then is read back.
        Dim db As String = JungleCore.Persistence.Folders.Settings() & "\MonkeyDB.dat"
        Dim bytes = File.ReadAllBytes(db)
        File.WriteAllBytes(db, bytes.Take(bytes.Length \ 2).ToArray)
        File.SetLastWriteTime(source, Now.AddHours(-1))
        MonkeyLoader.LoadMonkey()
        File.WriteAllText(source, "Strict" & vbLf & "Class Triangle" & vbLf & "End" & vbLf)
        File.SetLastWriteTime(source, Now.AddHours(-1))
        MonkeyLoader.LoadMonkey()
        Assert.Equal({"Square"}, shapes().Children.Select(Function(k) k.Shortname))
    End Sub

    <Fact>
    Public Sub SolutionFromTheCoreTemplateGetsItsMainProjectRenamed()
        ' The core templates the program ships, copied beside the tests too.
        Dim template As String = Directory.GetDirectories(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Core Templates", "Solutions")).First
        Dim target As String = NewFolder("solution")
        FileIO.FileSystem.CopyDirectory(template, target)
        Dim solutionFile As String = Directory.GetFiles(target, "*.jungle").Single

        Assert.True(TemplatesAPI.RenameMainProject(solutionFile, "Space Game", True))

        Dim projectFile As String = Directory.GetFiles(target, "*.jiproj").Single
        Assert.Equal("Space Game.jiproj", Path.GetFileName(projectFile))
        Using fs As New FileStream(projectFile, FileMode.Open)
            Assert.Equal("Space Game", CType(New XmlSerializer(GetType(JiProj)).Deserialize(fs), JiProj).ProjectName)
        End Using
        Using fs As New FileStream(solutionFile, FileMode.Open)
            Assert.EndsWith("Space Game.jiproj", CType(New XmlSerializer(GetType(JungleSolution)).Deserialize(fs), JungleSolution).Projects(0))
        End Using
    End Sub

End Class
