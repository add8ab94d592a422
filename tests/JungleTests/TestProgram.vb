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

    ''' <summary>Answers the modal forms of this thread (message boxes, prompts) as the user would: the next one only when once, else each until disposed.</summary>
    Function AnswerModals(answer As DialogResult, Optional once As Boolean = False) As Timer
        Dim T As New Timer With {.Interval = 50}
        AddHandler T.Tick, Sub()
                               For Each F As Form In Application.OpenForms
                                   If F.Modal And Not F.InvokeRequired Then
                                       If once Then T.Stop()
                                       F.DialogResult = answer
                                       Exit For
                                   End If
                               Next
                           End Sub
        T.Start()
        Return T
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

''' <summary>A stand-in server of stubs/ run with python3 on a free loopback port, ended when the tests using it are done.</summary>
Public MustInherit Class StubServer
    Implements IDisposable
    Public ReadOnly Port As Integer
    ''' <summary>The checkout the tests run from.</summary>
    Public ReadOnly Root As String
    Private ReadOnly Server As Process

    ''' <param name="folder">its folder under stubs/</param>
    ''' <param name="arguments">python3's arguments, {0} standing for the port</param>
    Protected Sub New(folder As String, arguments As String)
        Root = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.Directory.Exists(IO.Path.Combine(Root, "stubs", folder))
            Root = IO.Path.GetDirectoryName(Root.TrimEnd("/"c, "\"c))
        End While
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Server = Process.Start(New ProcessStartInfo("python3", String.Format(arguments, Port)) With {
            .WorkingDirectory = IO.Path.Combine(Root, "stubs", folder), .UseShellExecute = False,
            .RedirectStandardOutput = True, .RedirectStandardError = True})
        For i = 1 To 100
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", Port)
                End Using
                Exit For
            Catch
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Server.WaitForExit()
    End Sub
End Class
