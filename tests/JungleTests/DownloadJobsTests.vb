Imports GalmeRex
Imports Jungle
Imports JungleCore
Imports Xunit

''' <summary>
''' Serves stubs/web-sites (server.py) on a free loopback port: the vendor site, the IDE portal and
''' the SDK downloads, reached through the program's proxy setting.
''' </summary>
Public Class WebSites
    Inherits StubServer
    Public Sub New()
        MyBase.New("web-sites", "server.py {0}")
    End Sub
End Class

' TReader.SyncControl is shared: the main form sets it, so these run with the others that do.
<Collection("TReader.SyncControl")>
Public Class DownloadJobsTests
    Implements IClassFixture(Of WebSites), IClassFixture(Of ModulePublisher), IDisposable
    Private ReadOnly Sites As WebSites
    Private ReadOnly Publisher As ModulePublisher
    Private ReadOnly Temp As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "downloadjobs-" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>The program's main form, with the proxy setting pointing at the served sites.</summary>
    Public Sub New(sites As WebSites, publisher As ModulePublisher)
        Me.Sites = sites
        Me.Publisher = publisher
        Dim handle = Global.Jungle.My.MyProject.Forms.MainForm.Handle
        Preferences.LoadAllPreferences()
        Preferences.Prefs.Page("General").Value("UseProxy", "False") = "True"
        Preferences.Prefs.Page("General").Value("ProxyServer", "") = "127.0.0.1"
        Preferences.Prefs.Page("General").Value("ProxyPort", "") = CStr(sites.Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StartUp.Padre.Dispose()
        IO.Directory.Delete(Temp, True)
    End Sub

    <Runtime.InteropServices.DllImport("libX11")>
    Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function
    <Runtime.InteropServices.DllImport("libX11")>
    Private Shared Function XSetInputFocus(display As IntPtr, window As IntPtr, revertTo As Integer, time As IntPtr) As Integer
    End Function
    <Runtime.InteropServices.DllImport("libX11")>
    Private Shared Function XCloseDisplay(display As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Gives a window the input focus, as a window manager does when the user clicks it: Mono then
    ''' takes it as the active form (without a window manager no form is active).
    ''' </summary>
    Private Shared Sub Focus(f As Form)
        Dim display = XOpenDisplay(IntPtr.Zero)
        XSetInputFocus(display, f.Handle, 2, IntPtr.Zero)
        XCloseDisplay(display)
        Pump(200, Function() False)
    End Sub

    ''' <summary>
    ''' Runs a step off the window's thread, as the start-up check runs, and pumps the window's
    ''' messages until it ends, for at most 30 s: a request left waiting for a connection shows as
    ''' a step not completed.
    ''' </summary>
    Private Shared Function Within30s(Of T)(work As Func(Of T)) As Task(Of T)
        Dim run = Task.Run(work)
        Pump(30000, Function() run.IsCompleted) ' the console's output is handed to the window's thread
        Return run
    End Function

    ''' <summary>
    ''' Answers what the program asks while a job runs, as a user would: message boxes get OK and
    ''' the demo licence is left unticked. A download dialog still open 20 s after it showed is
    ''' counted as hung and ended.
    ''' </summary>
    Private Class User
        Implements IDisposable
        Public Hung As Boolean
        Private WithEvents Ticker As New Timer With {.Interval = 200, .Enabled = True}
        Private ReadOnly Seen As New Dictionary(Of Form, Date)

        Private Sub Answer(sender As Object, e As EventArgs) Handles Ticker.Tick
            For Each f In Application.OpenForms.Cast(Of Form).ToList()
                If TypeOf f Is AcceptLicenseDemo OrElse f.GetType().Name = "MessageBoxForm" Then
                    f.DialogResult = DialogResult.OK
                ElseIf TypeOf f Is FrmDownloading Then
                    If Not Seen.ContainsKey(f) Then Seen(f) = Now
                    If Now > Seen(f).AddSeconds(20) Then Hung = True : f.DialogResult = DialogResult.Cancel
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Ticker.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' The first-run wizard's demo path: the licence text is fetched and declined twice (the
    ''' user stays, no "Getting licensing info..." window left), then the demo's location and
    ''' archive come from the portal, and the archive holds a Monkey folder.
    ''' </summary>
    <Fact>
    Public Sub WizardDemoPathDeclinedStaysThenDownloadsTheDemoItsLocationNames()
        Dim wiz As New Wizard, declined = False, leftOpen = -1, downloaded = False, unwritable = True
        Dim zip = IO.Path.Combine(Temp, "monkey_demo.zip")
        AddHandler wiz.Shown,
            Sub()
                Focus(wiz)
                declined = Not wiz.Agree() AndAlso Not wiz.Agree()
                leftOpen = Application.OpenForms.OfType(Of RunTimeMessage)().Count()
                Dim location = Within30s(Function() wiz.Demo_Location())
                downloaded = location.IsCompleted AndAlso FrmDownloading.Download(location.Result, "", "", zip)
                ' A destination folder that is not there: the download ends as not done.
                unwritable = FrmDownloading.Download(location.Result, "", "", IO.Path.Combine(Temp, "missing", "monkey_demo.zip"))
                wiz.DialogResult = DialogResult.Cancel
            End Sub
        Using user As New User
            wiz.ShowDialog()
            Assert.False(user.Hung)
        End Using
        Assert.True(declined)
        Assert.Equal(0, leftOpen)
        Assert.True(downloaded)
        Assert.False(unwritable)
        ZipUtil.UnZipFiles(zip, Temp, "", False)
        Dim monkey = IO.Path.Combine(Temp, ZipUtil.GetFirstFolder(zip, ""))
        Assert.True(IO.File.Exists(IO.Path.Combine(monkey, "Bin", "transcc_winnt.exe")))
        Assert.True(IO.Directory.Exists(IO.Path.Combine(monkey, "modules")))
    End Sub

    ''' <summary>
    ''' The desktop tools install, opened from a modal dialog as the first-run SDK dialog does:
    ''' MinGW's archive is unpacked and its folder written into the compiler's config file, and
    ''' the OpenAL installer runs and ends.
    ''' </summary>
    <Fact>
    Public Sub DesktopToolsInstallUnpacksMinGWAndWritesItsPathIntoTheConfig()
        Dim sdk = IO.Directory.CreateDirectory(IO.Path.Combine(Temp, "monkey", "Bin")).FullName
        For Each f In IO.Directory.GetFiles(IO.Path.Combine(Sites.Root, "stubs", "monkey", "tools"), "config.winnt.txt")
            IO.File.Copy(f, IO.Path.Combine(sdk, "config.winnt.txt"))
        Next
        Preferences.Prefs.Page("Monkey").Value("MONKEYFOLDER", "") = IO.Path.Combine(Temp, "monkey")
        Dim script As New InsScript With {.HeaderName = "Install MinGW tools"}
        Dim mingw As New InsScript.InstallAction With {.kind = InsScript.InstallAction.actionKind.InstallZip,
            .remoteFile = "http://downloads.example/sdks/MinGW.zip", .ZipAppendFolder = True,
            .configParam = Preferences.Prefs.Page("SDKS").GetSetting("MINGW_PATH")}
        mingw.defaultLocations.Add(Temp)
        script.Add(mingw)
        script.Add(New InsScript.InstallAction With {.kind = InsScript.InstallAction.actionKind.InstallSetup,
            .remoteFile = "http://downloads.example/sdks/oalinst.exe"})
        Dim host As New Form
        AddHandler host.Shown, Sub()
                                   Focus(host)
                                   InstallRunner.ExecuteScript(script)
                                   host.DialogResult = DialogResult.OK
                               End Sub
        Using user As New User
            host.ShowDialog()
            Assert.False(user.Hung)
        End Using
        Assert.True(IO.File.Exists(IO.Path.Combine(Temp, "MinGW", "README.txt")))
        Assert.Contains("MINGW_PATH= """ & IO.Path.Combine(Temp, "MinGW").Replace("/", "\") & """",
                        IO.File.ReadAllLines(IO.Path.Combine(sdk, "config.winnt.txt")))
    End Sub

    ''' <summary>
    ''' The update check's licence step, three times over as start-up and two Help menu checks
    ''' would ask: the vendor refuses the licence each time, and no request waits for a connection.
    ''' </summary>
    <Fact>
    Public Sub UpdateCheckWithALicenceIsRefusedEachTime()
        Dim check = Within30s(Function() Enumerable.Range(1, 3).Select(
            Function(i) Updater.CheckForUpdatesExpirationTime("TEST-0000", False, False, Nothing, 0).success).ToList())
        Assert.True(check.IsCompleted)
        Assert.Equal({False, False, False}, check.Result)
        ' The version check with no licence: a proxy server left empty fails it, and once the
        ' server is put in, the next check gets through.
        Preferences.Prefs.Page("General").Value("ProxyServer", "") = ""
        Within30s(Function() Updater.CheckUpdates(False, False))
        Assert.Equal("Error in proxy settings", FrmDownloading.LastError)
        Preferences.Prefs.Page("General").Value("ProxyServer", "") = "127.0.0.1"
        Assert.True(Within30s(Function() Updater.CheckUpdates(False, False)).IsCompleted)
        Assert.Equal("", FrmDownloading.LastError)
    End Sub

    ''' <summary>
    ''' Tools > Update and repair modules: Done in the module updater downloads the newer module
    ''' through the download dialog, which closes, and the updater ends with one module updated.
    ''' </summary>
    <Fact>
    Public Sub ModuleUpdaterUpdatesTheNewerModuleAndItsDownloadDialogCloses()
        Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(Temp, "modules", "fastmath")).FullName
        IO.File.WriteAllText(IO.Path.Combine(folder, "fastmath.monkey"), "old")
        Dim sig As New ModSignature With {.Name = "fastmath", .VersionString = "1.0", .UpdateURL = Publisher.Url & "fastmath.lmbs"}
        sig.Save(IO.Path.Combine(folder, "fastmath.lmbs"))
        Dim manager As New ModUpdateManager With {.ModulesList = New List(Of ModSignature) From {sig}}
        Dim updater As New FrmModUpdater(AddressOf StartUp.DownloadFile, AddressOf IOUtils.UnzipFile) With {
            .PreloadedList = manager.SyncCheck(), .OnlyUpdates = False}
        AddHandler updater.Shown, Sub()
                                      Focus(updater)
                                      CType(updater.Controls.Find("Button1", True)(0), Button).PerformClick() ' Done
                                  End Sub
        Using user As New User
            updater.ShowDialog(Temp, IO.Path.Combine(Temp, "backups"))
            Assert.False(user.Hung)
        End Using
        Assert.Equal(1, updater.UpdatedModules)
        Assert.Contains("Function Clamp", IO.File.ReadAllText(IO.Path.Combine(folder, "fastmath.monkey")))
    End Sub

End Class
