' The main window of the IDE: setting it up, loading everything it needs the first time it
' appears, saving work and shutting down. The constructor first sets process-wide state (thread
' culture, browser emulation, the command-line start mode). After InitializeComponent it measures
' screen DPI into DPIScaling and fills the autolist image list. Load_Everything runs on the first
' activation or showing to load preferences, languages, layout and skin, then opens the solution
' or file chosen at startup. SetSkin reads DPIScaling, so the constructor's measurement must come
' first. Closing passes through MainForm_FormClosing, CloseMainForm and PerformCloseActions, which
' resolve unsaved work and then save layouts and preferences and clean temp files.
#Region " Option Statements "

Option Explicit On
Option Strict Off

#End Region

#Region " Imports "

Imports System.IO
Imports TD.SandDock
Imports TD.SandBar
Imports JungleCore.BrowserEmulationMode.BrowserEmulationVersion
Imports JungleCore
Imports JungleCore.UltraStrings
Imports JungleCore.Persistence

#End Region


Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Order matters here: culture, emulation and command-line handling happen before any control
    ''' exists, and StartUp.Padre and DPI are set only once InitializeComponent has built the
    ''' controls.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        FixHiDPICompatibility()

        JungleCore.ExceptionForm.AppVersion = "16.06.22-A"
        JungleCore.IOUtils.WriteInConsolePointer = AddressOf StartUp.WriteInConsole
        JungleCore.TReader.SyncControl = Me

        JungleCore.BrowserEmulationMode.SetBrowserEmulationVersion()
        ' Both the formatting culture and the UI culture of this thread are fixed to en-US, so
        ' number and date formatting here does not follow the user's locale.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("en-US")

        ' Only a single argument is examined. An existing file that is neither .jungle nor .jiproj
        ' is handed to CheckStartMode, and when that returns False the process ends at once. An
        ' argument of "-SDK" in any letter case turns SDK mode on, and Load_Everything acts on it
        ' at the end.
        If My.Application.CommandLineArgs.Count = 1 Then
            Dim filename = My.Application.CommandLineArgs(0)
            If (IO.File.Exists(filename)) And Not filename.ToLowerInvariant.EndsWith(".jungle") AndAlso Not filename.ToLowerInvariant.EndsWith(".jiproj") Then
                If Not JungleWindowsExplorerIntegration.JungleRunner.CheckStartMode Then
                    End
                End If
            ElseIf filename.ToUpper = "-SDK" Then
                StartUp.SDK_Mode = True
            End If
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        ' StartUp.Padre is assigned after InitializeComponent, so code that reaches this form's
        ' controls through it finds them already created.
        StartUp.Padre = Me
        Try

            ' GetDC with a zero handle gives the whole screen's device context, which
            ' ReleaseScreenDC must hand back. The logical DPI divided by 96 gives the scale: at
            ' 144 DPI, 144 / 96 = 1.5. If any call throws, DPIScaling keeps its field default of
            ' (1, 1).
            Dim screenDpi = GetDC(System.IntPtr.Zero)

            Dim dpix As Single = GetDeviceCaps(screenDpi, MainForm.LOGPIXELSX)
            Dim dpiy As Single = GetDeviceCaps(screenDpi, MainForm.LOGPIXELSY)
            ReleaseScreenDC(System.IntPtr.Zero, screenDpi)

            Dim g = Me.CreateGraphics
            Me.DPIScaling = New System.Drawing.SizeF((dpix / 96), (dpiy / 96))
            g.Dispose()
        Catch
        End Try


        DCSolutionExplorer.ProjectSettingsContainerFactory = AddressOf GenerateContainerForProjectSettings

        ' Images are appended in this order, so each one's index in the list is its position here:
        ' module 0, class 1, constant 2 and so on up to 10.
        AutolistImages.Images.Add(My.Resources.AL_ModuleImage)
        AutolistImages.Images.Add(My.Resources.AL_ClassImage)
        AutolistImages.Images.Add(My.Resources.AL_ConstantImage)
        AutolistImages.Images.Add(My.Resources.AL_FunctionImage)
        AutolistImages.Images.Add(My.Resources.AL_MethodImage)
        AutolistImages.Images.Add(My.Resources.AL_FieldImage)
        AutolistImages.Images.Add(My.Resources.AL_LocalImage)
        AutolistImages.Images.Add(My.Resources.AL_GlobalImage)
        AutolistImages.Images.Add(My.Resources.XSDSchema_GraphLeftToRight)
        AutolistImages.Images.Add(My.Resources.Properties_image)
        AutolistImages.Images.Add(My.Resources._35)

        DcSuperTree1.SuperTreeViewer1.ImageList = AutolistImages

        Dim f As System.Drawing.Font = Nothing

        ' If the system message-box font can't be read or is Nothing, the form keeps its designer
        ' font.
        Try
            f = System.Drawing.SystemFonts.MessageBoxFont
            If Not f Is Nothing Then
                Me.Font = f
            End If
        Catch
        End Try

        Me.Icon = System.Drawing.Icon.ExtractAssociatedIcon( _
                        System.Windows.Forms.Application.ExecutablePath)

        Me.DcSuperTree1.MForm = Me

        If StartUp.Registered = True Then
            Me.Text = StartUp.AppName & " 16.06.22-A"
        Else
            Me.Text = StartUp.AppName & " LITE 16.06.22-A"
        End If

    End Sub
    Private Shared Sub FixHiDPICompatibility()
        Try
        Catch

        End Try
    End Sub

#End Region

#Region " Member Variables"

    ''' <summary>
    ''' Gives other code in the assembly access to the protected ProcessCmdKey, passing the message
    ''' by reference.
    ''' </summary>
    Friend Overloads Function CmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Return Me.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Returns False when no solution is loaded. Otherwise it returns True if the solution itself
    ''' is modified, or if any non-standalone document has modified text. Standalone files are not
    ''' counted here; CloseMainForm asks them separately.
    ''' </summary>
    Friend Function SolutionHasChanges() As Boolean
        If StartUp.Padre.DCSolutionExplorer.SolutionLoaded = False Then Return False
        If StartUp.Padre.DCSolutionExplorer.Solution.Modified Then Return True
        Return (Aggregate BL As BaseLanguage In DocCollection.Files Into Any(BL.IsStandAlone = False And BL.TextSource.Modified = True))
    End Function

    ''' <summary>
    ''' Sets up the docking and toolbar renderers, then scales toolbar content for high DPI. The
    ''' console menu bar and the tree toolbar then share the toolbar engine's renderer.
    ''' </summary>
    Private Sub SetSkin()
        Dim nSkin As New JungleIdeSkin
        DockingEngine.Renderer = nSkin


        nSkin.RoundTabs = Preferences.Prefs("General")("RoundTabs", False)
        nSkin.RoundSize = 8
        Dim ToolbarSkin As New JungleToolbarSkin

        ToolbarSkin.ColorScheme = TD.SandBar.Office2007ColorScheme.Black
        ToolbarSkin.MenuBackgroundColor = Color.White
        ToolbarSkin.ToolBarGradientColor1 = Color.Gray
        ToolbarSkin.ToolBarGradientColor2 = Color.DimGray
        ToolbarSkin.HighlightBorderColor = JungleIdeSkin.SkinDarkYellow

        ToolbarEngine.Renderer = ToolbarSkin

        ' At a horizontal scale of 1.01 or less, nothing is resized.
        If StartUp.Padre.DPIScaling.Width <= 1.01 Then
            GoTo NoScaling
        End If

        For Each BR As TD.SandBar.ToolBar In ToolbarEngine.GetToolBars()
            For Each it As TD.SandBar.ToolbarItemBase In BR.Items
                Dim b As TD.SandBar.ButtonItem = TryCast(it, ButtonItem)
                Dim c As TD.SandBar.ComboBoxItem = TryCast(it, ComboBoxItem)
                If b IsNot Nothing Then
                    If b.Image IsNot Nothing Then
                        ' Each button image is redrawn into a new bitmap sized by the scale
                        ' factors; a 16x16 icon at 1.5 becomes 24x24. Above a factor of 1.9,
                        ' nearest-neighbour interpolation keeps pixel edges hard instead of
                        ' blurring them.
                        Dim nbm As New Bitmap(CInt(b.Image.Size.Width * StartUp.Padre.DPIScaling.Width), CInt(b.Image.Size.Height * StartUp.Padre.DPIScaling.Height))
                        Dim g As Graphics = Graphics.FromImage(nbm)
                        If StartUp.Padre.DPIScaling.Width > 1.9 Then g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                        g.DrawImage(b.Image, 0, 0, nbm.Width, nbm.Height)
                        g.Dispose()
                        b.Image = nbm
                    End If
                ElseIf c IsNot Nothing Then
                    ' Combo boxes are widened using only the horizontal factor.
                    c.MinimumSize = c.MinimumSize * StartUp.Padre.DPIScaling.Width
                    c.MinimumControlWidth = c.MinimumControlWidth * StartUp.Padre.DPIScaling.Width
                End If
            Next
        Next

NoScaling:
        DCConsole.MenuBar1.Renderer = Me.ToolbarEngine.Renderer
        DcSuperTree1.ToolBar1.Renderer = Me.ToolbarEngine.Renderer

    End Sub

    Public Property FactoryDockingLayout As String

    Public Property FactoryBarLayout As String

    ''' <summary>
    ''' Default editor font, used until something else assigns one.
    ''' </summary>
    Public Property EditorFont As New Font("Courier New", 10)

    ''' <summary>
    ''' This runs on every activation, and on the first showing (without a window manager nothing
    ''' activates the window). The timestamp check repeats each time, while the rest below runs
    ''' only once.
    ''' </summary>
    Private Sub Load_Everything(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown

        Try
            If GetCodeControl() IsNot Nothing Then
                ' The current editor's document checks its file timestamp on every activation,
                ' before the run-once guard. Any error in that check is ignored.
                GetCodeControl.Document.CheckTimeStamp()
            End If
        Catch ex As Exception

        End Try

        ' A Static local keeps its value across calls, so everything below runs once for the life
        ' of the form.
        Static Loaded As Boolean = False

        If Loaded Then
            Return
        End If

        Loaded = True

        ' Starts the module loader on a background thread. The JustUpdated branch below may block
        ' until it has made its first attempt.
        Jungle.MonkeyLanguage.MonkeyLoader.BackgroundLoad_Threaded()


        StartUp.Registered = True
        LoadPreferencesAndConfigWizard()
        InitAndRegisterLanguages()
        InitLanguagePages()

        ' After an update, a message window stays up while the loop pumps UI messages and sleeps
        ' 10 ms at a time until the loader's first attempt is done. The module database is then
        ' refreshed unless it was already generated at first run, and the flag is cleared so this
        ' happens once per update.
        If Preferences.Prefs("General")("JustUpdated", False) Then

            If Not Jungle.MonkeyLanguage.MonkeyLoader.FirstLoadAttempted Then
                Dim modform As New RunTimeMessage(StartUp.Padre)
                modform.Info.Text = "We're updating the modules database..."
                modform.Show()

                While Not Jungle.MonkeyLanguage.MonkeyLoader.FirstLoadAttempted
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                End While

                modform.Close()
            End If

            If Not MonkeyGeneratedAtFirstRun Then Jungle.MonkeyLanguage.MonkeyLanguageDocument.RefreshMonkeyDatabase()
            Preferences.Prefs("General")("JustUpdated", "False") = "False"
        End If

        If Preferences.Prefs("General")("SHOWSPLASH", "False") Then
            Dim s As New SpashForm()
            s.Owner = Me
            s.Show()
        End If

        SetSkin()
        StartUp.WriteInConsole("Welcome to " & StartUp.AppName & " 16.06.22-A", True)

        StartUp.WriteInConsole("Ready!", True)

        ' The inner ComboBox controls of the toolbar combo items are kept in these fields for
        ' direct access.
        IntTargetCombo = CmbTarget.ComboBox
        IntBuildCombo = CmbBuildMode.ComboBox
        IntConfigCombo = CmbConfiguration.ComboBox

        LoadLayout()

        LoadFormConfig()
        Updater.ThreadCheckUpdates()

        Try
            Me.Refresh()
        Catch
        End Try

        If Preferences.Prefs("General")("MONKEYHELP", "True") Then
            ShowMonkeyDocs()
        End If

        ' A single argument always jumps past the last-solution reload, even "-SDK" or a file that
        ' doesn't exist. A .jungle file is loaded as the solution and added to recent solutions.
        ' Any other existing file except .jiproj is opened in an editor, and a load error is
        ' reported without stopping startup.
        If My.Application.CommandLineArgs.Count = 1 Then
            Dim filename = My.Application.CommandLineArgs(0)
            If IO.File.Exists(filename) Then
                If filename.ToLowerInvariant.EndsWith(".jungle") Then
                    StartUp.Padre.DCSolutionExplorer.Solution.LoadSolution(filename)
                    DocCollection.RecentSolutions.AddItem(filename)
                ElseIf Not filename.ToLowerInvariant.EndsWith(".jiproj") Then
                    Try
                        Dim c = DocCollection.LoadAFile(filename, True)
                        If Not c Is Nothing Then
                            If Not c.EditorOpen Then c.EditorOpen = True
                        End If
                    Catch ex As Exception
                        JungleCore.IOUtils.Msg("could not load " & filename & vbCr & ex.Message)
                    End Try
                End If
            End If

            GoTo EndShowTip
        End If

        ' Reopens the most recent solution only if its file still exists and no solution is loaded
        ' or loading. If loading fails, the error is reported and the partly loaded solution is
        ' cleared.
        If Preferences.Prefs("General")("LOADLASTSOLUTION", "False") Then
            If Not DocCollection.RecentSolutions.Loaded Then
                DocCollection.RecentSolutions.Load(DocCollection.SolutionsHistoryFile)
            End If

            If DocCollection.RecentSolutions.FirstItem <> "" Then
                Try
                    If IO.File.Exists(DocCollection.RecentSolutions.FirstItem) Then
                        If DCSolutionExplorer.SolutionLoaded = False And DCSolutionExplorer.Solution.LoadingSolution = False Then
                            DCSolutionExplorer.Solution.LoadSolution(DocCollection.RecentSolutions.FirstItem)
                        End If
                    Else
                        StartUp.WriteInConsole("Solution " & DocCollection.RecentSolutions.FirstItem & " can't be found.", True)
                    End If

                Catch ex As Exception
                    JungleCore.IOUtils.Msg("Error loading solution [" & DocCollection.RecentSolutions.FirstItem & "]" & vbCr & ex.Message)
                    DCSolutionExplorer.Solution.ClearAll()
                End Try

            End If

        End If
EndShowTip:
        WindowsExplorerTimer.Enabled = True

        If StartUp.SDK_Mode Then
            LaunchSDK()
        End If

        Memory.FreeMem()
        StartUp.Padre.SetDarkColors(Preferences.Prefs("General")("DarkLayout", "False"), Nothing)

        ' Each registered language checks its own configuration once loading is complete.
        For Each c In LanguagesManager.Languages
            c.LanguageInstance.CheckCorrectConfig()
        Next


        If Preferences.Prefs("Tips")("HelpfulHints", True) Then
            StartupTips.ShowStartupTip(Preferences.Prefs("Tips").GetSetting("HelpfulHints"))
        End If

        If MonkeyLanguage.MonkeyLoader.desktopManager Is Nothing Then
            MonkeyLanguage.MonkeyLoader.desktopManager = New DesktopManager
        End If

        ' Set as the last step of the first load, so code that checks it knows startup has
        ' finished.
        Me.FinishedLoadingJungleIde = True
    End Sub

    Public FinishedLoadingJungleIde As Boolean = False


    Private Sub Load_A_File_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuLoadAFile.Activate, TBOpenDocument.Activate
        FileUtils.RequestLoadAFile()
    End Sub

    Private Sub Quit_Ide_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Mnu_Close_IDE.Activate
        Me.Close()
    End Sub

    ''' <summary>
    ''' When the active document is standalone, only that document is saved, and only if it is
    ''' modified. Otherwise every modified document in the collection is saved, then the solution.
    ''' With no active editor, the same save-all happens only when a solution is loaded.
    ''' </summary>
    Private Sub MnuSaveChanges_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuSaveChanges.Activate, TBSaveChanges.Activate
        Dim CD = GetCodeControl()
        If CD IsNot Nothing Then
            If CD.Document.IsStandAlone Then
                If CD.Document.TextSource.Modified Then
                    CD.Document.SaveMe("")
                End If
            Else
                For Each BC In DocCollection.Files
                    If BC.TextSource.Modified Then BC.SaveMe("")
                Next
                DCSolutionExplorer.Solution.SaveSolution()
            End If
        Else

            If StartUp.Padre.DCSolutionExplorer.SolutionLoaded Then
                For Each BC In DocCollection.Files
                    If BC.TextSource.Modified Then BC.SaveMe("")
                Next
                DCSolutionExplorer.Solution.SaveSolution()
            Else
                IOUtils.Msg("There's no active document to save.")
            End If
        End If
    End Sub

    Private Sub ShowAbout() Handles MnuAbout.Activate
        Dim f As New About
        f.Owner = StartUp.Padre
        f.ShowDialog()
        GC.Collect()
        Memory.FreeMem()
        GC.Collect()
    End Sub

    Private Sub MainForm_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
    End Sub

    Private NeedsToClose As Boolean = False

    ''' <summary>
    ''' The close is cancelled whenever CloseMainForm returns False. Only a close that goes ahead
    ''' raises JungleCloses, resets browser emulation to Default_Legacy and sets NeedsToClose.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = Not CloseMainForm()

        If e.Cancel = False Then
            RaiseEvent JungleCloses()
            JungleCore.BrowserEmulationMode.SetBrowserEmulationVersion(Default_Legacy)
            NeedsToClose = True
        End If
    End Sub

    Public Function CloseMainForm() As Boolean
        Dim CanceledByUser As Boolean = False
        ' Works through a list copy of Files, so documents removed while closing don't disturb the
        ' loop. Any stops at the first standalone document whose RequestClose returns True, and
        ' that aborts the whole close; later documents are not asked.
        If (Aggregate BD As BaseLanguage In DocCollection.Files.ToList
            Where BD.IsStandAlone
            Into Any(BD.RequestClose())) Then

            Return False
        Else
            If SolutionHasChanges() Then
                ' Yes saves the solution and closes, No closes without saving, and Cancel aborts
                ' the close.
                Dim R As MsgBoxResult = MsgBox("Do you want to save the solution: [" & GetShortFileName(DCSolutionExplorer.Solution.SolutionFilename) & "] before closing Jungle Ide?", MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, "Save solution changes?")
                If R = MsgBoxResult.Yes Then
                    SaveSolution()
                ElseIf R = MsgBoxResult.Cancel Then
                    Return False
                End If
            End If


            PerformCloseActions()

            If CanceledByUser = False Then Return True
        End If
    End Function

    ''' <summary>
    ''' Each step runs regardless of earlier failures: errors while cleaning compiler processes or
    ''' deleting temp entries are ignored.
    ''' </summary>
    Public Sub PerformCloseActions()
        Try
            StartUp.Padre.DCBackgroundCompiler.CleanProcesses()
        Catch
        End Try

        If Preferences.Prefs("General")("SAVELAYOUT", "True") Then
            Dim DLayout As String = DockingEngine.GetLayout()
            Dim FS As FileStream = Nothing

            ' When SecureFileStream returns Nothing, that layout file is skipped and the next step
            ' still runs.
            FS = SecureFileStream(Folders.Settings & "\junglelayout.xml", FileMode.Create, FileAccess.Write)
            If FS IsNot Nothing Then
                Dim W As StreamWriter = New StreamWriter(FS)
                W.Write(DLayout)
                W.Close()
                FS.Close()
            End If

            DLayout = ToolbarEngine.GetLayout()

            FS = SecureFileStream(Folders.Settings & "\junglebarlayout.xml", FileMode.Create, FileAccess.Write)
            If FS IsNot Nothing Then
                Dim W As StreamWriter = New StreamWriter(FS)
                W.Write(DLayout)
                W.Close()
                FS.Close()
            End If

        End If

        SaveAllPreferences()
        SaveFormConfig()

        ' Temp cleanup happens only when it is enabled and no custom temp folder is set. Files are
        ' deleted first, then each subdirectory with its contents, and failures are skipped item
        ' by item.
        If Preferences.Prefs("General")("DeleteTempFiles", "True") And Preferences.Prefs("General")("CustomTempFolder", "") = "" Then
            For Each tt In Directory.GetFiles(Folders.Temp)
                Try
                    Kill(tt)
                Catch ex As Exception

                End Try
            Next

            For Each tt In Directory.GetDirectories(Folders.Temp)
                Try
                    Directory.Delete(tt, True)
                Catch ex As Exception

                End Try
            Next
        End If

    End Sub

    ''' <summary>
    ''' Assigned as the Solution Explorer's factory. Each call builds a floatable tabbed document
    ''' titled with the project name, managed by this form's docking engine and opened and activated
    ''' on screen, then reapplies the colour scheme.
    ''' </summary>
    Private Function GenerateContainerForProjectSettings(manager As JungleSolutionExplorer.ProjectManagement) As Control
        Dim doc = New TD.SandDock.UserTabbedDocument
        doc.DockingRules.AllowFloat = True
        doc.Manager = StartUp.Padre.DockingEngine
        doc.Text = manager.ProjectName
        doc.OpenDocument(WindowOpenMethod.OnScreenActivate)
        doc.BackColor = SystemColors.Control
        doc.TabImage = My.Resources.Properties1
        doc.Name = "DontColorMe"
        SetDarkColors()
        Return doc
    End Function

#End Region

#Region " Properties "

    Public WithEvents Jumps As New JumpManager

    Private WithEvents fileReloader As FileReloader

#End Region

#Region " Fields and Controls "

    ''' <summary>
    ''' Horizontal and vertical screen scale relative to 96 DPI. It stays (1, 1) unless the
    ''' constructor's measurement succeeds, and SetSkin reads it.
    ''' </summary>
    Public DPIScaling As SizeF = New SizeF(1, 1)

    ''' <summary>
    ''' The user32 ReleaseDC function under another name; it returns the screen device context that
    ''' GetDC handed out.
    ''' </summary>
    Private Declare Function ReleaseScreenDC Lib "user32" Alias "ReleaseDC" (ByVal hWnd As System.IntPtr, ByVal hDC As System.IntPtr) As Integer

    Private SolutionLoadedDocs As Integer = 0
    Friend Schema_BackColor As Color = SystemColors.Window
    Friend Schema_ForeColor As Color = SystemColors.ControlText

#End Region

End Class
