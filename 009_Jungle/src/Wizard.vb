Imports System.IO

Public Class Wizard

    Public Function Demo_Location() As String
        Dim Loc$ = ""
        Dim Intentos% = 0

        ' Makes up to ten attempts to fetch the demo location text, waiting 100 ms after each
        ' failure. Exit While is reached only after a download that did not throw. For example,
        ' success on the third attempt leaves Intentos at 2 and returns the fetched text, while
        ' ten failures leave it at 10 and select the fixed fallback below.
        While Intentos < 10
            Try
                Loc = FrmDownloading.DownloadText("http://www.ide-portal.example/monkeydemolocation.txt", True)
            Catch
                Intentos += 1
                System.Threading.Thread.Sleep(100)
                Continue While
            End Try
            Exit While
        End While

        If Intentos >= 10 Then
            Return "http://www.monkeycoder.co.nz/file/get.php?file=/Products/demos/MonkeyDemo63.zip"
        End If

        Return Loc
    End Function

    ''' <summary>
    ''' The chosen path goes straight into LblMonkeyPath, so LblMonkeyPath_TextChanged checks it
    ''' right away.
    ''' </summary>
    Private Sub ButLocateMonkey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButLocateMonkey.Click
        Dim SelectFolder As FolderBrowserDialog = New FolderBrowserDialog
        SelectFolder.Description = "Select the Monkey folder in your system"
        SelectFolder.ShowNewFolderButton = False
        SelectFolder.ShowDialog()
        LblMonkeyPath.Text = SelectFolder.SelectedPath

    End Sub

    Private Sub MonkeyLocationPage_BeforeDisplay(ByVal sender As Object, ByVal e As System.EventArgs) Handles MonkeyLocationPage.BeforeDisplay

    End Sub

    Private Sub MonkeyLocationPage_BeforeMoveNext(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MonkeyLocationPage.BeforeMoveNext
        ' The page is valid if the path is non-empty and contains a "modules" subfolder, or if
        ' ChkDisableMonkey is ticked. For example, "C:\X" with no "C:\X\modules" and the box
        ' unticked cancels the move and keeps the user on this page.
        If (LblMonkeyPath.Text = "" Or Not System.IO.Directory.Exists(LblMonkeyPath.Text & "\modules")) And Not ChkDisableMonkey.Checked Then
            MsgBox("You don't have selected a valid Monkey setup folder. If you don't want to use the Monkey language, please select the apropiate checkbox", MsgBoxStyle.Exclamation)
            e.Cancel = True
        End If
    End Sub

    Private Sub ConfigWizard_Cancel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfigWizard.Cancel

    End Sub

    ''' <summary>
    ''' Order of steps: save the language location, write the marker file, store the user name and
    ''' code, offer the slow-machine profile, then persist all preferences. If the marker file
    ''' cannot be opened, the sub returns before any of the preference steps, so none of them are
    ''' saved.
    ''' </summary>
    Private Sub ConfigWizard_Finish(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfigWizard.Finish
        ' Save the monkey config first:

        Jungle.MonkeyLanguage.MonkeyLanguageDocument.SaveMonkeyLocation(LblMonkeyPath.Text)

        Dim F As FileStream
        Dim R As StreamWriter
        ' FileMode.Create overwrites any earlier configured.dat, and the file ends up holding the
        ' single line WZ0001.
        Dim Filename$ = JungleCore.Persistence.Folders.Settings & "\configured.dat"

        F = JungleCore.Persistence.SecureFileStream(Filename, FileMode.Create, FileAccess.Write)

        If F Is Nothing Then
            JungleCore.IOUtils.Msg("Could not save the configuration wizard results to disk due a system I/O problem.")
            Exit Sub
        End If

        R = New StreamWriter(F)

        R.WriteLine("WZ0001")

        R.Close() : F.Close()

        JIS.Prefs.Page("General").Value("UserName", "") = JungleCore.UltraStrings.MTrim(TxtUsername.Text)
        ' The activation code is passed through SimpleCrypt before it is stored.
        ' WizUsernamePassword_BeforeDisplay passes the stored value through SimpleCrypt again when
        ' it reads it back.
        JIS.Prefs.Page("General").Value("ActivationCode", "") = JungleCore.UltraStrings.SimpleCrypt(JungleCore.UltraStrings.MTrim(TxtLicense.Text))

        ' Machines under 1500 MHz are offered the reduced profile. Only a Yes answer changes the
        ' four settings, and No or Cancel leave them as they are.
        If JungleCore.Cpu.GetSpeed() < 1500 Then
            If MsgBox("Your computer has a CPU speed of only " & JungleCore.Cpu.GetSpeed & "MHz. Do you want Jungle Ide to " & _
                      "auto-configure for slow machines?" & _
                      Chr(13) & "Some features will be disabled in order to " & _
                                "maintain better execution on low end machines. All settings can be " & _
                                "enabled later on the preferences dialog.", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then

                JIS.Prefs.Page("Monkey").Value("BackgroundCompiler", True) = "False"
                JIS.Prefs.Page("Monkey").Value("DisableBackgroundOnConnection", True) = "True"
                JIS.Prefs.Page("Monkey").Value("Advancedcoloring", True) = "False"
                JIS.Prefs.Page("Monkey").Value("showloadingparser", True) = "True"

            End If

        End If

    
        JIS.SaveAllPreferences()
    End Sub
    ''' <summary>
    ''' Removes a page from the wizard's chain by linking its neighbours to each other. Both
    ''' PreviousPage and NextPage must be set, or the call fails with a NullReferenceException.
    ''' </summary>
    Public Sub HidePage(ByVal WizPage As Divelements.WizardFramework.WizardPage)
        WizPage.PreviousPage.NextPage = WizPage.NextPage
        WizPage.NextPage.PreviousPage = WizPage.PreviousPage
    End Sub

    Private Sub LblMonkeyPath_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblMonkeyPath.Click

    End Sub

    Private Sub LblMonkeyPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LblMonkeyPath.TextChanged
        ' Uses the same rule as MonkeyLocationPage_BeforeMoveNext, but here it only shows or
        ' clears an error marker beside the label and does not block anything.
        If (LblMonkeyPath.Text = "" Or Not System.IO.Directory.Exists(LblMonkeyPath.Text & "\modules")) And Not ChkDisableMonkey.Checked Then
            Validation.SetError(LblMonkeyPath, "Folder is not valid." & Chr(13) & "Monkey was not found in the folder")
        Else
            Validation.SetError(LblMonkeyPath, "")
        End If
    End Sub
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Font = SystemFonts.MessageBoxFont

        Me.Icon = StartUp.Padre.Icon
    End Sub

    Private Sub PageInstallKind_BeforeDisplay(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageInstallKind.BeforeDisplay

        ' A Static local keeps its value between calls, so the radio button default is applied
        ' only the first time this wizard instance shows the page. Any choice made later by the
        ' user is kept when they move back to it.
        Static First As Boolean = False

        If First = False Then
            RadioHaveMonkey.Checked = True
        End If
        First = True

    End Sub

    ''' <summary>
    ''' The download path runs in this order: accept the notice (Agree), download the zip to Temp,
    ''' choose a folder, unzip, and derive the install path. Every failure or cancel sets e.Cancel,
    ''' which keeps the wizard on this page.
    ''' </summary>
    Private Sub PageInstallKind_BeforeMoveNext(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PageInstallKind.BeforeMoveNext
        If RadioGetMonkey.Checked Then
            If Not Agree() Then
                e.Cancel = True
                Exit Sub
            End If

            ' Disposed when done, not closed: Mono does not carry out a Close asked while the
            ' wizard is the active modal form, and the window stayed on screen.
            Dim RTM As New JungleCore.RunTimeMessage(Me)

            RTM.Text = "Installing Monkey demo..."
            RTM.Info.Text = "Downloading from monkeycoder.co.nz"

            RTM.Show() : RTM.Refresh()
            Try
                ' A False return from Download is turned into an exception so that it reaches the
                ' general error handler below.
                If Not FrmDownloading.Download(Demo_Location(), "", "", JungleCore.Persistence.Folders.Temp & "\monkey_demo.zip") Then
                    Throw New Exception("Error downloading Monkey demo")
                End If
            Catch ex As OperationCanceledException
                Try
                    If IO.File.Exists(JungleCore.Persistence.Folders.Temp & "\monkey_demo.zip") Then Kill(JungleCore.Persistence.Folders.Temp & "\monkey_demo.zip")
                Catch : End Try
                RTM.Dispose() : e.Cancel = True
                Exit Sub
            Catch ex As Exception
                JungleCore.IOUtils.Msg("There was an error downloading the Monkey + Mojo demo." & vbCr & vbCr & ex.Message)
                e.Cancel = True
                RTM.Dispose()
                Exit Sub
            End Try


            RTM.Info.Text = "Installation folder selection"

            RTM.Refresh()
            ' Ok, downloaded monkey... now, what?
            Dim folderDialog As New FolderBrowserDialog

            folderDialog.Description = "Select the folder to install the Monkey Demo"
            ' The folder browser starts in the user's Documents folder.
            folderDialog.SelectedPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments

            Dim FolderResult As DialogResult = folderDialog.ShowDialog()

            If FolderResult <> System.Windows.Forms.DialogResult.OK OrElse folderDialog.SelectedPath = "" Then
                e.Cancel = True : RTM.Dispose()
                Exit Sub
            End If

            RTM.Info.Text = "Installing demo..."
            RTM.Refresh()

            ' Decompress the ZIP file here...
            JungleCore.ZipUtil.UnZipFiles(JungleCore.Persistence.Folders.Temp & "\monkey_demo.zip", folderDialog.SelectedPath, "", False)

            ' Set the folder of mokey here... search the first folder of the zip file to search for the monkey demo
            Dim zipRootFolder$ = JungleCore.ZipUtil.GetFirstFolder(JungleCore.Persistence.Folders.Temp & "\monkey_demo.zip", "")
            ' The root folder name from the zip is normalised to backslashes with no trailing
            ' slash. For example, "abc/" becomes "abc", and with "C:\Docs" as the chosen folder
            ' the label becomes "C:\Docs\abc".
            zipRootFolder = zipRootFolder.Replace("/", "\")
            If zipRootFolder.EndsWith("\") Then zipRootFolder = Strings.Left(zipRootFolder, zipRootFolder.Length - 1)

            RTM.Dispose()

            Dim installFolder$ = folderDialog.SelectedPath
            If Not installFolder.EndsWith("\") Then installFolder += "\"
            LblMonkeyPath.Text = installFolder & zipRootFolder

            ' The path is already filled in here, so the page after this one is skipped. The page
            ' that is reached cannot move back.
            PageInstallKind.NextPage = PageInstallKind.NextPage.NextPage
            PageInstallKind.NextPage.AllowMovePrevious = False

        End If
    End Sub

    ''' <summary>
    ''' Shows a progress window, fetches the demo notice text and returns the user's answer from
    ''' AcceptLicenseDemo.License. An empty text or any exception shows a message and returns False.
    ''' Every path disposes the progress window before it returns.
    ''' </summary>
    Public Function Agree() As Boolean

        ' Disposed when done, not closed (see PageInstallKind_BeforeMoveNext).
        Dim rtm As New JungleCore.RunTimeMessage(Me)

        rtm.Text = "Getting licensing info..."
        rtm.Info.Text = "Communicating with ide-portal.example..."

        rtm.Show() : rtm.Refresh()

        Dim Web As New Net.WebClient

        Try
            Dim License_Demo As String = FrmDownloading.DownloadText("http://www.ide-portal.example/DemoWarning.txt", True)

            ' Line feeds are widened to CRLF, so "a" LF "b" becomes "a" CR LF "b".
            License_Demo = License_Demo.Replace(vbLf, vbCrLf)

            If License_Demo = "" Then
                rtm.Dispose()
                JungleCore.IOUtils.Msg("Error getting Monkey demo information. Be sure to be connected to internet.")
                Return False
            End If

            If AcceptLicenseDemo.License(License_Demo) Then
                rtm.Dispose()
                Return True
            Else
                rtm.Dispose()
                Return False
            End If

        Catch ex As Exception
            rtm.Dispose()
            JungleCore.IOUtils.Msg("Error getting Monkey demo information. Be sure to be connected to internet.")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Pre-fills both text boxes from the "General" preferences page each time this page is shown.
    ''' </summary>
    Private Sub WizUsernamePassword_BeforeDisplay(ByVal sender As Object, ByVal e As System.EventArgs) Handles WizUsernamePassword.BeforeDisplay
        TxtUsername.Text = JIS.Prefs.Page("General").Value("UserName", "")
        TxtLicense.Text = JungleCore.UltraStrings.SimpleCrypt(JIS.Prefs.Page("General").GetSetting("ACTIVATIONCODE").Value)
    End Sub

End Class
