Imports GalmeRex
Imports JungleCore
Imports Xunit

''' <summary>Serves stubs/module-publisher with python3's http.server on a free loopback port.</summary>
Public Class ModulePublisher
    Inherits StubServer
    Public ReadOnly Url As String
    Public Sub New()
        MyBase.New("module-publisher", "-m http.server --bind 127.0.0.1 {0}")
        Url = "http://127.0.0.1:" & Port & "/"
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
