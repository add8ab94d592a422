Imports System.Net

''' <summary>
''' Checks installed modules, by their signatures, against the signatures their publishers serve,
''' and updates or repairs a module from the zip served beside its signature.
''' </summary>
Public Class ModUpdateManager
    Public Property ModulesList As New List(Of ModSignature)
    Public Property LastList As New List(Of ModUpdater)
    Public Property CheckDone As Boolean
    Public Property AsyncCountUpdates As Integer
    Public Property AsyncCurrentUpdates As Integer
    Private Aborted As Boolean

    Public Function SyncCheck() As List(Of ModUpdater)
        CheckDone = False : Aborted = False
        AsyncCurrentUpdates = 0
        AsyncCountUpdates = ModulesList.Count
        Dim list As New List(Of ModUpdater)
        For Each sig In ModulesList
            If Aborted Then Exit For
            list.Add(New ModUpdater(sig))
            AsyncCurrentUpdates += 1
        Next
        LastList = list
        CheckDone = True
        Return list
    End Function

    Public Sub AsyncCheck()
        CheckDone = False
        Dim thr As New Threading.Thread(Sub() SyncCheck())
        thr.IsBackground = True
        thr.Start()
    End Sub

    Public Sub Abort()
        Aborted = True
    End Sub

    Public Class ModUpdater
        Public Delegate Function DownloadFile(ByVal RemoteFileLocation As String, ByVal LocalDiskDestination As String) As Boolean
        Public Delegate Function UnzipFile(ByVal ZipLocation As String, ByVal DesiredLocation As String) As Boolean

        Public Property SourceModule As ModSignature
        Public Property RemoteModule As ModSignature
        Public Property UpdateRequired As Boolean
        Public Property KeepBackup As Boolean
        Public Property LastError As String = ""

        ''' <summary>Fetches the publisher's signature from the installed one's UpdateURL.</summary>
        Friend Sub New(ByVal source As ModSignature)
            SourceModule = source
            Try
                Using client As New WebClient, stream As New IO.MemoryStream(client.DownloadData(source.UpdateURL))
                    RemoteModule = ModSignature.FromXml(stream)
                End Using
                UpdateRequired = IsNewer(RemoteModule.VersionString, source.VersionString)
            Catch ex As Exception
                ' The dialog reads an UpdateURL of "404" as a publisher that can't be reached.
                RemoteModule = New ModSignature With {.Name = source.Name, .UpdateURL = "404"}
                LastError = ex.Message
            End Try
        End Sub

        Private Shared Function IsNewer(ByVal remote As String, ByVal installed As String) As Boolean
            Dim r As Version = Nothing, i As Version = Nothing
            If Version.TryParse(remote, r) AndAlso Version.TryParse(installed, i) Then Return r > i
            Return remote <> installed
        End Function

        ''' <summary>
        ''' Downloads the module's zip into TmpFolder, copies the module's folder into BackupFolder
        ''' when KeepBackup is set, unzips over the module and installs the publisher's signature.
        ''' </summary>
        Public Function PerformUpdate(ByVal TmpFolder As String, ByVal BackupFolder As String, ByVal Download As DownloadFile, ByVal Unzip As UnzipFile, ByVal Owner As IWin32Window) As Boolean
            Dim moduleFolder = IO.Path.GetDirectoryName(SourceModule.FileName)
            Dim zip = IO.Path.Combine(TmpFolder, SourceModule.Name & ".zip")
            Try
                If Not Download(IO.Path.ChangeExtension(SourceModule.UpdateURL, ".zip"), zip) Then Throw New Exception("The module could not be downloaded.")
                If KeepBackup Then FileIO.FileSystem.CopyDirectory(moduleFolder, IO.Path.Combine(BackupFolder, SourceModule.Name & " " & SourceModule.VersionString & " " & Now.ToString("yyyyMMddHHmmss")))
                If Not Unzip(zip, moduleFolder) Then Throw New Exception("The module could not be unzipped.")
                RemoteModule.Save(SourceModule.FileName)
                Return True
            Catch ex As Exception
                LastError = ex.Message
                Return False
            End Try
        End Function
    End Class
End Class
