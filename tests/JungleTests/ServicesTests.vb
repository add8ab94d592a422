Imports Jungle
Imports Jungle.JungleWindowsExplorerIntegration
Imports Xunit

Public Class ServicesTests

    <Fact>
    Public Sub RecentsHistoryKeepsTheLatestFirstOnceEachAndReadsBackWhatItSaved()
        Dim file = IO.Path.GetTempFileName()
        Dim recents As New RecentsHistory
        recents.Load(file)
        Assert.True(recents.Loaded)
        For i = 1 To 12
            recents.AddItem("/p/" & i & ".jungle")
        Next
        recents.AddItem("/P/11.JUNGLE")
        recents.RemoveItem("/p/12.JUNGLE", True)
        recents.Save(file)

        Dim back As New RecentsHistory
        back.Load(file)
        Assert.Equal("/P/11.JUNGLE", back.FirstItem)
        Assert.Equal({"/P/11.JUNGLE", "/p/10.jungle", "/p/9.jungle"}, back.GetList.Take(3))
        Assert.Equal(9, back.GetList.Count)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub AStartWithAFileHandsItToTheRunningProgramThroughAJiofRequest()
        Dim folder = JungleCore.Persistence.Folders.StaticTemporaryFolder()
        Dim file = IO.Path.GetTempFileName()
        Dim before = IO.Directory.GetFiles(folder, "*.jiof").Length
        Assert.True(JungleRunner.CheckStartMode(file))
        Assert.Equal(before, IO.Directory.GetFiles(folder, "*.jiof").Length)

        ' The running program reads a request as MainForm's WindowsExplorerTimer does.
        Dim taken As String = Nothing
        Dim running = Task.Run(Sub()
                                   Dim until = Now.AddSeconds(5)
                                   Do While taken Is Nothing AndAlso Now < until
                                       For Each request In IO.Directory.GetFiles(folder, "*.jiof")
                                           Dim ff = FreeFile()
                                           FileOpen(ff, request, OpenMode.Input, OpenAccess.Read, OpenShare.LockRead, -1)
                                           taken = LineInput(ff)
                                           FileClose(ff)
                                           Kill(request)
                                       Next
                                       Threading.Thread.Sleep(50)
                                   Loop
                               End Sub)
        Assert.False(JungleRunner.CheckStartMode(file))
        running.Wait()
        Assert.Equal(IO.Path.GetFullPath(file), taken)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub GetFileIDIsTheSameForEveryPathToOneFileAndZeroForNone()
        Dim file = IO.Path.GetTempFileName(), other = IO.Path.GetTempFileName()
        Dim folder = IO.Path.GetFileName(IO.Path.GetDirectoryName(file))
        Dim roundabout = IO.Path.Combine(IO.Path.GetDirectoryName(file), "..", folder, IO.Path.GetFileName(file))
        Assert.NotEqual(0UL, WinAPI.GetFileID(file))
        Assert.Equal(WinAPI.GetFileID(file), WinAPI.GetFileID(roundabout))
        Assert.NotEqual(WinAPI.GetFileID(file), WinAPI.GetFileID(other))
        IO.File.Delete(file)
        IO.File.Delete(other)
        Assert.Equal(0UL, WinAPI.GetFileID(file))
    End Sub

    <Fact>
    Public Sub GetParentProcessFindsTheProgramThatStartedAProcess()
        Using child = Process.Start(New ProcessStartInfo("sleep", "2") With {.UseShellExecute = False})
            Assert.Equal(Process.GetCurrentProcess().Id, ParentProcessUtilities.GetParentProcess(child.Id).Id)
            child.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub SolutionLayoutPutsTheWindowsBackAsTheSolutionLeftThemWhileItsPreferenceIsOn()
        Dim solution = IO.Path.Combine(IO.Path.GetTempPath(), "layout009.jungle")
        Dim form As New MainForm
        Try
            Preferences.LoadAllPreferences()
            form.DCConsole.OpenFloating()
            SolutionLayout.SaveLayout(solution)
            form.DCConsole.Close()
            SolutionLayout.LoadLayout(solution)
            Assert.True(form.DCConsole.IsOpen)
            Assert.Equal(TD.SandDock.DockSituation.Floating, form.DCConsole.DockSituation)

            IO.File.Delete(solution & ".JILayout")
            Preferences.Prefs.Page("General").Value("SolutionLayouts", "") = "False"
            SolutionLayout.SaveLayout(solution)
            Assert.False(IO.File.Exists(solution & ".JILayout"))
        Finally
            Preferences.Prefs.Page("General").Value("SolutionLayouts", "") = "True"
            form.Dispose()
        End Try
    End Sub

End Class
