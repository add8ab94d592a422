Imports System
Imports System.IO
Imports System.Windows.Forms
Public Class ProjectManagement

    Private _listenPath As String

    Public Property ProjectName As String

    Private WithEvents watcher As New FileSystemWatcher
    Private manager As SolutionManager
    Public Event FileChanged(sender As ProjectManagement, e As FileSystemEventArgs)

    ''' <summary>
    ''' Changes path to listen for a Jungle Project
    ''' </summary>
    ''' <param name="path">The path to listen files changes</param>
    ''' <param name="projectName">A name for the project</param>
    ''' <param name="Manager">The manager instance</param>
    Public Sub New(path As String, projectName As String, ByVal Manager As SolutionManager, Project As JiProj)
        ' Throws if the folder does not exist, so construction fails before the manager's handler
        ' is attached.
        Me.ListenPath = path
        Me.ProjectName = projectName
        Me.manager = Manager
        ' The manager receives every FileChanged raised by this instance.
        AddHandler Me.FileChanged, AddressOf Manager.InformOnFileChange
        Me.SerializableProject = Project
    End Sub

    Public Property SerializableProject As JiProj

    Public Property ListenPath() As String
        Get
            Return watcher.Path
        End Get
        Set(ByVal value As String)
            If Not Directory.Exists(value) Then
                Throw New Exception("Can't listen an unexiting folder")
            End If

            ' Path must be set before raising events is enabled, because enabling requires a valid
            ' path. The full path is the system's own form, which the system's watcher needs.
            Me.watcher.Path = Path.GetFullPath(value)
            Me.watcher.IncludeSubdirectories = True
            Me.watcher.EnableRaisingEvents = True
        End Set
    End Property

    Public Delegate Sub wathcer_changed_delegate(ByVal sender As Object, ByVal e As FileSystemEventArgs)

    Private Sub watcher_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles watcher.Changed, watcher.Created
        ' Only Changed and Created kinds are forwarded.
        If e.ChangeType = IO.WatcherChangeTypes.Changed Or e.ChangeType = IO.WatcherChangeTypes.Created Then
            ' Watcher events arrive on a worker thread. Invoke re-enters this sub on the
            ' explorer's UI thread and waits until the event has been raised there.
            If manager.MyExplorer.InvokeRequired Then
                Dim d As New wathcer_changed_delegate(AddressOf watcher_Changed)
                manager.MyExplorer.Invoke(d, New Object() {sender, e})
            Else
                RaiseEvent FileChanged(Me, e)
            End If
        End If
    End Sub

End Class
