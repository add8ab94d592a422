''' <summary>
''' Queues names of files to be reloaded and shows them as a checked list in a modal dialog centred
''' on StartUp.Padre. AddFile and RemoveFile keep the FilesList set and the list control in step.
''' Check opens the dialog only when something is queued and the dialog is not already showing. OK
''' reloads each checked file that DocCollection reports as loaded and unqueues entries through
''' RemoveFile, while Cancel empties both the set and the list.
''' </summary>
Public Class FileReloader

    ''' <summary>
    ''' The HashSet test keeps a name from being listed twice, and new entries start checked, so OK
    ''' reloads them unless the user unticks them.
    ''' </summary>
    Public Sub AddFile(filename As String)
        If Not FilesList.Contains(filename) Then
            FilesList.Add(filename)
            Dim index As Integer = ChkListBox.Items.Add(filename)
            ChkListBox.SetItemChecked(index, True)
        End If
    End Sub

    ''' <summary>
    ''' Drops the name from the set, then scans the control and removes each string item equal to
    ''' it.
    ''' </summary>
    Public Sub RemoveFile(filename As String)
        Dim i As Integer
        If FilesList.Contains(filename) Then
            FilesList.Remove(filename)

            While i < ChkListBox.Items.Count

                Dim fileNameInCtrl As String = TryCast(ChkListBox.Items(i), String)
                If fileNameInCtrl IsNot Nothing Then
                    If fileNameInCtrl = filename Then
                        ChkListBox.Items.RemoveAt(i)
                    End If
                    i += 1
                End If
            End While
        End If
    End Sub

    Public Sub New()

        ' Cet appel est requis par le concepteur.
        Me.Font = SystemFonts.MessageBoxFont
        InitializeComponent()
        Icon = StartUp.Padre.Icon
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
    End Sub

    Public FilesList As New HashSet(Of String)

    Public Sub Check()
        If FilesList.Count > 0 And Not Visible Then

            If StartUp.Padre.WindowState = FormWindowState.Minimized Then
                StartUp.Padre.WindowState = FormWindowState.Maximized
            End If
            ShowDialog(StartUp.Padre)

        End If

    End Sub

    Private Sub ButCancel_Click(sender As Object, e As EventArgs) Handles ButCancel.Click
        ChkListBox.Items.Clear()
        FilesList.Clear()
        Visible = False
    End Sub

    Private Sub ButOk_Click(sender As Object, e As EventArgs) Handles ButOk.Click
        Dim filenamInCtrl As String
        Visible = False

        Dim i As Integer = 0
        While i < ChkListBox.Items.Count
            filenamInCtrl = TryCast(ChkListBox.Items(i), String)
            If filenamInCtrl Is Nothing Then
                i += 1
                Continue While
            End If
            If ChkListBox.GetItemCheckState(i) = CheckState.Checked Then
                Dim fl = DocCollection.GetFileLoaded(filenamInCtrl)
                If fl Is Nothing Then
                    i += 1
                    Continue While
                End If
                fl.ReloadFromDisk()
            End If
            RemoveFile(filenamInCtrl)

        End While
    End Sub

    Private Sub FileReloader_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Recentres on the main form whenever visibility changes; a 400-high dialog over a main
        ' form with Top 100 and Height 800 gets Top 100 + 400 - 200 = 300.
        Top = StartUp.Padre.Top + StartUp.Padre.Height / 2 - Height / 2
        Left = StartUp.Padre.Left + StartUp.Padre.Width / 2 - Width / 2

    End Sub
End Class
