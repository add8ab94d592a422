Imports Jungle
Imports Jungle.MonkeyLanguage

''' <summary>The program as the tests start it: its main form with the preferences naming stubs/monkey, and Monkey files in its editors.</summary>
Friend Module TestProgram

    ''' <summary>The stand-in Monkey SDK of this checkout (stubs/monkey).</summary>
    Function MonkeySdk() As String
        Dim sdk = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.Directory.Exists(IO.Path.Combine(sdk, "stubs", "monkey", "bin"))
            sdk = IO.Path.GetDirectoryName(sdk.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        Return IO.Path.Combine(sdk, "stubs", "monkey")
    End Function

    ''' <summary>The program's main form (the one AppPath reads its folder from) with the Monkey language registered, as at start.</summary>
    Function StartForm() As MainForm
        Dim form = Global.Jungle.My.MyProject.Forms.MainForm
        ' Output is handed to the window's thread, as in the running program.
        Dim handle = form.Handle
        Preferences.LoadAllPreferences()
        Preferences.Prefs.Page("Monkey").Value("MONKEYFOLDER", "") = MonkeySdk()
        LanguagesManager.InitAndRegisterLanguages()
        MonkeyLoader.FirstLoadAttempted = True ' as when the background load at start has ended
        Return form
    End Function

    ''' <summary>A Monkey file, in a folder of its own, opened stand-alone in an editor of the form, as File > Open document does.</summary>
    Function OpenMonkey(form As MainForm, name As String, text As String) As MonkeyLanguageDocument
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "jungletests", Guid.NewGuid().ToString("N"), name)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, text)
        Dim doc = DirectCast(DocCollection.LoadAFile(file, True), MonkeyLanguageDocument)
        doc.EditorOpen = True
        form.CurrentEditor = doc.EditorControl ' as when its tab is entered
        Return doc
    End Function

    ''' <summary>Runs the window's messages until done or the time is up, as the program's loop does.</summary>
    Sub Pump(milliseconds As Integer, done As Func(Of Boolean))
        Dim deadline = Now.AddMilliseconds(milliseconds)
        While Now < deadline AndAlso Not done()
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
    End Sub

End Module
