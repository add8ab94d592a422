''' <summary>
''' Lists modules with their installed and remote versions, lets the user pick which to update and
''' whether to keep a backup of each, then runs the updates. ShowDialog stores the temp and backup
''' folders before showing the form. The first Activated or Shown event either polls the manager's
''' asynchronous check or uses PreloadedList, then fills the grid with one row per ModUpdater, kept
''' in the row's Tag. Checkbox clicks write back to that updater's flags. Button1 either cancels a
''' running check through the shared abort flag or calls PerformUpdate on each flagged updater and
''' records the success count in UpdatedModules.
''' </summary>
Public Class FrmModUpdater

    Public Property Manager As New ModUpdateManager
    Public Property PreloadedList As List(Of ModUpdateManager.ModUpdater)
    ''' <summary>
    ''' When True, only updaters with UpdateRequired set get a row; False lists every module.
    ''' </summary>
    Public Property OnlyUpdates As Boolean = True

    Dim TmpFolder As String
    Dim BackupLocation As String

    ''' <summary>
    ''' These delegates are passed unchanged to each PerformUpdate call; the form itself never
    ''' downloads or unzips.
    ''' </summary>
    Friend Property DownloadFunction As ModUpdateManager.ModUpdater.DownloadFile
    Friend Property UnzipFunction As ModUpdateManager.ModUpdater.UnzipFile

    Sub New(ByVal Download As ModUpdateManager.ModUpdater.DownloadFile, ByVal Unzip As ModUpdateManager.ModUpdater.UnzipFile)
        InitializeComponent()
        DownloadFunction = Download
        UnzipFunction = Unzip
        Me.Font = SystemFonts.MessageBoxFont
    End Sub

    ''' <summary>
    ''' Shadows the base ShowDialog so callers must supply both folders, which Button1 later hands
    ''' to PerformUpdate.
    ''' </summary>
    Public Shadows Function ShowDialog(ByVal TempFolder As String, ByVal BackUpStoreLocation As String) As DialogResult
        BackupLocation = BackUpStoreLocation
        TmpFolder = TempFolder
        MyBase.ShowDialog()
        Return DialogResult.OK
    End Function

    ''' <summary>
    ''' Shared between Button1 and the polling loop; DoEvents inside the loop lets the click run and
    ''' set it.
    ''' </summary>
    Dim abort As Boolean

    Private Sub FrmModUpdater_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown
        ' Activated fires each time the window regains focus (and not at all where no window
        ' manager gives focus, hence Shown too), so this static flag makes the list load run once.
        Static i As Boolean = False
        If i Then Exit Sub
        i = True
        If Owner IsNot Nothing Then Me.Icon = Owner.Icon
        Dim F As List(Of ModUpdateManager.ModUpdater) = Nothing

        ' Without a preloaded list the check runs asynchronously, and this loop polls it every 10
        ' ms, calling DoEvents so the progress bar repaints and Button1 stays clickable.
        If PreloadedList Is Nothing Then
            Manager.AsyncCheck()
            While Not Manager.CheckDone
                If Manager.AsyncCountUpdates > 0 Then
                    ' Maximum is raised before Value is set so Value stays in range; the Try
                    ' swallows the exception if the current count still exceeds it.
                    If Me.ProgressBar1.Maximum <> Manager.AsyncCountUpdates Then
                        Me.ProgressBar1.Maximum = Manager.AsyncCountUpdates
                    End If
                    Try
                        If ProgressBar1.Value <> Manager.AsyncCountUpdates Then
                            ProgressBar1.Value = Manager.AsyncCurrentUpdates
                        End If
                    Catch ex As Exception
                    End Try
                End If
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
                If abort Then Exit While
            End While
            ' On abort the manager is told to stop and the form closes without filling the grid.
            If abort Then
                Manager.Abort()
                Me.Close()
                Exit Sub
            End If
            F = Manager.LastList
        Else
            ' Marking the check done makes Button1 run updates instead of aborting.
            Manager.CheckDone = True
            F = PreloadedList
        End If

        DataGridView1.Visible = True
        PanelPBar.Visible = False
        Me.DataGridView1.Rows.Clear()
        For Each Q In F
            ' For example, with OnlyUpdates True an updater whose UpdateRequired is False gets no
            ' row. The remote columns stay empty when no remote module was found.
            If Q.UpdateRequired Or Not OnlyUpdates Then
                Dim W As Integer = Me.DataGridView1.Rows.Add
                Me.DataGridView1.Rows(W).Cells(0).Value = Q.SourceModule.Name
                Me.DataGridView1.Rows(W).Cells(1).Value = If(Q.RemoteModule IsNot Nothing, Q.RemoteModule.VersionString, Nothing)
                Me.DataGridView1.Rows(W).Cells(2).Value = Q.SourceModule.VersionString
                Me.DataGridView1.Rows(W).Cells(3).Value = Q.UpdateRequired
                Me.DataGridView1.Rows(W).Cells(4).Value = If(Q.RemoteModule IsNot Nothing, Q.RemoteModule.ShortDescription, Nothing)
                Me.DataGridView1.Rows(W).Cells(5).Value = If(Q.RemoteModule IsNot Nothing, Q.RemoteModule.UpdateURL, Nothing)

                ' Backup defaults to on for every listed module, so that column starts ticked.
                Q.KeepBackup = True
                Me.DataGridView1.Rows(W).Cells(6).Value = Q.KeepBackup
                Me.DataGridView1.Rows(W).Cells(7).Value = If(Q.RemoteModule IsNot Nothing, Q.RemoteModule.MoreInfoURL, Nothing)
                ' The Tag links the row to its updater; the click handlers and Button1 read it
                ' back.
                Me.DataGridView1.Rows(W).Tag = Q
            End If
        Next
    End Sub

    Private Sub DataGridView1_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        If e.RowIndex < 0 Then Exit Sub
        Dim m = TryCast(DataGridView1.Rows(e.RowIndex).Tag, ModUpdateManager.ModUpdater)

        ' Columns 3 and 6 are checkbox columns toggled by hand, and each change is mirrored into
        ' the updater.
        If e.ColumnIndex = 3 Or e.ColumnIndex = 6 Then
            DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Not DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
            If e.ColumnIndex = 3 Then
                If m IsNot Nothing Then m.UpdateRequired = Not m.UpdateRequired
                ' A missing remote module or an UpdateURL of "404" marks the module as
                ' unreachable, so the flag and the cell are forced back to False.
                If m.RemoteModule Is Nothing OrElse m.RemoteModule.UpdateURL = "404" Then
                    m.UpdateRequired = False
                    DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = False
                    MsgBox("This module can't be updated because the module server is not accesible." + m.LastError)
                    Exit Sub
                End If
            ElseIf e.ColumnIndex = 6 Then
                If m IsNot Nothing Then m.KeepBackup = Not m.KeepBackup
            End If

        ElseIf e.ColumnIndex = 7 Then
            Dim link As Uri = Nothing
            ' Only absolute http or https links are opened. Starting a process with the URL hands
            ' it to the system's default handler, and any failure is ignored.
            If m.RemoteModule Is Nothing OrElse Not Uri.TryCreate(m.RemoteModule.MoreInfoURL, UriKind.Absolute, link) OrElse (link.Scheme <> Uri.UriSchemeHttp AndAlso link.Scheme <> Uri.UriSchemeHttps) Then Exit Sub
            Dim prc As New Process
            prc.StartInfo.FileName = link.AbsoluteUri
            Try
                prc.Start()
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Property UpdatedModules As Integer

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' The same button cancels while the check is running and starts the updates once it is
        ' done.
        If Not Manager.CheckDone Then
            abort = True
        Else
            Dim Counts As Integer = 0
            For Each Q As DataGridViewRow In DataGridView1.Rows
                Dim m = TryCast(Q.Tag, ModUpdateManager.ModUpdater)
                If m IsNot Nothing Then
                    If m.UpdateRequired Then
                        ' Only updaters whose PerformUpdate returns True are counted. For example,
                        ' three flagged modules with one failing give 2.
                        If m.PerformUpdate(TmpFolder, BackupLocation, DownloadFunction, UnzipFunction, Me) Then Counts += 1
                    End If
                End If
            Next
            abort = True
            MsgBox(Counts & " module(s) have been updated.", , "Module updater")
            UpdatedModules = Counts
            Me.Close()
        End If
    End Sub

    Private Sub Panel2_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles Panel2.Paint
        ' This text fills the panel shown while the update list is being gathered.
        e.Graphics.DrawString("Gathering the list of available updates...", Me.Font, Brushes.Black, New Point(10, 10))
    End Sub
End Class
