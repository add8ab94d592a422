Imports JungleCore
Imports JungleIdeSE
Imports TD.SandBar
Imports JungleCore.UltraStrings
Imports JungleCore.IOUtils
Imports System.Web
Imports GalmeRex.ModUpdateManager
Imports GalmeRex
Imports System.IO
''' <summary>
''' Checks for and installs program updates. CheckUpdates first runs CheckForUpdatesExpirationTime
''' to validate the license's updates time. It then downloads the official version string and
''' compares it with the built-in one. If the user accepts, UpdateJungle fetches the installer
''' location, fills in credentials, downloads the installer into the Updates folder, closes the
''' solution and documents, runs the installer and closes the main form. CheckForModuleUpdates is a
''' separate path for language modules.
''' </summary>
Module Updater


    ''' <summary>
    ''' Runs only when the General page's "autoupdate" preference is True, which is also its
    ''' default. The check runs on a background thread so the UI is not blocked and the thread does
    ''' not keep the process alive at exit.
    ''' </summary>
    Public Sub ThreadCheckUpdates()
        If Preferences.Prefs.Page("General").Value("autoupdate", True) = True Then
            Dim thr As Threading.Thread
            thr = New Threading.Thread(AddressOf SecondCheckUpdates)
            thr.IsBackground = True
            thr.Start()
        End If
    End Sub

    ''' <summary>
    ''' Silent check with no dialogs. StartUp.OfficialVersion receives the newer version, or "" when
    ''' up to date or when the check fails. The days count is discarded because a literal is passed
    ''' for the ByRef argument.
    ''' </summary>
    Public Sub SecondCheckUpdates()
        StartUp.OfficialVersion = CheckUpdates(False, False, 0)
    End Sub


    ''' <summary>
    ''' Collects module signatures from every loaded language, skipping languages that return
    ''' Nothing, and asks ModUpdateManager.SyncCheck for updaters. With prompt, a progress window is
    ''' shown during the check and the full list is returned.
    ''' </summary>
    Public Function CheckForModuleUpdates(prompt As Boolean) As List(Of ModUpdateManager.ModUpdater)
        Dim modslist As New List(Of ModSignature)
        For Each lang As LanguagesManager.LanguageData In LanguagesManager.Languages
            Dim mods = lang.LanguageInstance.GetModulesList
            If mods IsNot Nothing Then modslist.AddRange(mods)
        Next
        Dim l As New ModUpdateManager
        l.ModulesList = modslist
        Dim frm As RunTimeMessage
        frm = Nothing
        If prompt = True Then
            frm = New RunTimeMessage(StartUp.Padre)
            frm.Info.Text = "Gathering modules update info..."
            frm.Show()
            frm.Refresh()
        End If
        Dim modupds = l.SyncCheck()
        If prompt = False Then
            ' In silent mode a list where no entry needs an update, including an empty list,
            ' becomes Nothing, so callers can test for Nothing alone.
            If modupds.Any(Function(ModuleUpdate As ModUpdater) ModuleUpdate.UpdateRequired) = False Then modupds = Nothing
        End If
        ' Errors while closing the progress window are swallowed so the gathered result is still
        ' returned.
        If frm IsNot Nothing Then
            Try
                frm.Close()
                frm = Nothing
            Catch
            End Try
        End If

        Return modupds
    End Function

    ''' <summary>
    ''' Appends Rnd()*50000 as a query value so each request URL differs from the last one.
    ''' </summary>
    Private Function UpdatesURL(ByVal updateLite As Boolean) As String
        If updateLite = True Then
            Return "http://www.vendor.example/liteversion.txt?vers=" & CStr(Rnd() * 50000)
        Else
            Return "http://www.vendor.example/version.txt?vers=" & CStr(Rnd() * 50000)
        End If
    End Function

    ''' <summary>
    ''' Validates the license's remaining updates time. The result starts with success True, and
    ''' only a False value stops CheckUpdates. ExpDAys receives the days left, which is negative
    ''' once expired; Lite builds skip the server and get 1. In non-prompt mode an empty serial only
    ''' logs a console line and still reports success.
    ''' </summary>
    Public Function CheckForUpdatesExpirationTime(ByVal serial As String, ByVal prompt As Boolean, ByVal updateJungleLite As Boolean, ex As RunTimeMessage, ByRef ExpDAys As Integer) As UpdatesTimeCheckResult
        Dim testr As New UpdatesTimeCheckResult
        If serial = "" Then
            If updateJungleLite = True Then
                'nada
            Else
                If prompt = True Then
                    If JungleCore.IOUtils.AskBox("Jungle Ide username and license number has to be set in the Preferences dialog in order to update Jungle Ide." & Chr(13) & "Do you want to do this now?") = DialogResult.Yes Then
                        Preferences.ShowDialog()
                        ' Re-reads the activation code, since the user may have just entered it in
                        ' the dialog.
                        serial = SimpleCrypt(Preferences.Prefs.Page("General").Value("ACTIVATIONCODE", ""))
                        If serial <> "" Then
                            ' The caller's progress window is closed before the nested call
                            ' because CheckUpdates opens its own. ex is ByVal, so clearing it
                            ' affects only this local.
                            ex.Close()
                            ex = Nothing
                            ' CheckUpdates calls back into this function with the new serial, so
                            ' this branch runs the whole update check and only relays the version
                            ' found.
                            testr.gotVersion = CheckUpdates(updateJungleLite, prompt, ExpDAys)
                            If testr.gotVersion <> "" Then testr.success = True
                            Return testr
                        Else
                            MsgBox("Jungle Ide could not be updated because of a missing serial number.")
                            ex.Close()
                            ex = Nothing
                            testr.success = False
                            Return testr
                        End If
                    Else
                        JungleCore.IOUtils.Msg("Jungle Ide was unable to check for updates.")
                        ex.Close()
                        ex = Nothing
                        testr.success = False
                        Return testr
                    End If
                Else
                    WriteInConsole("IMPORTANT: Jungle Ide username and license number have to be set in the Preferences dialog (Tools / Preferences)", True)
                End If
            End If
        Else
            If updateJungleLite = True Then
                ExpDAys = 1
            Else

                If prompt = True Then
                    WriteInConsole("Accessing account...", True)
                End If

                ' ex is Nothing when CheckUpdates was not prompting, hence the guard.
                If ex IsNot Nothing Then ex.ExtraInfo.Text = "Logging in to www.vendor.example" : ex.Refresh() : JungleTaskBar.SetProgressState(TaskBarStatus.Indeterminate)

                Try
                    ' Now.Millisecond varies the URL. The reply is either an "ERR…" rejection or
                    ' an expiry date.
                    Dim updatesTime As String = FrmDownloading.DownloadText("http://www.vendor.example/getuserexpiration.php?serial=" & serial & "&temp=" & Now.Millisecond, True)
                    If prompt Then JungleTaskBar.SetProgressState(TaskBarStatus.None)
                    ' A non-empty LastError means the download failed. It is shown in a box or the
                    ' console, and success becomes False.
                    If FrmDownloading.LastError <> "" Then
                        If prompt = True Then
                            MsgBox(FrmDownloading.LastError)
                        Else
                            WriteInConsole(FrmDownloading.LastError, True)
                        End If
                        If ex IsNot Nothing Then
                            Try : ex.Close() : Catch : End Try
                        End If
                        testr.success = False
                        Return testr
                    End If

                    ' A reply beginning with "ERR" means the server rejected the serial.
                    If updatesTime.StartsWith("ERR") Then
                        testr.success = False
                        If prompt = True Then
                            JungleCore.IOUtils.Msg("The supplied license is not a valid license." & vbCr & vbCr & "IMPORTANT: Be sure that you have created a user at www.vendor.example and that your license has been registered and activated too.")
                            ex.Close()
                            Return testr
                        Else
                            WriteInConsole("The supplied license number is not a valid active license number.", True)
                            Return testr
                        End If
                    End If

                    ' Reads fixed positions: characters 1–4 are the year, 6–7 the month and 9–10
                    ' the day, so a YYYY-MM-DD reply splits cleanly whatever the separators are. A
                    ' reply that does not convert to valid numbers throws, and the Catch below
                    ' handles it.
                    Dim year As String = Microsoft.VisualBasic.Left(updatesTime, 4)
                    Dim month As String = Mid(updatesTime, 6, 2)
                    Dim day As String = Mid(updatesTime, 9, 2)

                    Dim f As Date
                    f = New DateTime(year, month, day)
                    ' Days truncates toward zero and f is midnight of the expiry day. So 1.5 days
                    ' before gives 1, any time on the expiry day gives 0, and only from the next
                    ' day on is the result negative.
                    Dim diif As Integer = (f.Subtract(Now)).Days
                    ExpDAys = diif
                    If diif < 0 Then
                        If prompt = True Then
                            If JungleCore.IOUtils.AskBox("Your Jungle Ide has run out of updates time. Do you want to buy additional updates time now?") = DialogResult.Yes Then
                                Process.Start("http://www.vendor.example/index.php?section=buynow")
                            End If
                        Else
                            WriteInConsole("Your Jungle Ide Updates time has expired. Jungle Ide was unable to update your current Jungle Ide version.", True)
                        End If
                    Else
                        ' Warnings cover 1 to 29 days left; exactly 0 days triggers neither this
                        ' nor the expired branch.
                        If diif < 30 And diif > 0 Then
                            If prompt = True Then
                                If JungleCore.IOUtils.AskBox("Your Jungle Ide license updates time is about to end in " & diif & " days. Do you want to buy additional updates time now?") = DialogResult.Yes Then
                                    Process.Start("http://www.vendor.example/index.php?section=buynow")
                                End If
                            End If
                        End If
                    End If

                    If prompt Then WriteInConsole("Account session closed succesfully.", True)
                    If ex IsNot Nothing Then ex.ExtraInfo.Text = "Checking updates list... " : ex.Refresh()
                Catch oo As Exception
                    WriteInConsole("Unable to access your account. Maybe serial number is wrong, or www.vendor.example is down for maintenance.", True)
                    WriteInConsole("Updates time check could not be done properly.", True)
                End Try
            End If

        End If
        Return testr
    End Function
    ''' <summary>
    ''' success defaults to True. gotVersion is set only on the path that re-runs CheckUpdates after
    ''' the Preferences dialog.
    ''' </summary>
    Public Class UpdatesTimeCheckResult
        Public gotVersion As String
        Public success As Boolean = True
    End Class
    ''' <summary>
    ''' Shared fields, read and written without creating an instance: a show-dialog flag and a list
    ''' of module updaters.
    ''' </summary>
    Public Class UpdateModulesDialog
        Public Shared ShowDialog As Boolean = True
        Public Shared ModUpdates As List(Of ModUpdater)
    End Class

    ''' <summary>
    ''' Returns the newer official version, or "" when up to date, on any error, or when the license
    ''' check fails. Prompt switches between dialogs with a progress window and console-only output.
    ''' ExpDays is filled by the license check and later gates installation.
    ''' </summary>
    Public Function CheckUpdates(ByVal UpdateJungleLite As Boolean, Optional ByVal Prompt As Boolean = True, Optional ByRef ExpDays As Integer = 0) As String
        Dim url As String = UpdatesURL(UpdateJungleLite)
        Dim frm As RunTimeMessage
        frm = Nothing
        If Prompt = True Then
            frm = New RunTimeMessage(StartUp.Padre)
            frm.Owner = StartUp.Padre
            WriteInConsole("Checking for Jungle Ide updates." & (vbCrLf), False)
            WriteInConsole("Connecting to server..." & (vbCrLf), False)
            frm.Info.Text = "Checking for Jungle Ide updates..."
            frm.Text = "Checking for updates"
            frm.Show()
            frm.Refresh()
        End If
        Dim serial As String = ""
        serial = SimpleCrypt(Preferences.Prefs.Page("General").Value("ACTIVATIONCODE", ""))

        ' frm is handed over because the license check may close it or replace the flow with a
        ' nested check.
        If CheckForUpdatesExpirationTime(serial, Prompt, UpdateJungleLite, frm, ExpDays).success = False Then Return ""

        Try
            If Prompt Then JungleTaskBar.SetProgressState(TaskBarStatus.Indeterminate)

            Dim Version As String
            ' Trim strips surrounding whitespace and line breaks so the reply compares exactly
            ' against the built-in version.
            Version = Trim(FrmDownloading.DownloadText(url, True))
            If Prompt Then JungleTaskBar.SetProgressState(TaskBarStatus.None)
            ' Download failures become an exception so the single Catch below does all error
            ' reporting and window cleanup.
            If FrmDownloading.LastError <> "" Then
                Throw New Exception(FrmDownloading.LastError)
            End If
            If Prompt = True Then
                ' Any version string other than the built-in one counts as new, since there is no
                ' ordering comparison. Lite builds are always offered the update.
                If Version <> "16.06.22-A" Or UpdateJungleLite = True Then
                    WriteInConsole("The current official version is " & Version & vbCrLf, False)
                    If frm IsNot Nothing Then frm.Close() : frm = Nothing
                    If UpdateNowForm.AskUpdate(UpdateJungleLite) = MsgBoxResult.Yes Then
                        ' Expired licenses, with negative days, cannot install. 0 or more is
                        ' allowed, and Lite always has 1.
                        If ExpDays >= 0 Then
                            UpdateJungle(UpdateJungleLite)
                        Else
                            JungleCore.IOUtils.Msg("Your updates time has expired.")
                        End If
                    End If
                    Return Version
                Else
                    If frm IsNot Nothing Then frm.Close() : frm = Nothing
                    WriteInConsole("Your version is up to date" & vbCrLf, False)
                    JungleCore.IOUtils.Msg("There are no available updates")
                    Return ""
                End If
            Else
                If Version <> "16.06.22-A" Then
                    WriteInConsole("New version " & Version & " available.", True)
                    Return Version
                Else
                    Return ""
                End If

            End If
        Catch
            ' Err.Description carries the exception's message, including the LastError thrown
            ' above.
            If Prompt = True Then JungleCore.IOUtils.Msg("Error in connection. " & Err.Description)
            WriteInConsole(("Jungle wasn't able to check for updates" & (vbCrLf)), False)
            If frm IsNot Nothing Then frm.Close() : frm = Nothing
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Appends the current millisecond plus a random integer from 0 to 9999 so each request URL
    ''' differs.
    ''' </summary>
    Public Function UpdateLocation(ByVal updateJungleLite As Boolean) As String
        If updateJungleLite = True Then
            Return "http://www.vendor.example/litelocation.txt?time=" & Now.Millisecond.ToString & Int(Rnd() * CInt(10000))
        Else
            Return "http://www.vendor.example/updatelocation.txt?time=" & Now.Millisecond.ToString & Int(Rnd() * CInt(10000))
        End If
    End Function


    ''' <summary>
    ''' Replaces the {USER} and {PASS} placeholders with the URL-encoded username and the
    ''' SimpleCrypt result of the activation code. A URL without placeholders is returned unchanged.
    ''' </summary>
    Private Function ParseUserPassOnURL(unparsedURL As String) As String
        Dim username As String = HttpUtility.UrlEncode(Preferences.Prefs.Page("General").Value("USERNAME", ""))
        Dim password As String = HttpUtility.UrlEncode(SimpleCrypt(Preferences.Prefs.Page("General").Value("ACTIVATIONCODE", "")))
        unparsedURL = unparsedURL.Replace("{USER}", username)
        unparsedURL = unparsedURL.Replace("{PASS}", password)
        Return unparsedURL
    End Function

    Public Sub UpdateJungle(UpdateJungleLite As Boolean)

        ' Full builds need both a username and an activation code before anything is downloaded;
        ' Lite skips these checks.
        If UpdateJungleLite = False Then
            If Preferences.Prefs.Page("General").Value("USERNAME", "") = "" Then
                JungleCore.IOUtils.Msg("Jungle Ide username has to be set in the preferences dialog in order to let Jungle Ide download updates.")
                Exit Sub
            End If

            If Preferences.Prefs.Page("General").Value("ACTIVATIONCODE", "") = "" Then
                JungleCore.IOUtils.Msg("Jungle Ide license number has to be set in the preferences dialog to let Jungle Ide download updates.")
                Exit Sub
            End If
        End If

        Dim url As String
        url = FrmDownloading.DownloadText(UpdateLocation(UpdateJungleLite), True)
        If FrmDownloading.LastError <> "" Then
            JungleCore.IOUtils.Msg("Error getting the update location." & FrmDownloading.LastError)
            Exit Sub
        End If

        url = ParseUserPassOnURL(url)
        ' An HTML page returned instead of a plain location is taken to mean the credentials were
        ' rejected.
        If url.StartsWith("<!doctype html>", StringComparison.InvariantCulture) Then
            JungleCore.IOUtils.Msg("The update could not be downloaded. It seems the provided username and/or password credentials are not correct. You can edit this settings in the preferences dialog.")
            Exit Sub
        End If

        Dim FileToDownload As String
        url = Trim(url)
        ' The local name is "Update " plus the result of GetShortFileName. Slashes are turned into
        ' backslashes first, so it receives a Windows-style path.
        FileToDownload = "Update " & GetShortFileName(url.Replace("/", "\"))
        Try
            ' A leftover file from an earlier attempt is removed first. Deletion errors are
            ' ignored.
            If IO.File.Exists(JungleCore.Persistence.Folders.Updates & "\" & FileToDownload) Then
                Kill(JungleCore.Persistence.Folders.Updates & "\" & FileToDownload)
            End If
        Catch
        End Try

        Try
            ' A False return becomes OperationCanceledException. That path deletes the partial
            ' file and exits silently, while any other exception shows a message and exits.
            If FrmDownloading.Download(url, SimpleCrypt(Preferences.Prefs.Page("General").Value("ACTIVATIONCODE", "")), Preferences.Prefs.Page("General").Value("USERNAME", ""), JungleCore.Persistence.Folders.Updates & "\" & FileToDownload) = False Then
                Throw New OperationCanceledException("Download could not be completed.")
            End If
        Catch es As OperationCanceledException
            Try
                If IO.File.Exists(JungleCore.Persistence.Folders.Updates & "\" & FileToDownload) Then
                    Kill(JungleCore.Persistence.Folders.Updates & "\" & FileToDownload)
                End If
            Catch
            End Try
            Exit Sub
        Catch ex As Exception
            If UpdateJungleLite = False Then
                JungleCore.IOUtils.Msg("There was an error downloading the update. This usually means a bad configuration of username and license number, or that the JungleIde server is undergoing maintenance" & Chr(13) & vbCr & (ex.Message))
            Else
                JungleCore.IOUtils.Msg("Jungle Lite was not able to check for updates. Please, try again later.")
            End If

            Exit Sub
        End Try

        ' Falls back to MainForm when Padre was never set, since the steps below need a form.
        If Jungle.StartUp.Padre Is Nothing Then Jungle.StartUp.Padre = My.Forms.MainForm
        If Jungle.StartUp.Padre.DCSolutionExplorer.SolutionLoaded = True Then
            ' Closes the solution through its menu command so the normal close handling runs. If
            ' the solution is still loaded afterwards, the close was canceled and the update
            ' stops.
            My.Forms.MainForm.MnuCloseSolution.PerformActivate()
        End If
        If Jungle.StartUp.Padre.DCSolutionExplorer.SolutionLoaded = True Then
            MsgBox("Update process has been canceled.")
            Exit Sub
        End If
        ' Each modified document gets a save prompt. Modified is cleared whatever the answer, so
        ' closing the form later does not prompt again.
        For Each file As BaseLanguage In Jungle.DocCollection.Files
            If file.TextSource.Modified = True Then
                If JungleCore.IOUtils.AskBox("Save the changes to [" & file.FileName & "] before updating Jungle?") = DialogResult.Yes Then
                    file.SaveMe("")
                End If
                file.TextSource.Modified = False
            End If
        Next

        ' Starts the downloaded file and immediately closes the main form; nothing waits for the
        ' process to finish.
        Dim pr As New Process
        pr.StartInfo.FileName = JungleCore.Persistence.Folders.Updates & "\" & FileToDownload
        pr.Start()
        Jungle.StartUp.Padre.Close()

    End Sub
End Module
