Imports GalmeRex
Imports JungleCore
Imports Xunit

''' <summary>Serves stubs/module-publisher with python3's http.server on a free loopback port.</summary>
Public Class ModulePublisher
    Implements IDisposable
    Public ReadOnly Url As String
    Private ReadOnly Server As Process

    Public Sub New()
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.Directory.Exists(IO.Path.Combine(dir, "stubs", "module-publisher"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd("/"c, "\"c))
        End While
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Server = Process.Start(New ProcessStartInfo("python3", "-m http.server --bind 127.0.0.1 " & port) With {
            .WorkingDirectory = IO.Path.Combine(dir, "stubs", "module-publisher"), .UseShellExecute = False,
            .RedirectStandardOutput = True, .RedirectStandardError = True})
        Url = "http://127.0.0.1:" & port & "/"
        For i = 1 To 100
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", port)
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

Public Class GalmeRexTests
    Implements IClassFixture(Of ModulePublisher), IDisposable
    Private ReadOnly Publisher As ModulePublisher
    Private ReadOnly Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "galmerex-" & Guid.NewGuid().ToString("N"))

    Public Sub New(publisher As ModulePublisher)
        Me.Publisher = publisher
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If IO.Directory.Exists(Root) Then IO.Directory.Delete(Root, True)
    End Sub

    ''' <summary>Installs a module as Monkey keeps it: NAME/NAME.monkey with NAME.lmbs beside it.</summary>
    Private Function Install(name As String, version As String) As ModSignature
        Dim folder = IO.Path.Combine(Root, "modules", name)
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllText(IO.Path.Combine(folder, name & ".monkey"), "old")
        Dim sig As New ModSignature With {.Name = name, .VersionString = version, .UpdateURL = Publisher.Url & name & ".lmbs"}
        sig.Save(IO.Path.Combine(folder, name & ".lmbs"))
        Return sig
    End Function

    <Fact>
    Public Sub SignatureSavedLoadsBackAndAnUnreadableOneGivesNothing()
        Dim sig = Install("fastmath", "1.0")
        sig.ShortDescription = "maths"
        sig.MoreInfoURL = "http://127.0.0.1/info"
        sig.Save(sig.FileName)
        Dim back = ModSignature.LoadModSignature(sig.FileName)
        Assert.Equal({"fastmath", "1.0", "maths", sig.UpdateURL, "http://127.0.0.1/info"},
                     {back.Name, back.VersionString, back.ShortDescription, back.UpdateURL, back.MoreInfoURL})
        Assert.Null(ModSignature.LoadModSignature(IO.Path.ChangeExtension(sig.FileName, ".monkey")))
    End Sub

    <Fact>
    Public Sub SyncCheckMarksOnlyNewerRemoteVersionsAndUnreachableOnesAs404()
        Dim manager As New ModUpdateManager
        manager.ModulesList = New List(Of ModSignature) From {Install("fastmath", "1.0"), Install("textutils", "1.0"), Install("gone", "1.0")}
        Dim list = manager.SyncCheck()
        Assert.True(manager.CheckDone)
        Assert.Equal({True, False, False}, list.Select(Function(u) u.UpdateRequired).ToArray())
        Assert.Equal("1.2", list(0).RemoteModule.VersionString)
        Assert.Equal("404", list(2).RemoteModule.UpdateURL)
        Assert.NotEmpty(list(2).LastError)
    End Sub

    <Fact>
    Public Sub PerformUpdateReplacesTheModuleFromTheServedZipAndKeepsABackup()
        Dim manager As New ModUpdateManager
        manager.ModulesList = New List(Of ModSignature) From {Install("fastmath", "1.0")}
        Dim upd = manager.SyncCheck()(0)
        upd.KeepBackup = True
        Dim temp = IO.Directory.CreateDirectory(IO.Path.Combine(Root, "temp")).FullName
        Dim backups = IO.Path.Combine(Root, "Module backups")
        Dim download As ModUpdateManager.ModUpdater.DownloadFile =
            Function(remote, local)
                Using client As New Net.WebClient
                    client.DownloadFile(remote, local)
                End Using
                Return True
            End Function
        Assert.True(upd.PerformUpdate(temp, backups, download, AddressOf IOUtils.UnzipFile, Nothing), upd.LastError)
        Dim folder = IO.Path.Combine(Root, "modules", "fastmath")
        Assert.Contains("Function Clamp", IO.File.ReadAllText(IO.Path.Combine(folder, "fastmath.monkey")))
        Assert.Equal("1.2", ModSignature.LoadModSignature(IO.Path.Combine(folder, "fastmath.lmbs")).VersionString)
        Dim backup = IO.Directory.GetDirectories(backups).Single()
        Assert.Equal("old", IO.File.ReadAllText(IO.Path.Combine(backup, "fastmath.monkey")))
    End Sub
End Class
