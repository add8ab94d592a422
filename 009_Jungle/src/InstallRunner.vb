''' <summary>
''' Runs a scripted SDK installer. The public shared entry builds a runner, and its constructor
''' walks the script's linked list of actions in order, showing each one in a dialog and dispatching
''' by kind to a download-and-run step, an unzip step or a tool-launch step. Each step returns
''' whether the walk goes on, and a False return ends it. Install steps write the folder they find
''' into the action's setting. After the walk, the SDK path settings are rewritten into a marked
''' block of the config file, targets are refreshed and preferences are saved. InsScript and
''' InstallAction only hold data that the runner reads.
''' </summary>
Public Class InstallRunner
    Private currentAction As InsScript.InstallAction
    Private Dialog As InstallDialog


    ''' <summary>
    ''' All the work runs inside the private constructor, so by the time this returns the dialog is
    ''' closed and the config is rewritten; the result only reports whether the walk counted as
    ''' completed.
    ''' </summary>
    Public Shared Function ExecuteScript(ByVal Script As InsScript) As Boolean
        Dim X As New InstallRunner(Script)
        Return X.Completed
    End Function
    ' Set when the script runs to its last action or to a finish page.
    Private Completed As Boolean

    Private Sub New(ByVal script As Jungle.InsScript)

        MonkeyLanguage.MonkeyLoader.EnsureMonkeyIsLoaded()
        ' The guard is needed because an empty list has no First node, and reading node.Value
        ' would fail.
        If script.Actions.Count = 0 Then Throw New Exception("Empty script can't be initialized")
        Dialog = New InstallDialog(StartUp.Padre, "Install Flash target")
        ' Show is modeless, so the window stays responsive only because the long-running steps
        ' pump messages with DoEvents while they wait.
        Dialog.Show()
        Dialog.Header.Text = script.HeaderName
        Dialog.Owner = StartUp.Padre
        Dialog.PictureBox2.Image = script.BigIcon128x128
        Dim node As LinkedListNode(Of InsScript.InstallAction) = script.Actions.First
        currentAction = node.Value
        ' Trace for [InfoPage, InstallZip, FinishPage]: InfoPage returns True, so the walk moves
        ' on; a successful zip moves on; FinishPage returns False, and Completed becomes True
        ' because of its kind. If the zip fails, the walk stops there with Completed False.
        While currentAction IsNot Nothing
            If PerformAction() Then
                If node IsNot script.Actions.Last Then
                    node = node.Next
                    currentAction = node.Value
                Else
                    currentAction = Nothing
                    Completed = True
                End If
            Else
                Completed = (currentAction.kind = InsScript.InstallAction.actionKind.FinishPage)
                currentAction = Nothing
            End If
        End While
        ' These steps run whether or not the walk completed, so paths set by steps that succeeded
        ' before an abort are still written and saved.
        Dialog.Close()
        RefactorPaths()
        Jungle.MonkeyLanguage.MonkeyLanguageDocument.RefreshValidTargets(True)
        Preferences.SaveAllPreferences()
    End Sub

    ''' <summary>
    ''' Does nothing when the config file does not exist; otherwise it keeps every line outside the
    ''' generated block and replaces that block with the current path settings.
    ''' </summary>
    Public Shared Sub RefactorPaths()
        Dim settingsfile As String = Preferences.MonkeyConfigFile()

        Dim Lines As New List(Of String)
        If IO.File.Exists(settingsfile) Then
            ' Every line is read into memory first, because the file is reopened below with
            ' Create, which truncates it.
            Dim fili As IO.FileStream = JungleCore.Persistence.SecureFileStream(settingsfile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Dim lector As New IO.StreamReader(fili)
            While lector.EndOfStream = False
                Lines.Add(lector.ReadLine)
            End While
            lector.Close()
            fili = JungleCore.Persistence.SecureFileStream(settingsfile, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
            Dim wri As New IO.StreamWriter(fili)
            Dim writepaths As Action =
                Sub()
                    ' Only FilePath settings with a non-empty value are written, for example a
                    ' setting X with value C:\sdk becomes the line X= "C:\sdk".
                    Dim PathsPage As JungleSystemPersistence.SettingsPage = Preferences.Prefs.Page("SDKS")
                    For Each setting As JungleSystemPersistence.Setting In PathsPage.Settings
                        If setting.Kind = JungleSystemPersistence.eKind.FilePath And setting.Value <> "" Then
                            wri.WriteLine(setting.Name & "= """ & setting.Value & """")
                        End If
                    Next
                End Sub
            Dim writejunglecbonfig As Action =
                Sub()
                    wri.WriteLine("'--->> BEGIN OF JUNGLE IDE GENERATED CONFIG")
                    writepaths.Invoke()
                    wri.WriteLine("'--->> END OF JUNGLE IDE GENERATED CONFIG")
                End Sub
            ' isincontig records that a BEGIN marker was ever seen; isIncontent is True only while
            ' skipping the old block's lines.
            Dim isincontig As Boolean = False
            Dim isIncontent As Boolean = False
            'Escribir hasta consumir viejo config:
            For Each line As String In Lines
                ' The BEGIN marker line is replaced by a fresh block, and the old lines are
                ' dropped up to and including the END marker; if no END marker follows, every
                ' remaining line is dropped.
                If isIncontent = False Then
                    If JungleCore.UltraStrings.MTrim(line) = "'--->> BEGIN OF JUNGLE IDE GENERATED CONFIG" Then
                        isincontig = True
                        writejunglecbonfig.Invoke()
                        isIncontent = True
                    Else
                        wri.WriteLine(line)
                    End If
                Else
                    If JungleCore.UltraStrings.MTrim(line) = "'--->> END OF JUNGLE IDE GENERATED CONFIG" Then
                        isIncontent = False
                    End If
                End If
            Next
            ' With no marker in the file, the generated block is appended after the copied lines.
            If isincontig = False Then
                writejunglecbonfig.Invoke()
            End If
            wri.Close()
        End If

    End Sub

    ''' <summary>
    ''' Returns True to advance to the next action and False to stop; FinishPage always stops, and
    ''' YesNoPage passes on the dialog's Boolean answer.
    ''' </summary>
    Private Function PerformAction() As Boolean
        Select Case currentAction.kind
            Case InsScript.InstallAction.actionKind.FinishPage
                Dialog.UpdateStatus(currentAction.message, Jungle.InstallDialog.InstallDialogStatusKind.Finish)
                Return False
            Case InsScript.InstallAction.actionKind.ExecuteExternal
                Dialog.UpdateStatus(currentAction.message, Jungle.InstallDialog.InstallDialogStatusKind.Execute)
                Return ExecutePage()
            Case InsScript.InstallAction.actionKind.InfoPage
                Dialog.UpdateStatus(currentAction.message, Jungle.InstallDialog.InstallDialogStatusKind.Msg)
                Return True
            Case InsScript.InstallAction.actionKind.YesNoPage
                Return Dialog.UpdateStatus(currentAction.message, Jungle.InstallDialog.InstallDialogStatusKind.Ask)
            Case InsScript.InstallAction.actionKind.InstallSetup
                Dialog.UpdateStatus(currentAction.message, Jungle.InstallDialog.InstallDialogStatusKind.Wait)
                Return InstallSetup()
            Case InsScript.InstallAction.actionKind.InstallZip
                Dialog.UpdateStatus(currentAction.message, Jungle.InstallDialog.InstallDialogStatusKind.Wait)
                Return InstallZip()
        End Select
    End Function


    ''' <summary>
    ''' Optionally skips the step, then downloads the installer to the temp folder, runs it and
    ''' waits for it, and finally records where it installed.
    ''' </summary>
    Function InstallSetup() As Boolean
        ' AndAlso short-circuits, so Directory.Exists is evaluated only when the action is
        ' optional and has a setting.
        If currentAction.OptionalIfExists And currentAction.configParam IsNot Nothing AndAlso
            System.IO.Directory.Exists(currentAction.configParam.Value) Then
            If JungleCore.IOUtils.AskBox("The " & currentAction.configParam.Name _
                    & " is already set to " & currentAction.configParam.Value _
                    & "." & vbCr & "This location does exist on disk. Do you want to skip this part of the SDK installation?") =
                    Windows.Forms.DialogResult.Yes Then
                Return True
            End If
        End If
        Dim localpath As String
        localpath = JungleCore.Persistence.Folders.Temp & "\" & JungleCore.UltraStrings.GetShortFileName(currentAction.remoteFile)
        If Not StartUp.DownloadFile(currentAction.remoteFile, localpath) Then
            JungleCore.IOUtils.Msg("There has been an error getting " &
                                   currentAction.remoteFile &
                                   ". Please, check your internet connection and try again later.")
            Return False
        End If
        Dim proc As New Process()
        proc.StartInfo.FileName = localpath
        proc.StartInfo.Arguments = currentAction.installParams
        proc.Start()
        ' Polls every 10 ms while pumping messages, so the dialog keeps painting during a long
        ' install.
        While proc.HasExited = False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        proc.Dispose()
        If currentAction.configParam IsNot Nothing Then
            'PERFORM PATH LOOKUP:
            Dim found As Boolean = False
            ' The first listed location that exists wins, so list order sets priority.
            For Each Location As String In currentAction.defaultLocations
                If IO.Directory.Exists(Location) Then
                    currentAction.configParam.Value = Location
                    found = True
                    Exit For
                End If
            Next
            If found = False Then
                'ASK LOOKUP:
                Dialog.UpdateStatus(currentAction.LocateFolderMessage, Jungle.InstallDialog.InstallDialogStatusKind.Msg)
                Dim folderdialog As New FolderBrowserDialog()
                folderdialog.ShowNewFolderButton = False
                folderdialog.ShowDialog()
                ' Cancelling the browser leaves SelectedPath empty, which aborts the step with a
                ' finish status.
                If folderdialog.SelectedPath <> "" Then
                    currentAction.configParam.Value = folderdialog.SelectedPath
                Else
                    Dialog.UpdateStatus("Installation could not be completed because folder was not found on the system.",
                                         InstallDialog.InstallDialogStatusKind.Finish)
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same skip-and-download flow as InstallSetup, then it extracts the archive into a destination
    ''' folder and stores the resulting path in the setting.
    ''' </summary>
    Function InstallZip() As Boolean

        If currentAction.OptionalIfExists And currentAction.configParam IsNot Nothing AndAlso
          System.IO.Directory.Exists(currentAction.configParam.Value) Then
            If JungleCore.IOUtils.AskBox("The " & currentAction.configParam.Name _
                    & " is already set to " & currentAction.configParam.Value _
                    & "." & vbCr & "This location does exist on disk. Do you want to skip this part of the SDK installation?") =
                    Windows.Forms.DialogResult.Yes Then
                Return True
            End If
        End If
        Dim localpath As String
        localpath = JungleCore.Persistence.Folders.Temp & "/" & JungleCore.UltraStrings.GetShortFileName(currentAction.remoteFile)
        If Not StartUp.DownloadFile(currentAction.remoteFile, localpath) Then
            JungleCore.IOUtils.Msg("There has been an error getting " &
                                   currentAction.remoteFile &
                                   ". Please, check your internet connection and try again later.")
            Return False
        End If
        Dim destiny As String
        Dim myunzipcompleted As Boolean = False
        Dim merror As String = ""
        ' defaultLocations must hold at least one entry even when folder selection is allowed,
        ' because index 0 is read first.
        destiny = currentAction.defaultLocations(0)
        If currentAction.AllowFolderSelection Then
            Dim folderdialog As New FolderBrowserDialog()
            folderdialog.Description = "Select destination folder for " &
                                       JungleCore.UltraStrings.GetShortFileName(currentAction.remoteFile)
            folderdialog.ShowDialog()
            If folderdialog.SelectedPath <> "" Then
                destiny = folderdialog.SelectedPath
            Else
                Dialog.UpdateStatus("Folder selection failed. Installation process was aborted",
                                    InstallDialog.InstallDialogStatusKind.Finish)
                Return False
            End If
        End If
        If Not System.IO.Directory.Exists(destiny) Then IO.Directory.CreateDirectory(destiny)
        Dim pathconfig As String = ""
        ' When set, the stored path points at the archive's first folder inside the destination;
        ' if that folder is reported as "tool/", pathconfig becomes "\tool\".
        If currentAction.ZipAppendFolder Then
            pathconfig = "\" & JungleCore.ZipUtil.GetFirstFolder(localpath, "").Replace("/", "\")
        End If
        ' Extraction runs on a worker thread while this thread pumps messages; the captured locals
        ' carry the outcome back, and success is judged only by myunzipcompleted.
        Dim t As New Threading.Thread(Sub()
            Try
                JungleCore.ZipUtil.UnZipFiles(localpath, destiny, "", False)
                myunzipcompleted = True
            Catch ex As Exception
                merror = ex.Message
            End Try
        End Sub)
        t.Start()
        While t.IsAlive
            Windows.Forms.Application.DoEvents()
        End While
        If Not myunzipcompleted Then
            JungleCore.IOUtils.Msg("Zip file could not be unzipped. The OS reported the following error: " & merror)
            Return False
        End If
        ' Example: destiny C:\SDK with pathconfig "\tool\" gives C:\SDK\tool\, and the trailing
        ' backslash is trimmed, so the setting becomes C:\SDK\tool.
        If Not currentAction.configParam Is Nothing Then
            Dim pathe As String = destiny & pathconfig
            pathe = pathe.Replace("/", "\")
            If pathe <> "" Then
                If pathe.EndsWith("\") Then pathe = Left(pathe, Len(pathe) - 1)
            End If
            currentAction.configParam.Value = pathe
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs an external tool resolved against the action's setting folder and waits for it; any
    ''' started process counts as success, regardless of its exit code.
    ''' </summary>
    Function ExecutePage() As Boolean
        Dim toolpath As String = ""
        If currentAction.configParam IsNot Nothing Then
            toolpath = currentAction.configParam.Value
        End If
        Dim command As String = currentAction.runnableCommand
        ' A relative command is joined to the configured folder; with no folder it stays as given
        ' and resolves against the current directory.
        If toolpath <> "" Then command = toolpath & "\" & command
        Try
            ' If the path cannot be normalized, the raw string is kept and the existence check
            ' below decides.
            command = IO.Path.GetFullPath(command)
        Catch
        End Try
        If Not IO.File.Exists(command) Then
            JungleCore.IOUtils.Msg("Could not find the required tool in the expected location. We were looking for [" & command & "]")
            Return False
        End If
        Try
            Dialog.ButYes.Enabled = False
            Dim proc As Process = Nothing
            Dim starter As New ProcessStartInfo()
            starter.FileName = command
            ' With UseShellExecute True, the runas verb asks for elevation on Windows major
            ' version 6 and later.
            If Environment.OSVersion.Version.Major >= 6 Then starter.Verb = "runas"
            starter.Arguments = currentAction.installParams
            starter.WindowStyle = ProcessWindowStyle.Normal
            starter.UseShellExecute = True
            Try
                proc = Process.Start(starter)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                ' Finally also runs after the failure return above; proc is Nothing then, so the
                ' wait is skipped.
                If Not proc Is Nothing Then
                    While proc.HasExited = False
                        Application.DoEvents()
                    End While
                    proc.Dispose()
                End If
            End Try
            Return True
        Catch ex As Exception
            JungleCore.IOUtils.Msg("Could not execute expected tool. Message: " & ex.Message)
            Return False
        End Try
    End Function
End Class

''' <summary>
''' A script is an ordered list of actions plus the header text and icon the dialog shows; Add
''' appends, so calls to Add set the run order.
''' </summary>
Public Class InsScript
    Public Actions As New LinkedList(Of InstallAction)
    Public BigIcon128x128 As Image
    Public HeaderName As String

    Public Sub [Add](ByVal Action As InstallAction)
        Actions.AddLast(Action)
    End Sub

    ''' <summary>
    ''' Each action's kind selects which of the fields below the runner reads.
    ''' </summary>
    Public Class InstallAction
        Public Enum actionKind
            InstallZip
            InstallSetup
            ExecuteExternal
            InfoPage
            YesNoPage
            FinishPage
        End Enum
        Public kind As actionKind
        Public remoteFile As String
        Public message As String
        Public installParams As String
        ''' <summary>
        ''' InstallSetup checks these in order after installing; InstallZip uses the first entry as
        ''' the default destination.
        ''' </summary>
        Public defaultLocations As New List(Of String)
        ''' <summary>
        ''' Read for the skip check and as the folder that holds the tool; install steps overwrite
        ''' its Value with the folder they found.
        ''' </summary>
        Public configParam As JungleSystemPersistence.Setting
        Public LocateFolderMessage As String
        ''' <summary>
        ''' Lets InstallZip ask the user for the destination instead of using the first default
        ''' location.
        ''' </summary>
        Public AllowFolderSelection As Boolean = False
        Public ZipAppendFolder As Boolean = False
        Public runnableCommand As String
        ''' <summary>
        ''' When True and the setting already names an existing folder, the user may skip the
        ''' install step.
        ''' </summary>
        Public OptionalIfExists As Boolean = False
    End Class
End Class
