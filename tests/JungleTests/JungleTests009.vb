Imports Jungle
Imports Jungle.MonkeyLanguage
Imports Xunit

Public Class JungleTests009

    ''' <summary>
    ''' The Monkey language as the program registers it at start: it claims .monkey files, puts its
    ''' menu in the main menu, and that menu's "Update Monkey modules database" rebuilds the module
    ''' database from the compiler folder the preferences name.
    ''' </summary>
    <Fact>
    Public Sub TheRegisteredMonkeyLanguageClaimsMonkeyFilesAndRebuildsItsDatabaseFromItsMenu()
        Dim sdk = IO.Path.Combine(IO.Path.GetTempPath(), "sdk009")
        IO.Directory.CreateDirectory(IO.Path.Combine(sdk, "modules", "mymod"))
        IO.File.WriteAllText(IO.Path.Combine(sdk, "modules", "mymod", "greet.monkey"), "Strict" & vbLf & "Function Greet:String(name:String)" & vbLf & "  Return ""Hi "" + name" & vbLf & "End" & vbLf)
        Dim form As New MainForm
        Try
            Preferences.LoadAllPreferences()
            Preferences.Prefs.Page("Monkey").Value("MONKEYFOLDER", "") = sdk
            LanguagesManager.InitAndRegisterLanguages()
            Dim monkey = LanguagesManager.Languages.Single(Function(l) TypeOf l.LanguageInstance Is MonkeyLanguageDocument)
            Assert.Equal("Monkey", monkey.ParserName)
            Assert.Contains("monkey", monkey.Extensions)

            Dim menu = DirectCast(form.MainMenu.Items(4), TD.SandBar.MenuBarItem)
            Assert.Equal("Monkey", menu.Text)
            ' As when the background load at start has ended.
            MonkeyLoader.FirstLoadAttempted = True
            menu.Items.OfType(Of TD.SandBar.MenuButtonItem).First(Function(i) i.Text = "Update Monkey modules database").PerformActivate()
            Dim greet = MonkeyLanguageDocument.MonkModsFramework.Framework.Children.Single(Function(m) m.ModulePath = "mymod.greet")
            Assert.Equal(eKeywordType.Function, greet.Children.Single(Function(k) k.Shortname = "Greet").Kind)
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' A keyword whose members lead back to itself (a local that holds Self) is cloned down to the
    ''' depth limit with no empty entries, and as deep each time.
    ''' </summary>
    <Fact>
    Public Sub AKeywordThatLeadsBackToItselfIsClonedWithNoEmptyEntries()
        Dim node As New KeyWord With {.Shortname = "Node", .Children = New List(Of KeyWord)}
        node.Children.Add(node)
        Dim depths As New List(Of Integer)
        For i = 1 To 2
            Dim clone = node.SemiClone(True), depth = 1
            While clone.Children.Any
                clone = clone.Children.Single()
                depth += 1
            End While
            depths.Add(depth)
        Next
        Assert.Equal({100, 100}, depths)
    End Sub

End Class
