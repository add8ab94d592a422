' Loads, defines, checks, applies and saves the IDE's application settings, all held in the shared
' Prefs object as named SettingsPage objects. At startup LoadPreferencesAndConfigWizard calls
' LoadAllPreferences. That call deserializes the XML settings file, fills in every missing setting
' with its default through DefineSettings, and pushes the values into the running IDE through
' On_PreferencesChanged. A start without the configured.dat marker also runs the setup wizard and
' the SDK installer. ShowDialog opens a SettingsExplorer on Prefs, hooks ValidatePreferences to it
' so edits are checked against the previous settings and applied, and then saves Prefs. Most other
' methods read Prefs without a Nothing check, so loading must come first.
Imports System.IO
Imports System.Xml
Imports JungleCore
Imports JungleSystemPersistence
Imports TD.SandBar
Imports System.Drawing.Text
Imports Jungle.ProjectClass
Imports Jungle.MonkeyLanguage

Imports System.Xml.Serialization
Imports System.Reflection
Imports Jungle.ConnectionType

''' <summary>
''' Every member is Shared, so the class works as one process-wide settings store rather than as an
''' object with its own state.
''' </summary>
Public Class Preferences
    ''' <summary>
    ''' The live settings tree. It is Nothing until LoadAllPreferences assigns it. If
    ''' DeserializeSettingsFile hands back Nothing, DefineSettings replaces it with an empty
    ''' AppProperties before any page is indexed.
    ''' </summary>
    Public Shared Prefs As AppProperties
    ''' <summary>
    ''' Set to True only on the first-run path of LoadPreferencesAndConfigWizard, once the wizard
    ''' has produced the marker file and MonkeyLoader.LoadMonkey has been called. It stays False on
    ''' every later start.
    ''' </summary>
    Public Shared MonkeyGeneratedAtFirstRun As Boolean

    Public Shared Function PrefsLoaded() As Boolean
        ' True once Prefs has been assigned, which LoadAllPreferences does on every call.
        Return Not Prefs Is Nothing
    End Function

    Public Shared Sub LoadPreferencesAndConfigWizard()
        ' Loading comes before the marker check, so Prefs is already filled with defaults and
        ' applied whether or not the wizard is shown.
        Preferences.LoadAllPreferences()
        ' The first-run test is only whether the configured.dat file exists in the settings
        ' folder; its content is never read here.
        If Not System.IO.File.Exists(Persistence.Folders.Settings() & "\configured.dat") Then
            Dim frmConfig As New Wizard
            frmConfig.ShowDialog()
            ' The wizard is expected to leave the marker behind. If it is still absent after the
            ' dialog closes, however it was closed, the message is shown and End stops the whole
            ' process at once.
            If Not System.IO.File.Exists(Persistence.Folders.Settings() & "\configured.dat") Then
                IOUtils.Msg(StartUp.AppName & "was not properly set up. The application will now exit as the configuration wizard was not completed properly.")
                End
            End If
            ' Reached only after a successful first-run wizard. The compiler data is loaded, the
            ' flag records that this happened during first run, and then the SDK installer is
            ' shown modally, owned by the main window.
            MonkeyLoader.LoadMonkey()
            MonkeyGeneratedAtFirstRun = True
            Dim SDKI As New FirstRunSDKInstaller
            SDKI.Owner = StartUp.Padre
            SDKI.ShowDialog()
        End If
    End Sub

    Public Shared Sub LoadAllPreferences()
        Persistence.SettingsFile()
        ' The order matters. DeserializeSettingsFile returns the stored values, or an empty set.
        ' DefineSettings adds any setting the file lacks and refreshes labels, tooltips and order.
        ' Only then does On_PreferencesChanged apply fonts, lexers, the temp folder and the skin
        ' to the running IDE.
        Prefs = DeserializeSettingsFile()
        DefineSettings()
        On_PreferencesChanged()
    End Sub


    ''' <summary>
    ''' Reads the serialized xml file and obtains the Preferences Dictionary
    ''' </summary>
    ''' <returns>The Preferences dictionary</returns>

    Public Shared Function DeserializeSettingsFile() As JungleSystemPersistence.AppProperties

        ' Sett starts as an empty AppProperties with no pages. This is what the caller gets when
        ' the file is missing or cannot be deserialized; DefineSettings later fills it with
        ' defaults.
        Dim Sett As AppProperties = Nothing
        Dim settfile As String = Persistence.SettingsFile()
        If Sett Is Nothing Then Sett = New AppProperties
        ' When the file is absent, the empty Sett is returned without creating a serializer or
        ' opening a stream.
        If File.Exists(settfile) Then

            ' The serializer is built for AppProperties. SerializePreferencesFromFile builds its
            ' serializer from the runtime type of the object it writes, so the two sides agree as
            ' long as Prefs is an AppProperties.
            Dim xser As New XmlSerializer(GetType(AppProperties))
            Dim fs As FileStream = Nothing

            'We will try to obtain access to the xml file for 20 seconds (it may be bloked by another Jungle instance using it or other application)
            Dim FSOk As Boolean = False
            Dim Retries As Integer = 0
            ' Opening for read with FileShare.ReadWrite tolerates other handles that hold the file
            ' open for writing. Each failed open waits one second. After 20 failures, roughly 20
            ' seconds, the user is told and the counter goes back to 0. The loop then starts
            ' another 20-second round, so it leaves only once the open succeeds.
            While Not FSOk
                Try
                    fs = New FileStream(settfile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    FSOk = True
                Catch
                    If Retries < 20 Then
                        Threading.Thread.Sleep(1000)
                        Retries += 1
                    Else
                        IOUtils.Msg("Error accesing the settings file. This file is already open and bloked by another Jungle Ide instance or another application. Please free the setting file in order to load Jungle Ide")
                        Retries = 0
                    End If
                End Try

            End While

            Try
                ' Any deserialization error is swallowed and Sett keeps the empty AppProperties.
                ' TryCast yields Nothing instead of throwing if the root object is of another
                ' type, a case DefineSettings handles by creating a new AppProperties.
                Sett = TryCast(xser.Deserialize(fs), AppProperties)
            Catch

            End Try


            ' fs is assigned by this point because the loop above exits only after a successful
            ' open.
            fs.Close()
        End If

        ' Nothing only when the deserialized root was not an AppProperties; in every other path a
        ' usable object comes back.
        Return Sett

    End Function

    Private Shared Sub DefineSettings()
        ' Covers both a Nothing from DeserializeSettingsFile and a call made before any load.
        If Prefs Is Nothing Then Prefs = New AppProperties

        Dim Pag As SettingsPage
        ' Each built-in page is created only when the file lacked it, so its stored settings
        ' survive. The display names are reassigned on every load, so changing these strings takes
        ' effect even with existing settings files.
        If Prefs.Page("General") Is Nothing Then
            Pag = New SettingsPage
            Prefs.Page("General") = Pag
        End If
        Prefs.Page("General").SectionDisplayName = "General settings"
        If Prefs.Page("Editor") Is Nothing Then
            Pag = New SettingsPage
            Prefs.Page("Editor") = Pag
        End If
        Prefs.Page("Editor").SectionDisplayName = "Editor configuration"

        If Prefs.Page("Monkey") Is Nothing Then
            Pag = New SettingsPage
            Prefs.Page("Monkey") = Pag
        End If
        Prefs.Page("Monkey").SectionDisplayName = "Cerberus X language"
        If Prefs.Page("MonkeyAnalyzer") Is Nothing Then
            Pag = New SettingsPage
            Prefs.Page("MonkeyAnalyzer") = Pag
        End If
        Prefs.Page("MonkeyAnalyzer").SectionDisplayName = "Cerberus X Analyzer"

        If Prefs.Page("Tips") Is Nothing Then
            Pag = New SettingsPage
            Prefs.Page("Tips") = Pag
        End If
        Prefs.Page("Tips").SectionDisplayName = "Jungle Ide helpful Tips"

        If Prefs.Page("SDKS") Is Nothing Then
            Pag = New SettingsPage
            Prefs.Page("SDKS") = Pag
        End If
        Prefs.Page("SDKS").SectionDisplayName = "Cerberus SDKs settings"


        ' Order is shared with the DefineSetting closure and set back to 1 at the start of each
        ' page. Settings are therefore numbered 1, 2, 3 in the sequence they are defined on that
        ' page.
        Dim Order As Integer

        ' The closure below captures the variable Pag itself, not its current value. Reassigning
        ' Pag before each block therefore redirects every later DefineSetting call to that page.
        ' Calling the closure while Pag is Nothing would fail.
        Pag = Nothing


        'Auxiliary default setting definition routine
        Dim DefineSetting As Action(Of String, String, String, String) =
        (Sub(Name As String, DefaultValue As String, Info As String, Tip As String)
             ' A setting already on the page keeps its stored Value and only gets Label, ToolTip,
             ' Order and RestartRequiered refreshed. A missing one is created with DefaultValue
             ' and appended. A changed default here therefore reaches new installs and newly added
             ' settings, but never a value the user already has.
             Dim s As Setting = Pag.GetSetting(Name)
             If s Is Nothing Then
                 s = New Setting()
                 s.Name = Name
                 s.Value = DefaultValue
                 Pag.Settings.Add(s)
             End If
             s.Label = Info
             s.RestartRequiered = False
             s.ToolTip = Tip
             ' Order is written from the shared counter and then advanced. For example, the third
             ' DefineSetting call after Order = 1 stores 3 and leaves the counter at 4.
             s.Order = Order
             Order += 1
         End Sub)

        'General settings
        Pag = Prefs.Page("General")
        ' General page: update credentials, proxy, startup behaviour, layout, solution tree, build
        ' mode, temp files, console font, connection handling and local shortcuts.
        Order = 1
        DefineSetting("UserName", "", "Username:", "Enter here your updates-portal.example username, in order to get all the available Jungle Ide updates.")
        ' The helper only creates a setting and fills its texts. Extra attributes such as Kind,
        ' OptionsList, MinValue/MaxValue, AllowReset or BeginGroup are applied by a separate
        ' GetSetting lookup afterwards, and that lookup needs the setting to exist already.
        Pag.GetSetting("USERNAME").Kind = eKind.TextBox
        DefineSetting("ActivationCode", "", "License number:", "Enter here the Jungle Ide license code for your account, in order to get all available Jungle Ide updates.")
        ' Kind is Password for the activation code. ShowDialog also passes this value through
        ' UltraStrings.SimpleCrypt before and after the settings dialog.
        Pag.GetSetting("ACTIVATIONCODE").Kind = eKind.Password
        DefineSetting("UseProxy", "False", "Use proxy to download updates", "Check this setting if your computer network requieres a proxy connection.")
        Pag.GetSetting("UseProxy").BeginGroup = True
        DefineSetting("ProxyServer", "", "Proxy server:", "Enter here your proxy server hostname or IP in case you have enabled the 'Use Proxy' setting.")
        Pag.GetSetting("ProxyServer").Kind = eKind.TextBox
        DefineSetting("ProxyPort", "", "Proxy port:", "Enter here the port number of your proxy connection, in case you have enabled the 'Use Proxy' setting.")
        Pag.GetSetting("ProxyPort").Kind = eKind.TextBox

        DefineSetting("ShowSplash", "False", "Show splash window when Jungle Ide starts", "Enable this option to make Jungle Ide display a splash window when the IDE is started.")
        Pag.GetSetting("ShowSplash").BeginGroup = True
        DefineSetting("AutoUpdate", "True", "Automatically check for updates when Jungle Ide starts", "Select this option if you want Jungle Ide to check for available updates when it is started")
        DefineSetting("LoadLastSolution", "False", "Reload last solution when Jungle Ide stats", "This option will make Jungle Ide reload latest solution when it is started.")
        DefineSetting("MonkeyHelp", "True", "Open the Cerberus Help browser when Jungle Ide starts", "Enable this option to make Jungle Ide display the documentation browser when the IDE is started.")
        DefineSetting("ExternalBrowser", "False", "Open help documents in the default external html browser", "This option will make Jungle Ide use your default external browser to browse help documents when contextual help is required")
        DefineSetting("SaveLayout", "True", "Restore Jungle Ide layout between IDE runs", "Select this option if you want Jungle Ide to remember your layout configuration between Ide runs")
        Pag.GetSetting("SaveLayout").BeginGroup = True
        DefineSetting("RoundTabs", "False", "Use round tabs on the document container", "Enable this option tu use round tabs in the Jungle Ide document container, as in legacy Jungle Ide versions.")
        DefineSetting("AutomaticFloatingWindows", "True", "Maximize coding window when double-clicking the document tab", "By selecting this option, Jungle Ide will be able to float all code panels when double-clicking the editor tab caption.")
        DefineSetting("DarkLayout", "False", "Use dark colors GUI rendering", "This option provides an alternative dark color for the whole Jungle Ide.")
        DefineSetting("SolutionLayouts", "True", "Restore Jungle Ide layout between Solution load/save operations", "Select this option if you want Jungle Ide to store the layout configuration for each solution")
        Pag.GetSetting("SolutionLayouts").BeginGroup = True
        DefineSetting("IgnoreDotFolders", "True", "Ignore folders starting with a dot on the solution explorer", "enable this option to ignore folders starting with a dot in the solution explorer tree." & vbCr & "This is useful to avoid seeing SVN, GIT or other version control folders.")
        DefineSetting("UseNTFFileID", "False", "Solve NTFs files ID to compare files equality (NOT RECOMMENDED)", "Enable this option to allow jungle ide use the internal NTF file ID to compare if two files are the same file." & vbCr & "This prevents files being opened twice on filesystem with symlinks or joints, but can slow-down file access time on mapped network drives." & vbCr & "That said, enabling this setting can slow down considerably some Jungle Ide tasks and it is not recommended.")
        ' ComboBox settings take their choices from a pipe-separated OptionsList. The default
        ' value must be one of those entries; here it is the first.
        DefineSetting("BuildMode", "Build only main project", "Desired build all mode:", "Select the desired F5 build solution operation mode.")
        Pag.GetSetting("BuildMode").Kind = eKind.ComboBox
        Pag.GetSetting("BuildMode").OptionsList = "Build only main project|Build all solution projects"

        ' CustomTempFolder may be reset by the user through AllowReset. On_PreferencesChanged
        ' copies it into Persistence.Folders.Temp on every apply, including when it is empty.
        DefineSetting("DeleteTempFiles", "True", "Automatically delete temporary files when possible.", "This option will make Jungle Ide delete any temp files and folders when possible." & vbCr & "For security reasons, this option is ignored if a custom temporary folder is configured.")
        Pag.GetSetting("DeleteTempFiles").BeginGroup = True
        DefineSetting("CustomTempFolder", "", "Set a custom temp folder", "This option allows you to set a custom temporary folder for Jungle Ide")
        Pag.GetSetting("CustomTempFolder").Kind = eKind.FolderLocation
        Pag.GetSetting("CustomTempFolder").AllowReset = True

        DefineSetting("ConsoleFont", "Courier New", "Console Font:", "Select the Console font to use in the output window")
        Pag.GetSetting("ConsoleFont").Kind = eKind.Font
        Pag.GetSetting("ConsoleFont").BeginGroup = True
        ' The size default is the system message-box font size turned into text with & "", so a 9
        ' point system font gives "9". Defaults are always passed to DefineSetting as strings.
        DefineSetting("ConsoleFontSize", SystemFonts.MessageBoxFont.Size & "", "Font Size:", "Select the Console font size to use in the output window")
        Pag.GetSetting("ConsoleFontSize").Kind = eKind.FontSize

        ' The four connection settings starting here form one block, with BeginGroup set on its
        ' first member, as with the other BeginGroup lines on these pages.
        DefineSetting("RecycleConnections", "True", "Select this to let Jungle Ide recycle connections.", "This option will allow Jungle Ide to reuse existing connections with closed processes of the same document when a build operation is commit. Otherwise every build operation will create a new connection.")
        Pag.GetSetting("RecycleConnections").BeginGroup = True
        DefineSetting("KillPreviousConnections", "True", "Select this to let Jungle Ide kill any running connection when recycling running connections.", "This option will allow Jungle Ide to close running builds of games and applications and use the same connection for new compilation process.")
        DefineSetting("ConnectionsMemProtection", "False", "Prevents any connection from using more than 3/4 of the phisical RAM. (CPU heavy)", "When debugging an application, sometimes a cyclic loop that creates lots of garbage can make the while connection get all the system memory, letting your system in an unusable status." & vbCr & "Jungle Ide can detect this before it is a problem, and terminate any connection causing this kind of runtime problems." & vbCr & "This extra security check has a deep CPU footprint, so it is disabled by default.")
        DefineSetting("DeleteAllTree", "True", "Connection stop button kills full process tree", "When a connection is brute-force closed, this setting will make Jungle Ide kill all of its child processes too.")

        DefineSetting("AllFilesShortcuts", "True", "Select this make to Jungle Ide show all files in the local shortcuts tree.", "This option will make Jungle Ide show local shortcuts for all opened files in the Local shortcuts window. Otherwise only currently selected document will be shown")
        Pag.GetSetting("AllFilesShortcuts").BeginGroup = True

        DefineSetting("LocalsSorted", "True", "Sort of class child nodes in the local shortcuts tree.", "This option will make Jungle Ide alphabetically sort all class and interfaces child nodes in the local shortcuts tree.")

        'Editor Settings
        Pag = Prefs.Page("Editor")
        ' Editor page: font, line spacing, folding, autolists, rendering, braces, tab handling and
        ' encoding. Order restarts at 1 for this page.
        Order = 1
        ' The default font name comes from DefaultEditorFontName, which depends on the installed
        ' font families, so two machines can end up with different defaults.
        DefineSetting("EditorFont", DefaultEditorFontName, "Editor Font:", "Select the Editor font to use in the code window")
        Pag.GetSetting("EDITORFONT").Kind = eKind.MonospaceFont
        DefineSetting("EditorFontSize", SystemFonts.MessageBoxFont.Size & "", "Font Size:", "Select the Editor font size to use in the code window")
        Pag.GetSetting("EDITORFONTSIZE").Kind = eKind.FontSize
        ' Numerical settings carry a MinValue/MaxValue range; here it is 0 to 30 extra pixels,
        ' default 0.
        DefineSetting("LineSeparation", "0", "Line separation:", "You can add additional pixels of separation between source code lines")
        Pag.GetSetting("LineSeparation").Kind = eKind.Numerical
        Pag.GetSetting("LineSeparation").MaxValue = 30
        Pag.GetSetting("LineSeparation").MinValue = 0

        DefineSetting("EXTENSIONINTAB", "True", "Show file exstension on editor tab", "You can disable file extension on all editor tabs here.")
        DefineSetting("UseFolding", "True", "Allow code folding (recommended)", "Select this option if you want Jungle Ide to create code folding nodes on compatible parsers")
        Pag.GetSetting("UseFolding").BeginGroup = True
        DefineSetting("EnsureVisibleFolding", "True", "Ensure cursor is visible after a fold operation", "Select this option if you want Jungle Ide to unfold nested code blocks after a fold operation." & vbCr & "This is useful in order to keep the focus on current text edition possition")
        DefineSetting("UseAutolists", "True", "Display code autolists (recommended)", "Select this option if you want Jungle Ide to display code autolists")
        Pag.GetSetting("UseAutolists").BeginGroup = True
        DefineSetting("EnterCompletesNewLine", "True", "Start a new line after pressing ENTER on autolists", "This option will allow you to start a new line after pressing ENTER to select an item on autolists")
        DefineSetting("UseAltEnter", "False", "Use Alt Enter instead of Ctrl+Space to show the autolist", "This option will llow you to use Alt + Enter instead of Ctrl + Space to show the autolist intelliprompt pop up." & vbCr & "This is useful for asian users that want to use Ctrl+Enter to change text imput mode")

        DefineSetting("CompletionOverwrite", "False", "Autolist should overwrite text until a operator is found", "This option will make Jungle Ide overwrite any non operator text at the right of the insertion point when an autolist item is selected.")
        DefineSetting("SystemFontAutolists", "True", "Use System fonts for autolists", "Select this to make Jungle Ide use your system fonts to render autolists and completion pop-ups")


        DefineSetting("DrawLineNums", "False", "Display line numbers", "Select this option if you want Jungle Ide to display line numbers in the editor window")
        Pag.GetSetting("DrawLineNums").BeginGroup = True
        DefineSetting("RenderSpecial", "False", "Render special characters into editor", "This option will make Jungle Ide use render special characters such as TAB, white space, carrier return, etc.")
        DefineSetting("DrawTabGuide", "True", "Draw Indent Guide", "Select this option if you want Jungle Ide to show the Tab guide in the editor window")
        DefineSetting("HighlightCurrentBlock", "False", "Highlight current code block", "Select this option if you want Jungle Ide to highlight current code scope block on supported languages")
        DefineSetting("DrawBookmarks", "True", "Draw Bookmarks", "Select this option if you want Jungle Ide to draw bookmarks in the editor window gutter margin")
        DefineSetting("DrawLineMods", "True", "Draw line changes tracking mark on margin", "Select this option if you want Jungle Ide to draw line modification marks on the editor window gutter")
        DefineSetting("DrawContentSeparator", "True", "Draw content separator on supported parsers", "This option will make Jungle Ide draw a horizontal content separator for parsers that support it")

        ' BracesColor holds a hex color string (Kind ColorHEX). Its tooltip ties it to the Custom
        ' color entry of the BracesMode combo defined just above.
        DefineSetting("BracesMode", "Box", "Braces matching mode", "This option lets you configure how braces matching highlighting is displayed on the code window")
        Pag.GetSetting("BracesMode").Kind = eKind.ComboBox
        Pag.GetSetting("BracesMode").OptionsList = "Box|Bold|Custom color|Nothing"
        DefineSetting("BracesColor", "ff000000", "Braces custom color:", "This option lets you configure a custom color for the matching braces custom color option")
        Pag.GetSetting("BracesColor").Kind = eKind.ColorHEX


        DefineSetting("SelectOnClick", "True", "Margin click selects code Line", "Select this option if you want Jungle Ide to automatically select a whole line of code when the left margin of the editor window is clicked")
        DefineSetting("ClickToJump", "True", "Ctrl+Click jumps to item definition", "Activate this option to allow Jungle Ide to navigate to a member definition when ctrl+click is done over a work.")
        DefineSetting("WordWrap", "False", "Use Word Wrap mode in editor", "Select this option if you want Jungle Ide to work using automatic word wrap for edited documents")
        DefineSetting("TabAreSapaces", "False", "The TAB character inserts spaces instead of tabs", "This option will make Jungle Ide use spaced instead of TABS while the text is being edited.")
        Pag.GetSetting("TabAreSapaces").BeginGroup = True
        ' TabSpacesSize is limited to 1..12 with default 4. ValidatePreferences warns when it
        ' changes while documents are open. On_PreferencesChanged pushes the TabAreSapaces flag,
        ' spelled as here, into every document's line store.
        DefineSetting("TabSpacesSize", "4", "Spaces for tab", "Set the number of space characters to be entered when the TAB key is pressed." & vbCr & "This option requires the 'Tab character insert spaces' option to be active.")
        Pag.GetSetting("TabSpacesSize").Kind = eKind.Numerical
        Pag.GetSetting("TabSpacesSize").MaxValue = 12
        Pag.GetSetting("TabSpacesSize").MinValue = 1
        DefineSetting("VirtualWS", "False", "Use virtual white spaces", "This option will make Jungle Ide use virtual white spaces mode, to mimic ancient source code editors such as QBasic or TurboPascal.")
        'Should not be here but Apps are passed now
        DefineSetting("ForceUnicode", "False", "Force unicode encoding (default OFF)", "This option will force Jungle Ide to save always source code as Unicode text. Disabling this option, Jungle will auto-detect encoding for each source code file")
        Pag.GetSetting("ForceUnicode").BeginGroup = True
        DefineSetting("BigEndian", "False", "Use Big Endian unicode encoding", "This option will force Jungle Ide to use 16 bits unicode format.")

        'Monkey Settings
        Pag = Prefs.Page("Monkey")
        ' Monkey page: compiler location and binaries, documentation, background compiler,
        ' completion, formatting and parser options. Order restarts at 1.
        Order = 1
        DefineSetting("UseMonkey", "True", "Use the cerberus X language with Jungle Ide", "Select this option if you want Jungle Ide to be your Cerberus X source code editor")
        ' MonkeyFolder is one of the four values ValidatePreferences compares with the old
        ' settings; a change there rebuilds the module database.
        DefineSetting("MonkeyFolder", "C:\", "Compiler location:", "Locate the compiler in your system")
        Pag.GetSetting("MONKEYFOLDER").Kind = eKind.FolderLocation
        ' An empty value means no extra folder. ValidatePreferences checks Directory.Exists only
        ' when the value is non-empty, and a change also triggers a database rebuild.
        DefineSetting("AdditionalModFolder", "", "Additional modules folder:", "You can use this setting to add an additional modules folder for thirdparty modules." & vbCr & "This is very usefull in order to have a modules folder that does not need to get modified or copied after each compiler update." & vbCr & "Leave it blank to use internally defined modpath parameter.")
        Pag.GetSetting("AdditionalModFolder").Kind = eKind.FolderLocation
        Pag.GetSetting("AdditionalModFolder").AllowReset = True


        DefineSetting("DefaultTarget", "Html5_Game", "Default target:", " This will be the target sent to the compiler when a new document is created. If the target defined here is not available, Jungle Ide will auto-select first available target")
        Pag.GetSetting("DefaultTarget").Kind = eKind.TextBox

        DefineSetting("ShowTemplatesMenuOnTempFiles", "True", "Open document template selection on temporary files", "Allow Jungle Ide to show the select template dialog when a new temporary document is created.")

        DefineSetting("UseLocalDocs", "True", "Use local documentation when available", "Select this option to make Jungle Ide use local documentation for current compiler version when possible")
        Pag.GetSetting("UseLocalDocs").BeginGroup = True
        DefineSetting("VerboseDocMods", "False", "Show all DocMods output to the console", "The docMod tools that creates documentation can be very verbose. Enable this to see all its output into the Jungle Ide console when modules documentation is being built.")

        ' The remote help locations are plain text fields. As with every default here, editing
        ' them changes only fresh or missing settings, not a value already stored in an existing
        ' settings file.
        DefineSetting("MonkeyHelpPage", "http://www.monkey-x.com/docs/html/Home.html", "Remote help Location:", "Web location of the Monkey compiler documentation")
        Pag.GetSetting("MonkeyHelpPage").Kind = eKind.TextBox
        DefineSetting("MonkeyHelpIndex", "http://www.monkey-x.com/docs/html/Index.html", "Remote Index location:", "Web location of the Monkey compiler documentation index")
        Pag.GetSetting("MonkeyHelpIndex").Kind = eKind.TextBox

        DefineSetting("BackgroundCompiler", "True", "Enable background compiler errors list", "This option will enable the Jungle Background Compiler, so Jungle will detect compilation errors as you code.")
        Pag.GetSetting("BackgroundCompiler").BeginGroup = True
        DefineSetting("DisableBackgroundOnConnection", "False", "Disable the background compiler while there are active connections", "This option will disable the background compilation process while there are active connections on Jungle Ide, to preserve CPU usage.")

        DefineSetting("AutoCompletion", "True", "Enable autocompletion (recommended)", "By selecting this option, Jungle Ide will write the appropiate closing blocks while you code" & vbCr & "As instance, if you start a new While sentence, Jungle will auto-write the corresponding Wend.")
        Pag.GetSetting("AutoCompletion").BeginGroup = True
        DefineSetting("Predictive", "True", "Allow automatic predictive completion", "Select this option if you want Jungle Ide to show predictive code completion windows as you type")
        DefineSetting("CompleteKeywords", "True", "Add reserved words to the predictive autocompletion (recommended)", "By selecting this option, the predictive autocompletion will include language specific reserved words")
        DefineSetting("ShowImplementationDetails", "False", "Force Jungle Ide show hidden elements on intellisense (not recommended)", "By selecting this option, you will force Jungle Ide show all elements marked as internal implementation detail by module developers when providing intelliprompt")

        DefineSetting("FormatMonkeyCode", "True", "Enable Source Code Formatting", "By selecting this option, Jungle Ide will format your source code as you type, granting that the code looks the same in your whole document, and making it easier to read.")
        Pag.GetSetting("FormatMonkeyCode").BeginGroup = True
        DefineSetting("ConvertTypes", "True", "Source Code Formatting also converts data type shortcuts", "Select this option to make the source code formatting also convert your datatype shortcuts to datatype names, to make your code more readable.")
        DefineSetting("FormatTabbing", "True", "Fix tab indenting when a paste operation is performed", "Select this option to make Jungle Ide calculate proper tab spacing when portions of source code are pasted into the IDE.")

        ' Each Complete* combo lists the accepted closing keywords for one block kind, and its
        ' default is always the first entry of its list.
        DefineSetting("CompleteClass", "End", "Class completion", "Select the desired completion for the Class keyword.")
        Pag.GetSetting("CompleteClass").Kind = eKind.ComboBox
        Pag.GetSetting("CompleteClass").OptionsList = "End|End Class"
        Pag.GetSetting("CompleteClass").BeginGroup = True

        DefineSetting("CompleteInterface", "End", "Interface completion", "Select the desired completion for the Interface keyword.")
        Pag.GetSetting("CompleteInterface").Kind = eKind.ComboBox
        Pag.GetSetting("CompleteInterface").OptionsList = "End|End Interface"
        DefineSetting("CompleteMethod", "End", "Method completion", "Select the desired completion for the Method keyword.")
        Pag.GetSetting("CompleteMethod").Kind = eKind.ComboBox
        Pag.GetSetting("CompleteMethod").OptionsList = "End|End Method"
        DefineSetting("CompleteFunction", "End", "Function completion", "Select the desired completion for the Method keyword.")
        Pag.GetSetting("CompleteFunction").Kind = eKind.ComboBox
        Pag.GetSetting("CompleteFunction").OptionsList = "End|End Function"
        DefineSetting("CompleteWhile", "Wend", "While completion", "Select the desired completion for the While keyword.")
        Pag.GetSetting("CompleteWhile").Kind = eKind.ComboBox
        Pag.GetSetting("CompleteWhile").OptionsList = "Wend|End|End While"
        DefineSetting("CompleteFor", "Next", "For/Next completion", "Select the desired completion for the While keyword.")
        Pag.GetSetting("CompleteFor").Kind = eKind.ComboBox
        Pag.GetSetting("CompleteFor").OptionsList = "Next|End|End For"
        DefineSetting("CompleteSelect", "End", "Select Case completion", "Select the desired completion for the Select keyword.")
        Pag.GetSetting("CompleteSelect").Kind = eKind.ComboBox
        Pag.GetSetting("CompleteSelect").OptionsList = "End|End Select"
        DefineSetting("CompleteIf", "EndIf", "If completion", "Select the desired completion for the If keyword.")
        Pag.GetSetting("CompleteIf").Kind = eKind.ComboBox
        Pag.GetSetting("CompleteIf").OptionsList = "EndIf|End|End If"
        DefineSetting("CompleteTry", "End", "Try/Catch completion", "Select the desired completion for the Try/Catch code block.")
        Pag.GetSetting("CompleteTry").Kind = eKind.ComboBox
        Pag.GetSetting("CompleteTry").OptionsList = "End|End Try"
        DefineSetting("ParamerterHints", "True", "Show function and method parameter hints as you type", "By selecting this option, Jungle Ide will show parameter hints for functions and methods in your source code.")
        Pag.GetSetting("ParamerterHints").BeginGroup = True

        DefineSetting("UseLangTools", "True", "Use the class/members combos to quickly navigate through source code", "Select this option if you want Jungle Ide to show class/method selection combos at the top of the coding window")

        DefineSetting("GoToEverythingIncludesFramework", "True", "Go to everything functionality should include all known Cerberus X modules", "This option will allow Jungle Ide to use all the information it has on the go to everything window. Disable it to reduce memory consumption on very complex framework installations")

        DefineSetting("PopUpCompileErrors", "True", "Make Jungle Ide show a modal window when a compilation error is found.", "Select this option if you want Jungle Ide to display a modal dialog whenever there is a compilation error in your source code.")
        Pag.GetSetting("PopUpCompileErrors").BeginGroup = True

        ' UseCores and ReparseOnLineChange below are stored as two independent flags; the
        ' dependency between them is described only in the tooltip text.
        DefineSetting("UseCores", "True", "Use muti-threaded parser (default ON)", "Select this option if you want Jungle Ide to process Cerberus X source Code using several threads." & vbCr & "Disabe this if you are editing very long source code files with a slow computer or with a computer with a single slow core")
        Pag.GetSetting("UseCores").BeginGroup = True


        DefineSetting("ReparseOnLineChange", "False", "Reparse source code only after a line change (default OFF)", "This option will make Jungle Ide reparse source code on line chages only when single thread parsing is enabled." & vbCr & "Recommended for slow machines or machines with a single core" & vbCr & "This option requires the user to disable the 'Use multi-thread option' to work")

        ' Optimizedb, together with MonkeyFolder, AdditionalModFolder and MonkeyConfigFile, forms
        ' the set whose change makes ValidatePreferences call RefreshMonkeyDatabase.
        DefineSetting("Optimizedb", "True", "Optimize modules database", "This option will enable a cached mode for modules dependencies that will make Jungle Ide operate faster but will have an impact on modules dabase size both in disk and in ram." & vbCr & "This setting should be ON by default unless you have a very very big amount of modules in your setup.")

        ' Advancedcoloring and HiliteCurrentWord are the two settings whose change makes
        ' ValidatePreferences recompute highlighting on every open MonkeyLanguageDocument.
        DefineSetting("Advancedcoloring", "True", "Use advanced lexed text renderer (CPU heavy)", "This option will let Jungle Ide highlight words depending on their kind. Classes will have a color, methods another, functions anoter, fields another, etc." & vbCr & "This is done by adding a recursive additional phase to the text rendering parser and it can be a bit CPU intensive, it is recommended to turn this option off on slow machines.")

        DefineSetting("HiliteCurrentWord", "True", "Highlight current word ocurrences into the code editor window", "This option will let Jungle Ide highlight words with the same text as current word to help visualy detect text matches")

        DefineSetting("showloadingparser", "False", "Show a window while the Cerberus X parser is being loaded", "This option will make Jungle show a window message while the Cerberus X parser is being loaded." & vbCr & "Load time is usually too small to justify a loading window, but if you have a very slow machine or a very complex modules structure, this option can be useful.")
        Pag.GetSetting("showloadingparser").BeginGroup = True

        ' These three paths are relative to MonkeyLoader.MonkeyLocation(). MonkeyTransFile,
        ' MonkeyMakeDocsFile and MonkeyConfigFile join them with a backslash and pass the same
        ' defaults when reading, so a default changed here must be changed there too.
        DefineSetting("MonkeyCompilerBinary", "Bin\transcc_winnt.exe", "Compiler", "Enter here the name of the binary file that is the actual compiler (relative to current cerberus X root path)")
        Pag.GetSetting("MonkeyCompilerBinary").BeginGroup = True
        Pag.GetSetting("MonkeyCompilerBinary").Kind = eKind.TextBox
        DefineSetting("MonkeyMakeDocsBinary", "Bin\makedocs_winnt.exe", "Docs builder", "Enter here the name of the binary file that is the actual Cerberus documentation builder (relative to current cerberus X root path)")
        Pag.GetSetting("MonkeyMakeDocsBinary").Kind = eKind.TextBox

        DefineSetting("MonkeyConfigFile", "Bin\config.winnt.txt", "Config file", "Enter here the name of the txt file that is the actual Cerberus configuration file (relative to current cerberus X root path)")
        Pag.GetSetting("MonkeyConfigFile").Kind = eKind.TextBox
        DefineSetting("DefaultImport", "cerberus", "Default module import", "Enter here the default import for modules.")
        Pag.GetSetting("DefaultImport").Kind = eKind.TextBox
        ' Extensions is edited as multi-line text with one default entry.
        ' Intellisenser.GetMonkeyExtensions()(0) is later used as the solution's default file
        ' extension, both here and in ValidatePreferences.
        DefineSetting("Extensions", ".monkey", "Additional file extensions for the Cerberus X parser" & vbCr & "(one per line)", "Write here any additional text file extension you want to associate with the parser")
        Pag.GetSetting("Extensions").BeginGroup = True
        Pag.GetSetting("Extensions").Kind = eKind.multilinepathtext


        'Monkey Source Code Analyzer
        Pag = Prefs.Page("MonkeyAnalyzer")
        ' Analyzer page. Each setting here is compared one by one in ValidatePreferences, and any
        ' difference re-runs InternalDefs on the open documents.
        Order = 1
        DefineSetting("UseAnalyzer", "True", "Provide source analytics", "This will enable the advanced source code Analyzer that provides some tips and potential improvements to source code")
        DefineSetting("EqualNames", "True", "Inform on class public memembers that are too similar", "If a class exposes methods such as 'MyValue' and also fields with the same name, Jungle IDE will provide a warining")
        DefineSetting("WrongOverriding", "True", "Inform on wrongly cased overriding", "This will inform in case you use a badly cased override for any class method")
        DefineSetting("VariableShadowing", "True", "Inform on variables shadowing", "This will make Jungle Ide inform on variables that shadow other variables in an enclosing code block")
        DefineSetting("UnusedLocals", "True", "Inform on unused local variables", "This will make Jungle Ide inform on unused local variables")

        Pag = Prefs.Page("SDKS")
        ' SDK page: folder settings named after configuration keys, each allowed to be reset to
        ' empty.
        Order = 1
        DefineSetting("MINGW_PATH", "", "MINGW_PATH", "Set the MINGW_PATH config setting. This will be automatically set if you automatically install any target that requires the MinGW compiler tools.")
        Pag.GetSetting("MINGW_PATH").Kind = eKind.FolderLocation
        Pag.GetSetting("MINGW_PATH").AllowReset = True
        DefineSetting("JDK_PATH", "", "JDK_PATH", "Set the JDK_PATH config setting. This will be automatically set if you automatically install any target that requires the Java SDK.")
        Pag.GetSetting("JDK_PATH").Kind = eKind.FolderLocation
        Pag.GetSetting("JDK_PATH").AllowReset = True
        DefineSetting("FLEX_PATH", "", "FLEX_PATH", "Set the FLEX_PATH config setting. This will be automatically set if you automatically install any target that requires the Flex tools.")
        Pag.GetSetting("FLEX_PATH").Kind = eKind.FolderLocation
        Pag.GetSetting("FLEX_PATH").AllowReset = True
        DefineSetting("ANDROID_PATH", "", "ANDROID_PATH", "Set the ANDROID_PATH config setting. This will be automatically set if you automatically install the Android target.")
        Pag.GetSetting("ANDROID_PATH").Kind = eKind.FolderLocation
        Pag.GetSetting("ANDROID_PATH").AllowReset = True
        DefineSetting("ANT_PATH", "", "ANT_PATH", "Set the ANT_PATH config setting. This will be automatically set if you automatically install the Android target.")
        Pag.GetSetting("ANT_PATH").Kind = eKind.FolderLocation
        Pag.GetSetting("ANT_PATH").AllowReset = True

        'Monkey Tips
        Pag = Prefs.Page("Tips")
        ' Tips page: on/off flags for informational dialogs, numbered from 1 like the other pages.
        Order = 1
        DefineSetting("HelpfulHints", "True", "Show helpful hints when Jungle Ide launches.", "Let Jungle Ide show a dialog when it launches with some random useful information about Jugnel Ide usage")
        DefineSetting("NotifyCreatingStandAlone", "True", "Inform on stand alone file creation when a solution is loaded.", "Jungle Ide will explain that a stand alone file is being created when a solution is loaded.")
        DefineSetting("InformOnStandAloneLoadedFiles", "True", "Inform when a stand alone file is loaded when working on a solution.", "Jungle Ide will explain that a stand alone file is being loaded when a solution is being used.")
        DefineSetting("NotifyOnCompilerBypass", "True", "Notify when compiler ByPass is active and a compilation process is launched.", "If you set compilation to ByPass, Jungle Ide will stop calling the compiler. If you try to compile with this option enabled, Jungle Ide will notify you")

        DefineSetting("InformOnSolutionExplorerUsage", "True", "Explain that, when working on a solution, file management  is done from the Solution Explorer.", "Let Jungle Ide show a dialog when you create a new solution telling you to use the Solution Explorer to handle files and folders")

        DefineSetting("NotifyBackgroundDocMods", "True", "Notify when the DocMods utility is being run in the background", "Let Jungle Ide show a dialog when the DocMods utility is being run on the background, while Cerberus X documentation is being rebuilt.")

        'Force alfabethic order on settings
        For Each sp As SettingsPage In Prefs.Pages
            ' Sorting runs only after every built-in page has all its settings, so the Order
            ' numbers assigned above are final when SortSettings sees them.
            sp.SortSettings()
        Next

        ' This needs StartUp.Padre and its solution explorer to exist already, so DefineSettings,
        ' and LoadAllPreferences with it, can only run after the main window has been built.
        StartUp.Padre.DCSolutionExplorer.Solution.DefaultFileExtension = Intellisenser.GetMonkeyExtensions()(0)
    End Sub

    Public Shared Function MonkeyConfigFile() As String
        ' Joins the compiler root with the configured relative file. With a root of C:\sdk and the
        ' default, the result is C:\sdk\Bin\config.winnt.txt. The second argument repeats the
        ' default given in DefineSettings.
        Return MonkeyLoader.MonkeyLocation() & "\" & Preferences.Prefs.Page("Monkey").Value("MonkeyConfigFile", "Bin\config.winnt.txt")
    End Function
    Public Shared Function MonkeyMakeDocsFile() As String
        ' Same joining rule for the documentation builder binary, with the makedocs default from
        ' DefineSettings.
        Return MonkeyLoader.MonkeyLocation() & "\" & Preferences.Prefs.Page("Monkey").Value("MonkeyMakeDocsBinary", "Bin\makedocs_winnt.exe")
    End Function
    Public Shared Function MonkeyTransFile() As String
        ' Same joining rule for the compiler binary. ValidatePreferences tests the existence of
        ' this exact path first.
        Return MonkeyLoader.MonkeyLocation() & "\" & Preferences.Prefs.Page("Monkey").Value("MonkeyCompilerBinary", "Bin\transcc_winnt.exe")
    End Function


    ''' <summary>
    ''' Saves all default preferences to file
    ''' </summary>

    Public Shared Sub SaveAllPreferences()
        ' Writes the live Prefs. When Prefs is Nothing nothing happens, because
        ' SerializePreferencesFromFile checks its argument.
        SerializePreferencesFromFile(Prefs)
    End Sub

    ''' <summary>
    ''' Serializes all preferences from a given table
    ''' </summary>

    Public Shared Sub SerializePreferencesFromFile(file As AppProperties)

        ' The stream is opened with FileMode.Create, so an existing settings file is replaced
        ' entirely by the new content. If Persistence.SecureFileStream returns Nothing, the
        ' failure is only reported to the console and nothing is serialized.
        Dim sPath As String = Persistence.SettingsFile()

        If file IsNot Nothing Then

            ' The serializer uses the runtime type of the object. DeserializeSettingsFile reads
            ' the file back as AppProperties, so saving any other type would not load again as
            ' settings.
            Dim xser As New XmlSerializer(file.GetType)
            Dim fs As FileStream = Persistence.SecureFileStream(sPath, FileMode.Create, FileAccess.Write)
            If fs Is Nothing Then
                StartUp.WriteInConsole("Jungle Ide could not save the preferences file due a system I/O error.", True)
                Exit Sub
            End If
            xser.Serialize(fs, file)
            fs.Close()
        End If

    End Sub


    ''' <summary>
    ''' Handler for SettingsExplorer.ValidateResults. Prefs already holds the edited values and
    ''' OldSettings the previous ones, as every comparison below assumes. Three blocking checks come
    ''' first; each one sets Cancel = True and returns before anything is applied. After them,
    ''' notices are collected through Notify, the new values are applied, and only the parts whose
    ''' inputs changed are rebuilt: the module database, highlighting and analyzer tables.
    ''' </summary>
    Public Shared Sub ValidatePreferences(Sender As SettingsExplorer, OldSettings As AppProperties, ByRef Cancel As Boolean)
        ' ErrorCondition collects notices that do not block; it is shown once near the end, so
        ' several notices end up in a single message box.
        Dim ErrorCondition As String = ""

        'Auxiliary routine that collects the notification messages
        Dim Notify As Action(Of String) =
        (Sub(Param1 As String)
             ' The first notice is stored as is and later ones are joined with a carriage return,
             ' so two notices A and B become A, vbCr, B.
             If ErrorCondition = "" Then
                 ErrorCondition = Param1
             Else
                 ErrorCondition &= vbCr & Param1
             End If
         End Sub)

        ' The checks run in a fixed order (compiler binary, config file, extra modules folder) and
        ' stop at the first failure. ShowSetting therefore points the user at exactly one faulty
        ' setting per attempt.
        If Not File.Exists(MonkeyTransFile) Then
            Sender.ShowSetting("Monkey", "MONKEYFOLDER")
            JungleCore.IOUtils.Msg("Jungle Ide can't find the Cerberus X compiler. That usually means that compiler location is not valid. Please enter a valid compiler location and ensure that the compiler binary file is properly set.")
            Cancel = True
            Exit Sub
        End If

        If Not File.Exists(MonkeyConfigFile) Then
            Sender.ShowSetting("Monkey", "MonkeyConfigFile")
            JungleCore.IOUtils.Msg("Jungle Ide can't find the Cerberus X settings txt file. Please set a correct name for an existing file.")
            Cancel = True
            Exit Sub
        End If

        Dim adfold As String = Preferences.Prefs.Page("Monkey").Value("AdditionalModFolder", "")
        ' An empty value is accepted and skips the existence check entirely.
        If adfold <> "" Then
            If Not Directory.Exists(adfold) Then
                Sender.ShowSetting("Monkey", "AdditionalModFolder")
                JungleCore.IOUtils.Msg("Additional modules folder location is not valid. Please enter a valid folder, or leave this setting empty.")
                Cancel = True
                Exit Sub
            End If
        End If

        ' The stored text is compared with the solution's Boolean through implicit conversion. A
        ' notice is queued only when a solution is loaded and the value actually differs from what
        ' the solution currently uses.
        If (Prefs.Page("General").Value("IGNOREDOTFOLDERS", "True") <> StartUp.Padre.DCSolutionExplorer.Solution.IgnoreDotFolders) AndAlso StartUp.Padre.DCSolutionExplorer.SolutionLoaded Then
            If Prefs.Page("General").Value("IGNOREDOTFOLDERS", "True") Then
                Notify("Folders won't be hidden from the solution until the solution is reloaded.")
            Else
                Notify("The hidden folders won't be shown until you reload your solution")
            End If
        End If

        ' A notice appears only when UseNTFFileID goes from off to on. Turning it off, or leaving
        ' it on, adds nothing.
        If CBool(Prefs.Page("General").Value("UseNTFFileID", False)) And Not CBool(OldSettings.Page("General").Value("UseNTFFileID", False)) Then
            Notify("Enabling the NTFS file ID to compare files equality will slowdows your computer. If you experience unexpected long waits on file access, disable this setting.")
        End If

        ' Applying happens only after the blocking checks pass, so a rejected configuration never
        ' reaches fonts, lexers or editors.
        Preferences.On_PreferencesChanged()

        'Trim the user name and activation code settings in case the user entered a trailing space by mistake

        Prefs.Page("General").Value("Username", "") = UltraStrings.MTrim(Prefs.Page("General").Value("Username", ""))
        ' The trimmed values are written back into Prefs, so the file later saved by ShowDialog
        ' holds them without trailing spaces.
        Prefs.Page("General").Value("ActivationCode", "") = UltraStrings.MTrim(Prefs.Page("General").Value("ActivationCode", ""))

        'Apply all new settings
        Dim cd As EditorControl = StartUp.Padre.GetCodeControl
        ' Refreshes the active code control, if there is one. Open editors were already refreshed
        ' inside On_PreferencesChanged.
        If Not cd Is Nothing Then
            cd.SetCorrectSettings()
        End If

        Dim monkeyStuffChanged As Boolean = False

        ' Using "<VOID>" as the fallback on both sides makes a key missing from both sets compare
        ' equal, while a key present on only one side counts as a change.
        If OldSettings.Page("Monkey").Value("MONKEYFOLDER", "<VOID>") <> Prefs.Page("Monkey").Value("MONKEYFOLDER", "<VOID>") Then monkeyStuffChanged = True
        If OldSettings.Page("Monkey").Value("AdditionalModFolder", "<VOID>") <> Prefs.Page("Monkey").Value("AdditionalModFolder", "<VOID>") Then monkeyStuffChanged = True
        If CBool(OldSettings.Page("Monkey").Value("Optimizedb", "True")) <> CBool(Prefs.Page("Monkey").Value("Optimizedb", "True")) Then monkeyStuffChanged = True
        If OldSettings.Page("Monkey").Value("MonkeyConfigFile", "Bin\config.winnt.txt") <> Prefs.Page("Monkey").Value("MonkeyConfigFile", "Bin\config.winnt.txt") Then monkeyStuffChanged = True
        ' The database is rebuilt only when one of the four values changed and
        ' MonkeyLanguageDocument.Instanceless exists.
        If monkeyStuffChanged And Not MonkeyLanguageDocument.Instanceless Is Nothing Then
            MonkeyLanguageDocument.RefreshMonkeyDatabase()
        End If

        Dim hl As Boolean = False
        ' hl records whether either highlighting option changed. When one did, each open
        ' MonkeyLanguageDocument recomputes its highlighting between Lexer.BeginUpdate and
        ' EndUpdate, and other BaseLanguage documents are skipped.
        If CBool(OldSettings.Page("Monkey").Value("Advancedcoloring", "True")) <> CBool(Prefs.Page("Monkey").Value("Advancedcoloring", "True")) Then
            hl = True
        End If
        If CBool(OldSettings.Page("Monkey").Value("HiliteCurrentWord", "True")) <> CBool(Prefs.Page("Monkey").Value("HiliteCurrentWord", "True")) Then
            hl = True
        End If
        If hl Then
            For Each lf As BaseLanguage In DocCollection.Files
                If Not lf Is Nothing Then
                    Dim md As MonkeyLanguageDocument = TryCast(lf, MonkeyLanguageDocument)
                    If Not md Is Nothing Then
                        md.Lexer.BeginUpdate()
                        md.GetHighLighting()
                        md.Lexer.EndUpdate()
                    End If
                End If
            Next
        End If


        ' AndAlso ties the notice to at least one open document; with none open nothing would need
        ' reloading.
        If OldSettings.Page("Editor").Value("TabSpacesSize", "4") <> Prefs.Page("Editor").Value("TabSpacesSize", "4") AndAlso DocCollection.Files.Count > 0 Then
            Notify("The change in the number of spaces that replace a TAB won't be 100% functional until documents are re-loaded.")
        End If

        ' Notices never cancel anything; they are shown together once the main apply steps have
        ' already run.
        If ErrorCondition <> "" Then
            IOUtils.Msg("The new configuration will be applied with the following limitations: " & vbCr & ErrorCondition)
        End If

        ' Cancel can be True here only if it arrived that way, because every place above that sets
        ' it also returns. In that case the analyzer step is skipped, but the default file
        ' extension is still refreshed.
        If Cancel Then
            StartUp.Padre.DCSolutionExplorer.Solution.DefaultFileExtension = Intellisenser.GetMonkeyExtensions()(0)
            Exit Sub
        End If

        'End of the Monkey pages ------------------------------------

        Dim olds As SettingsPage = OldSettings.Page("MonkeyAnalyzer")
        ' olds and news are the analyzer pages before and after the edit.
        Dim news As SettingsPage = Prefs.Page("MonkeyAnalyzer")
        Dim refreshAnalysisTables As Boolean = False

        ' LocalsSorted and DefaultImport live on other pages but also force the analysis tables to
        ' be rebuilt.
        If Prefs.Page("General").Value("LocalsSorted", True) <> OldSettings.Page("General").Value("LocalsSorted", True) Then refreshAnalysisTables = True
        If Prefs.Page("Monkey").Value("DefaultImport", "") <> OldSettings.Page("Monkey").Value("DefaultImport", "") Then refreshAnalysisTables = True

        ' Each analyzer setting on the new page is looked up by name on the old page. A missing
        ' counterpart, a different Value, or any exception during the lookup, such as olds being
        ' Nothing, counts as a change. Settings present only on the old page are not visited.
        For Each st As Setting In news.Settings
            Try
                Dim olds2 As Setting = olds.GetSetting(st.Name)
                If olds2 Is Nothing Then
                    refreshAnalysisTables = True
                ElseIf olds2.Value <> st.Value Then
                    refreshAnalysisTables = True
                End If
            Catch
                refreshAnalysisTables = True
            End Try
        Next

        ' The current cursor is saved, replaced by the wait cursor for the loop, and restored
        ' afterwards. InternalDefs runs only on documents that are MonkeyLanguageDocument
        ' instances.
        If refreshAnalysisTables Then
            Dim wc As Cursor = StartUp.Padre.Cursor
            StartUp.Padre.Cursor = Cursors.WaitCursor
            For Each bdone As BaseLanguage In DocCollection.Files
                If Not bdone Is Nothing Then
                    Dim mldone As MonkeyLanguageDocument = TryCast(bdone, MonkeyLanguageDocument)
                    If Not mldone Is Nothing Then
                        mldone.InternalDefs()
                    End If
                End If
            Next
            StartUp.Padre.Cursor = wc
        End If

        ' The extension is refreshed on both the Cancel path and the normal path, so it follows
        ' the Extensions setting either way.
        StartUp.Padre.DCSolutionExplorer.Solution.DefaultFileExtension = Intellisenser.GetMonkeyExtensions()(0)

    End Sub
    ''' <summary>
    ''' Shows the settings explorer dialog
    ''' </summary>

    Public Shared Sub ShowDialog()
        ' The activation code goes through UltraStrings.SimpleCrypt before InitExplorer and again
        ' after the dialog closes. The explorer therefore works on the transformed text, and the
        ' value left in Prefs and saved is the result of both calls, so these two lines must stay
        ' paired.
        Dim asd As New SettingsExplorer
        Prefs.Page("General").GetSetting("ACTIVATIONCODE").Value = UltraStrings.SimpleCrypt(Prefs.Page("General").GetSetting("ACTIVATIONCODE").Value)
        asd.InitExplorer(Prefs)
        ' ValidatePreferences is attached only for the lifetime of this dialog. RemoveHandler with
        ' a new delegate to the same Shared method still detaches it, because such delegates
        ' compare equal.
        AddHandler asd.ValidateResults, New SettingsExplorer.ValidateResultsEventHandler(AddressOf ValidatePreferences)

        asd.ShowDialog()
        Prefs.Page("General").GetSetting("ACTIVATIONCODE").Value = UltraStrings.SimpleCrypt(Prefs.Page("General").GetSetting("ACTIVATIONCODE").Value)

        ' Saving happens however the dialog was closed and writes whatever Prefs holds at that
        ' moment.
        SaveAllPreferences()
        RemoveHandler asd.ValidateResults, New SettingsExplorer.ValidateResultsEventHandler(AddressOf ValidatePreferences)

    End Sub
    ''' <summary>
    ''' Event fired when preferences have changed and some font and schemes must be reseted to apply them
    ''' </summary>

    Public Shared Sub On_PreferencesChanged()


        ' Reapplies the whole of Prefs to the running IDE each time rather than tracking what
        ' changed; only the editor font and round tabs compare old and new first. It is called
        ' from LoadAllPreferences and ValidatePreferences.
        StartUp.Padre.DCSolutionExplorer.Solution.IgnoreDotFolders = CBool(Prefs.Page("General").Value("IGNOREDOTFOLDERS", "True"))

        'Preferences regarding the text font used by the Editor
        Try
            ' The size text is converted to Decimal implicitly. The font is rebuilt only when the
            ' family name differs or the size differs by more than 0.01; for example, 9.75 against
            ' 10 differs by 0.25 and rebuilds. A failure while reading values or creating the font
            ' leaves the current font untouched.
            Dim newFont As Font, sedName As String = Prefs.Page("Editor").Value("EditorFont", "Courier New"), sedSize As Decimal = Prefs.Page("Editor").Value("EditorFontSize", "9.75")
            If StartUp.Padre.EditorFont.FontFamily.Name <> sedName Or Math.Abs(StartUp.Padre.EditorFont.Size - sedSize) > 0.01 Then
                newFont = New Font(sedName, sedSize)
                If Not newFont Is Nothing Then
                    ' The old font is disposed before the new one is stored. Each document then
                    ' checks that it can use the new font.
                    If Not StartUp.Padre.EditorFont Is Nothing Then StartUp.Padre.EditorFont.Dispose()
                    StartUp.Padre.EditorFont = newFont
                End If
                For Each il As BaseLanguage In DocCollection.Files
                    il.ValidateFontCompatibility()
                Next
            End If
        Catch
        End Try

        Try
            Dim sConsoleName As String = Prefs.Page("General").Value("ConsoleFont", "Courier New"), sConsoleSize As Decimal = Prefs.Page("General").Value("ConsoleFontSize", SystemFonts.MessageBoxFont.Size & "")
            ' The console font is recreated on every call without comparing it to the current one;
            ' errors are ignored and the previous font stays.
            StartUp.Padre.DCConsole.ConsoleBox.Font = New Font(sConsoleName, sConsoleSize)
        Catch
        End Try


        ' Each document's lexer is reset. Documents with an open editor also get their settings
        ' and caption refreshed, and every document's line store receives the TAB-as-spaces flag.
        For Each nis As BaseLanguage In DocCollection.Files
            nis.ResetLexer()
            If nis.EditorOpen Then
                nis.EditorControl.SetCorrectSettings()
                nis.EditorControl.UpdateEditorCaption()
            End If
            If Not nis Is Nothing Then
                nis.TextSource.Lines.UseSpaces = CBool(Prefs.Page("Editor").Value("TABARESAPACES", "False"))
            End If
        Next


        'Set formatting behaviour
        Dim ced As EditorControl = StartUp.Padre.GetCodeControl()
        ' Only the currently active document gets OrganizeCompiler here; other open documents are
        ' not touched by this step.
        If Not ced Is Nothing Then
            ced.Document.OrganizeCompiler()
        End If

        ' The temp folder location is overwritten on every apply, including when the setting is
        ' empty.
        Persistence.Folders.Temp = Prefs.Page("General").Value("CustomTempFolder", "")
        StartUp.Padre.DcSuperTree1.ButShowAllFiles.Checked = CBool(Prefs.Page("General").Value("AllFilesShortcuts", "True"))
        StartUp.Padre.DcSuperTree1.RefreshButton()
        ' The background compiler's running state follows the setting directly on each apply.
        StartUp.Padre.DCBackgroundCompiler.Running = CBool(Prefs.Page("Monkey").Value("BackgroundCompiler", "True"))

        Dim roundTabs As Boolean = CBool(Prefs.Page("General").Value("RoundTabs", "False"))
        Dim skin As JungleIdeSkin = TryCast(StartUp.Padre.DockingEngine.Renderer, JungleIdeSkin)
        ' Round tabs are changed only when the docking renderer is a JungleIdeSkin and the value
        ' differs. The main window is then invalidated without its children so the tab strip
        ' repaints.
        If Not skin Is Nothing Then
            If roundTabs <> skin.RoundTabs Then
                skin.RoundTabs = roundTabs
                StartUp.Padre.Invalidate(False)
            End If
        End If

        StartUp.Padre.SetDarkColors(CBool(Prefs.Page("General").Value("DarkLayout", "False")), Nothing)

        ' Language plug-ins are notified after the core settings are applied. Errors from
        ' RefactorPaths are ignored, so they cannot stop the rest of the apply.
        RegisterLangExtensions()

        Try
            InstallRunner.RefactorPaths()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Adds every loaded language page to the default language page list
    ''' </summary>

    Public Shared Sub InitLanguagePages()
        ' Does nothing when no languages are registered. For each language, the page named by its
        ' ParserSettingsPage is reused if Prefs already has it, for example from the settings
        ' file. Otherwise it is created with the display name "<page> language". The language then
        ' fills the page through CreateSettingsPage, and RegisterLangExtensions hands each page
        ' back.
        If LanguagesManager.Languages Is Nothing OrElse LanguagesManager.Languages.Count = 0 Then Exit Sub
        For Each ld As LanguagesManager.LanguageData In LanguagesManager.Languages
            Dim sd As String = ld.LanguageInstance.ParserSettingsPage
            Dim lsp As SettingsPage = Prefs.Page(sd)
            If lsp Is Nothing Then
                lsp = New SettingsPage
                Prefs.Page(sd) = lsp
                lsp.SectionDisplayName = sd & " language"
            End If
            ld.LanguageInstance.CreateSettingsPage(lsp, sd)
        Next

        RegisterLangExtensions()

    End Sub

    Public Shared Sub RegisterLangExtensions()
        ' Languages whose page is absent from Prefs are skipped, so InitLanguagePages must have
        ' run for a language to hear about preference changes. On_PreferencesChanged calls this on
        ' every apply.
        If LanguagesManager.Languages Is Nothing OrElse LanguagesManager.Languages.Count = 0 Then Exit Sub
        For Each ld As LanguagesManager.LanguageData In LanguagesManager.Languages
            Dim sd As SettingsPage = Prefs.Page(ld.LanguageInstance.ParserSettingsPage)
            If sd IsNot Nothing Then
                ' Ev_PrefsChanged receives the page object held in Prefs, not a copy made here.
                ld.LanguageInstance.Ev_PrefsChanged(sd)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns name of the default editor font
    ''' </summary>

    Public Shared Function DefaultEditorFontName() As String
        ' Starts from Courier New and switches to Consolas only if an installed family has exactly
        ' that name. The StartsWith("C") test is only a filter, and the loop scans all families
        ' without stopping early.
        Dim fname As String = "Courier New"
        For Each ff As FontFamily In FontFamily.Families
            If ff.Name.StartsWith("C") Then
                If ff.Name = "Consolas" Then
                    fname = ff.Name
                End If
            End If
        Next
        Return fname
    End Function

End Class
