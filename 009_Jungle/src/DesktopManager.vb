Imports Jungle.MonkeyLanguage
Imports System.IO
Imports System.Diagnostics
Imports JungleCore

''' <summary>
''' Adds a shared "Cerberus X SDKs" menu to the main menu, and fills it with buttons that walk the
''' user through getting the SDKs for each build target. Most buttons build an ordered InsScript of
''' install actions and pass it to InstallRunner; the XNA and Windows 8 buttons only open a browser
''' download page.
''' </summary>
Public Class DesktopManager

    ''' <summary>
    ''' These download addresses are used as constants in the install actions. flashJava supplies
    ''' the JDK setup for both the Flash and the Android scripts, through Append_JDK_to_script.
    ''' </summary>
    Const flashJava$ = "http://downloads.example/sdks/jdk-7u55-windows-i586.exe"
    Const flexSDK$ = "http://downloads.example/sdks/flex_sdk_4.6.zip"

#Region "Toolbar Items"

    ''' <summary>
    ''' Shared, so the top-level menu is created and inserted only once, however many instances
    ''' exist. The instance buttons below are WithEvents, so the Handles clauses on the handlers
    ''' wire each button's Activate event.
    ''' </summary>
    Private Shared WithEvents mnuSDKInstallers As TD.SandBar.MenuBarItem
    Private WithEvents mnuInstallDesktop As TD.SandBar.MenuButtonItem
    Private WithEvents mnuXNAInstaller As TD.SandBar.MenuButtonItem
    Private WithEvents mnuInstallFlash As TD.SandBar.MenuButtonItem
    Private WithEvents mnuInstallAndroid As TD.SandBar.MenuButtonItem
    Private WithEvents mnuInstallWindows8 As TD.SandBar.MenuButtonItem
    Private WithEvents mnuOpenAndroidTools As TD.SandBar.MenuButtonItem
#End Region


    ''' <summary>
    ''' PerformActivate raises the button's Activate event, so each wizard method runs the same
    ''' handler as a user click on the menu.
    ''' </summary>
    Sub AndroidWizard()
        mnuInstallAndroid.PerformActivate()
    End Sub

    Sub DesktopWizard()
        mnuInstallDesktop.PerformActivate()
    End Sub
    Sub Windows8Wizard()
        mnuInstallWindows8.PerformActivate()
    End Sub
    Sub FlashWizard()
        mnuInstallFlash.PerformActivate()
    End Sub

    ''' <summary>
    ''' The shared menu is created and placed at index 5 of the main menu only when it is still
    ''' Nothing. Each construction then makes its own six buttons and appends them, so the shared
    ''' menu gains another set for every instance built.
    ''' </summary>
    Sub New()
        'Create the installers toolbar items
        If mnuSDKInstallers Is Nothing Then
            mnuSDKInstallers = New TD.SandBar.MenuBarItem("Cerberus X SDKs")
            'Creating the installers items
            StartUp.Padre.MainMenu.Items.Insert(5, mnuSDKInstallers)
        End If
        Dim ensure = MonkeyLanguageDocument.Instanceless
        ' BeginGroup on the first and last buttons starts a new visual group at those items in the
        ' menu.
        mnuInstallDesktop = New TD.SandBar.MenuButtonItem("Install Windows Desktop tools") : mnuSDKInstallers.Items.Add(mnuInstallDesktop) : mnuInstallDesktop.BeginGroup = True : mnuInstallDesktop.Image = My.Resources.Resources.game
        mnuInstallFlash = New TD.SandBar.MenuButtonItem("Install Flash tools") : mnuInstallFlash.Image = My.Resources.Resources.Flash : mnuSDKInstallers.Items.Add(mnuInstallFlash)

        mnuInstallAndroid = New TD.SandBar.MenuButtonItem("Install Android tools") : mnuInstallAndroid.Image = My.Resources.Resources.Android : mnuSDKInstallers.Items.Add(mnuInstallAndroid)
        mnuXNAInstaller = New TD.SandBar.MenuButtonItem("Install XBOX360 and XNA tools") : mnuSDKInstallers.Items.Add(mnuXNAInstaller) : mnuXNAInstaller.Image = My.Resources.Resources.xbox
        mnuInstallWindows8 = New TD.SandBar.MenuButtonItem("Install Windows 8 tools") : mnuSDKInstallers.Items.Add(mnuInstallWindows8) : mnuInstallWindows8.Image = My.Resources.Resources.os_windows8_16
        mnuOpenAndroidTools = New TD.SandBar.MenuButtonItem("Open Android development tools") : mnuSDKInstallers.Items.Add(mnuOpenAndroidTools) : mnuOpenAndroidTools.Image = My.Resources.Resources.Android : mnuOpenAndroidTools.BeginGroup = True
    End Sub

    ''' <summary>
    ''' Builds a four-step script: a confirm page, the MinGW zip, the OpenAL setup and a finish
    ''' page. Actions are added in the order the user should meet them, and ExecuteScript receives
    ''' the finished list.
    ''' </summary>
    Private Sub mnuInstallDesktop_Activate(sender As Object, e As EventArgs) Handles mnuInstallDesktop.Activate
        Dim installScript = New InsScript With {.HeaderName = "Install MinGW tools", .BigIcon128x128 = My.Resources.cpp}

        Dim actn As New InsScript.InstallAction
        With actn
            .kind = InsScript.InstallAction.actionKind.YesNoPage
            .message = "We're going to download and install all required SDK tools to create desktop apps and games."
        End With
        installScript.Add(actn)

        actn = New InsScript.InstallAction
        With actn
            .kind = InsScript.InstallAction.actionKind.InstallZip
            ' OptionalIfExists together with the MINGW_PATH setting attached below marks this step
            ' as one that an existing install may make unnecessary. AllowFolderSelection lets the
            ' user pick where it goes.
            .OptionalIfExists = True
            .AllowFolderSelection = True
            .remoteFile = "http://downloads.example/sdks/MinGW.zip"
            .ZipAppendFolder = True
            ' The only default location is the bare system drive from SysDrive, e.g. "C:", with no
            ' trailing separator.
            .defaultLocations.Add(DesktopManager.SysDrive())
            .message = "Downloading and installing MinGW Tools..."
            .configParam = Preferences.Prefs.Page("SDKS").GetSetting("MINGW_PATH")
        End With
        installScript.Add(actn)

        'Now add OAL
        actn = New InsScript.InstallAction
        With actn
            .kind = InsScript.InstallAction.actionKind.InstallSetup
            .remoteFile = "http://downloads.example/sdks/oalinst.exe"
            .message = "Downloading and installing OpenAL"
        End With
        installScript.Add(actn)

        'Installation should be OK now
        actn = New InsScript.InstallAction
        With actn
            .message = "Desktop Tools installed!"
            .kind = InsScript.InstallAction.actionKind.FinishPage
        End With
        installScript.Add(actn)

        InstallRunner.ExecuteScript(installScript)

    End Sub

    ''' <summary>
    ''' There is no install script here. After a yes answer the user is sent to the browser download
    ''' page and told to finish the install there. Valid targets are then refreshed with
    ''' RefreshValidTargets(True), right after the second message call.
    ''' </summary>
    Private Sub mnuXNAInstaller_Activate(sender As Object, e As EventArgs) Handles mnuXNAInstaller.Activate

        If (IOUtils.AskBox("Do you want to download and install all required SDK tools to create XBOX360 and XNA apps and games?") = DialogResult.Yes) Then

            IOUtils.Msg("To install XNA developoment, you only need to download and install the Microsoft XNA Games Studio. Jungle Ide will bring the download for you.")
            StartUp.Padre.NavigateTo("http://www.microsoft.com/en-us/download/confirmation.aspx?id=23714")
            IOUtils.Msg("Just click here once you've finished downloading and installing the XNA Games Studio to let Jungle Ide refresh the list of installed SDKs")

            MonkeyLanguageDocument.RefreshValidTargets(True)
            IOUtils.Msg("The XNA target should now be available. Enjoy!")

        End If
    End Sub

    ''' <summary>
    ''' Builds the script in this order: confirm page, JDK setup (appended by the shared helper),
    ''' Flex SDK zip, then the finish page.
    ''' </summary>
    Private Sub mnuInstallFlash_Activate(sender As Object, e As EventArgs) Handles mnuInstallFlash.Activate
        'Ask the user if he wants to install flash tools
        Dim installScript = New InsScript With {.HeaderName = "Install Flash SDKs", .BigIcon128x128 = My.Resources.Flex_big}

        Dim actn As New InsScript.InstallAction
        With actn
            .message = "We're going to install all required SDK tools to create Flash apps and games. Press Next to begin"
            .kind = InsScript.InstallAction.actionKind.YesNoPage
        End With
        installScript.Add(actn)


        ' Putting the JDK action here places it between the confirm page and the Flex SDK step.
        Append_JDK_to_script(installScript)

        actn = New InsScript.InstallAction()
        With actn
            .OptionalIfExists = True
            .message = "Downloading and installing the required Flex_SDK. Unzipping can take several minutes, wait patiently"
            .kind = InsScript.InstallAction.actionKind.InstallZip
            .remoteFile = flexSDK
            .AllowFolderSelection = True
            .ZipAppendFolder = True
            .defaultLocations.Add(DesktopManager.SysDrive())
            ' FLEX_PATH is the SDKS preference this zip step is tied to. The step follows the same
            ' optional, folder-selectable pattern as the MinGW zip.
            .configParam = Preferences.Prefs.Page("SDKS").GetSetting("FLEX_PATH")
        End With
        installScript.Add(actn)

        actn = New InsScript.InstallAction
        With actn
            .message = "Flash Tools installed!"
            .kind = InsScript.InstallAction.actionKind.FinishPage
        End With
        installScript.Add(actn)

        InstallRunner.ExecuteScript(installScript)

    End Sub
    ''' <summary>
    ''' Appends one JDK setup action to the given script, at whatever point in the script it is
    ''' called. If the installer's folder is not found, LocateFolderMessage is the prompt shown to
    ''' the user. The two default locations are the same JDK folder under the x86 and the native
    ''' Program Files folders.
    ''' </summary>
    Private Sub Append_JDK_to_script(script As InsScript)
        Dim actn As New InsScript.InstallAction()
        With actn
            .message = "Downloading and installing the required Java JDK platform"
            .kind = InsScript.InstallAction.actionKind.InstallSetup
            .remoteFile = flashJava
            .LocateFolderMessage = "Could not find the installation folder for JAva JDK, please NEXT to locate it manually."
            ' Ties this step to the JDK_PATH setting of the SDKS preference page, shared by every
            ' script that calls this helper.
            .configParam = Preferences.Prefs.Page("SDKS").GetSetting("JDK_PATH")
            .defaultLocations.Add(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Java\jdk1.7.0_55")
            .defaultLocations.Add(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\Java\jdk1.7.0_55")
            .OptionalIfExists = True
        End With
        script.Add(actn)
    End Sub

    ''' <summary>
    ''' Takes the first two characters of the system directory, e.g. "C:\Windows\system32" gives
    ''' "C:". Callers add their own separator when they need a path below the root.
    ''' </summary>
    Public Shared Function SysDrive$()
        Return Microsoft.VisualBasic.Left$(Environment.SystemDirectory, 2)
    End Function

    Public Shared Sub EnsureMonkeyIsLoaded()
    End Sub


    ''' <summary>
    ''' Builds the Android script in this order: confirm page, Apache Ant zip, JDK setup, Android
    ''' SDK setup, a command-line SDK update and a finish page. The update must come after the SDK
    ''' setup, because it runs a tool from inside the SDK folder.
    ''' </summary>
    Private Sub mnuInstallAndroid_Activate(sender As Object, e As EventArgs) Handles mnuInstallAndroid.Activate
        'We want to download all this files to get android core SDKs
        'Java SDK http://www.oracle.com/technetwork/java/javase/downloads/jdk7-downloads-1880260.html (Accepting the license)
        'Apache ANT http://www.apache.org/dist/ant/binaries/apache-ant-1.9.4-bin.zip
        'Android sdk  http://developer.android.com/sdk/index.html
        '5.- Open "SDK Manager" from CMD using ANDROIDE/tools/android.bat

        MonkeyLoader.EnsureMonkeyIsLoaded()

        Dim installScript = New InsScript With {.HeaderName = "Install Android SDK", .BigIcon128x128 = My.Resources.android_big}

        Dim actn As New InsScript.InstallAction
        With actn
            .message = "We're going to install all required SDK tools to create Android apps and games. Press Next to begin"
            .kind = InsScript.InstallAction.actionKind.YesNoPage
        End With
        installScript.Add(actn)

        actn = New InsScript.InstallAction
        With actn
            .message = "We're now downloading and installing the Apache ANT tool required for Android development."
            .OptionalIfExists = True
            .kind = InsScript.InstallAction.actionKind.InstallZip
            .remoteFile = "http://downloads.example/sdks/apache-ant-1.9.4-bin.zip"
            .AllowFolderSelection = True
            ' SysDrive gives "C:", so this default becomes "C:/Ant/", with forward slashes.
            .defaultLocations.Add(DesktopManager.SysDrive() & "/Ant/")
            .configParam = Preferences.Prefs.Page("SDKS").GetSetting("ANT_PATH")
            .ZipAppendFolder = True
        End With
        installScript.Add(actn)

        Append_JDK_to_script(installScript)

        actn = New InsScript.InstallAction()
        With actn
            .OptionalIfExists = True
            .message = "We're now downloading and installing Google Android development tools. " & vbCr &
            "Be sure to remember where this tools are installed, you may be asked later to configure Cerberus X."
            .kind = InsScript.InstallAction.actionKind.InstallSetup
            .remoteFile = "http://downloads.example/sdks/android-windows.exe"
            .LocateFolderMessage = "Could not automatically find the installation folder for the Adnoird tools. please NEXT to locate it manually."
            .configParam = Preferences.Prefs.Page("SDKS").GetSetting("ANDROID_PATH")
            ' Three candidate SDK folders are listed: x86 Program Files, native Program Files and
            ' the per-user local application data folder.
            .defaultLocations.Add(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\Android\android-sdk")
            .defaultLocations.Add(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\Android\android-sdk")
            .defaultLocations.Add(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Android\android-sdk")
        End With
        installScript.Add(actn)

        ' Runs the relative command tools\android.bat. It is tied to the same ANDROID_PATH setting
        ' as the setup step above, so it depends on that step having produced the SDK folder.
        ' installParams holds the package filter passed on the command line.
        actn = New InsScript.InstallAction() With {.kind = InsScript.InstallAction.actionKind.ExecuteExternal, .installParams = "--silent update sdk -u --filter android-13,platform-tools,android-19,android-3,android-10,android-16 ", .runnableCommand = "tools\android.bat", .configParam = Preferences.Prefs.Page("SDKS").GetSetting("ANDROID_PATH"), .message = "Installing minimum Android SDK API versions 3, 10, 16, 13 and 19 from the command line. Please, follow command line instructions"}
        installScript.Add(actn)

        'Installation should be OK now
        actn = New InsScript.InstallAction
        With actn
            .message = "IMPORTANT: Android tools have been installed. However, you may need to install your Android device driver in order to build and test your games and applications in a real device."
            .kind = InsScript.InstallAction.actionKind.FinishPage
        End With
        installScript.Add(actn)

        InstallRunner.ExecuteScript(installScript)

    End Sub

    ''' <summary>
    ''' Asks for confirmation twice when the OS looks unsupported: once to go on anyway, and once
    ''' for the download itself. As with XNA, the install is left to the browser download page,
    ''' followed by a target refresh.
    ''' </summary>
    Private Sub mnuInstallWindows8_Activate(sender As Object, e As EventArgs) Handles mnuInstallWindows8.Activate

        Dim isUnsupportedOS As Boolean = False
        ' A major version below 6 counts as unsupported, and so does major 6 with a minor below 2.
        ' For example, 6.1 is flagged, while 6.2 and 10.0 pass.
        If Environment.OSVersion.Version.Major < 6 Then
            isUnsupportedOS = True
        Else
            If Environment.OSVersion.Version.Major = 6 And Environment.OSVersion.Version.Minor < 2 Then isUnsupportedOS = True
        End If

        ' OrElse skips the warning prompt entirely on a supported OS. On an unsupported OS, going
        ' on requires a Yes to the warning.
        If Not isUnsupportedOS OrElse IOUtils.AskBox("It seems your computer is running an unsupported OS. To install Windows 8 and Windows Phone 8 Apps target, you need to be running Windows 8. Do you want to attempt to install the required tools anyway?") = DialogResult.Yes Then


            If (IOUtils.AskBox("Do you want to download and install all required SDK tools to create Cerberus X Windows 8 apps and games?") = DialogResult.Yes) Then

                IOUtils.Msg("To install Windows 8 Metro Apps developoment, you only need to download and install the Microsoft Visual Studio 2013 for Windows 8. Jungle Ide will bring the download for you.")
                StartUp.Padre.NavigateTo("http://www.microsoft.com/en-us/download/confirmation.aspx?id=42670")
                IOUtils.Msg("Just click here once you've finished downloading and installing the the package")

                MonkeyLanguageDocument.RefreshValidTargets(True)
                IOUtils.Msg("The Windows 8 target should now be available. Enjoy!")

            End If

        End If

    End Sub

    Private Sub mnuOpenAndroidTools_Activate(sender As Object, e As EventArgs) Handles mnuOpenAndroidTools.Activate
        ' Reads ANDROID_PATH with "" as the default, so a missing setting and an empty one both
        ' reach the message below.
        Dim path As String = Preferences.Prefs.Page("SDKS").Value("ANDROID_PATH", "")

        If (path = "") Then
            JungleCore.IOUtils.Msg("The ANDROID_PATH variable has not been set in the Jungle Ide preferences dialog. This can be solved this way: " & vbCr & vbCr _
                    & "Easy option: Install the Android targe using Jungle IDE (Go to Cerberus X SDK / Install Android) ." & vbCr & vbCr _
                     & "Manual option: If you have already installed the Android SDK without using Jungle Ide, you can set the install location in the Jungle Ide preferences dialog, in the SDKS page.")
            Return
        End If

        ' Adds the executable name to the stored folder, e.g. "C:\Android\android-sdk" becomes
        ' "C:\Android\android-sdk\SDK Manager.exe".
        path += "\SDK Manager.exe"

        Dim awinShell = New Process
        With awinShell
            .StartInfo.FileName = path
            .StartInfo.UseShellExecute = True
            .StartInfo.WindowStyle = ProcessWindowStyle.Normal
            ' The "runas" verb asks Windows for elevation, and it only works because
            ' UseShellExecute is True.
            .StartInfo.Verb = "runas"
            ' A failed Start, for example a missing executable or a declined elevation prompt, is
            ' caught. Its message is shown to the user instead of being raised further.
            Try
                .Start()
            Catch ex As Exception
                IOUtils.Msg("Android SDK could not be launched. " & ex.Message)
            End Try
        End With

    End Sub


End Class
