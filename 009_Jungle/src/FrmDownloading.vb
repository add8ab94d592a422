' Downloads a remote file into memory and then writes it to disk, either inside a modal progress
' form or on a background thread with no form. Download creates the form and shows it; the form's
' first Activated or Shown event runs _Download with the form as host, which updates the label,
' progress bar and taskbar and watches the Cancel flag. BeginDownload passes the same arguments
' through a ThreadDownloadLauncher to _Download with no host. DownloadText reads a URL as a
' string, and failures in the proxy settings are reported through the shared LastError.
Imports JungleCore
Imports System.Net
Imports System.IO
Imports System.Threading

''' <summary>
''' When a form hosts the download, it carries the arguments in, takes the outcome back in Result,
''' and takes the Cancel request from its button.
''' </summary>
Public Class FrmDownloading
    Private RemoteFile As String
    Private UserName As String
    Private PassWord As String
    Private DestinationFile As String
    Private Result As Boolean = False
    Private Cancel As Boolean = False
    ''' <summary>
    ''' Shared by every caller and thread, so it holds only the most recent message set by
    ''' DownloadText or by a proxy failure in _Download.
    ''' </summary>
    Shared _LastError As String
    ''' <summary>
    ''' Blocks until the form's Activated/Shown handler has run the download and set DialogResult,
    ''' which ends ShowDialog; the Boolean it returns is the Result that handler stored.
    ''' </summary>
    Shared Function Download(ByVal FileUrl As String, ByVal Username As String, ByVal Password As String, ByVal DestinationFile As String) As Boolean
        Dim dl As New FrmDownloading
        dl.RemoteFile = FileUrl
        dl.UserName = Username
        dl.PassWord = Password
        dl.DestinationFile = DestinationFile
        dl.ShowDialog()
        dl.Close()
        dl.Dispose()
        GC.Collect()
        Return dl.Result
    End Function
    ''' <summary>
    ''' Returns at once. The thread is a background thread, so it does not keep the process alive,
    ''' and with no host form the connection errors produce no message box.
    ''' </summary>
    Shared Sub BeginDownload(ByVal FileUrl As String, ByVal Username As String, ByVal Password As String, ByVal DestinationFile As String)
        Dim dd As New Thread(AddressOf ThreadDownloader)
        Dim tdl As New ThreadDownloadLauncher
        tdl.fileurl = FileUrl
        tdl.filedestination = DestinationFile
        tdl.password = Password
        tdl.username = Username
        dd.IsBackground = True
        dd.Start(tdl)
    End Sub
    ''' <summary>
    ''' Thread entry point; the Boolean outcome of _Download is not kept, so the only result is the
    ''' file written to DestinationFile.
    ''' </summary>
    Shared Sub ThreadDownloader(ByVal TDL As Object)
        Dim t As ThreadDownloadLauncher = TryCast(TDL, ThreadDownloadLauncher)
        If t IsNot Nothing Then
            _Download(t.fileurl, t.filedestination, t.username, t.password, Nothing)
        End If
    End Sub
    Shared Property LastError As String
        Set(ByVal value As String)
            _LastError = value
        End Set
        Get
            Return _LastError
        End Get
    End Property
    ''' <summary>
    ''' Reads the whole response one character at a time and calls DoEvents at most every 0.25 s, so
    ''' the UI keeps repainting during a slow read.
    ''' </summary>
    Shared Function DownloadText(ByVal FileUrl As String, ByVal Respond As Boolean) As String
        Dim req As WebClient = New WebClient
        LastError = ""
        Try
            ' Any failure here, such as a value that is not a valid Boolean, is caught and
            ' reported through LastError with an empty result.
            If CBool(Preferences.Prefs.Page("General").Value("UseProxy", "False")) Then
                ' Putting "0" in front of the port makes an empty setting parse as 0 and leaves
                ' "8080" as 8080.
                req.Proxy = New WebProxy(Preferences.Prefs.Page("General").Value("ProxyServer", ""), CInt(Val("0" & Preferences.Prefs.Page("General").Value("ProxyPort", ""))))
            End If
        Catch
            LastError = "Error in proxy settings"
            Return ""
        End Try
        Dim response As StreamReader = New StreamReader(req.OpenRead(FileUrl))
        Dim sb As New System.Text.StringBuilder
        Dim la As Date = Now.AddSeconds(0.25)
        While Not response.EndOfStream
            Dim buffer(0) As Char
            response.Read(buffer, 0, 1)
            sb.Append(buffer)
            If Now > la Then
                Application.DoEvents()
                la = Now.AddSeconds(0.25)
            End If
        End While
        ' Closed once read: each open response keeps one of the two connections a host gets.
        response.Close()
        req.Dispose()
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Ret says whether a form hosts the call; it picks 1 KB reads for frequent UI updates, or 1 MB
    ''' reads when no form is shown.
    ''' </summary>
    Private Shared Function _Download(ByVal fileURL As String, ByVal FileDestination As String, ByVal username As String, ByVal Password As String, ByVal hostform As FrmDownloading) As Boolean
        Dim bl As Integer = 2

        Dim Ret = hostform IsNot Nothing
        If Ret Then bl = 1024 Else bl = 1024 * 1024
        Dim myWebRequest As HttpWebRequest = TryCast(WebRequest.Create(fileURL), HttpWebRequest)


        myWebRequest.Credentials = New Net.NetworkCredential(username, Password)
        Try
            If CBool(Preferences.Prefs.Page("General").Value("UseProxy", "False")) Then
                myWebRequest.Proxy = New WebProxy(Preferences.Prefs.Page("General").Value("ProxyServer", ""), CInt(Val("0" & Preferences.Prefs.Page("General").Value("ProxyPort", ""))))
            End If
        Catch
            LastError = "Error in proxy settings"
            Return False
        End Try

        If Ret Then hostform.LblText.Text = "Connecting..."
        If Ret Then Application.DoEvents()
        Dim myWebResponse As HttpWebResponse
        Try

            myWebResponse = CType(myWebRequest.GetResponse(), HttpWebResponse)
        Catch Ex As WebException

            ' Get the status code.
            Dim st As Net.HttpStatusCode = Net.HttpStatusCode.Accepted
            Try
                st = DirectCast(Ex.Response, HttpWebResponse).StatusCode
            Catch
            End Try

            If st = Net.HttpStatusCode.Unauthorized Then
                If Ret Then MsgBox("The log in details are not valid. The download has been unautorized.")
                Return False
            Else
                If Ret Then MsgBox("The download could not be completed. This is the error response from the connection attempt: " & vbCr & Ex.Message)
                Return False
            End If


        End Try

        Dim wstream As Stream = myWebResponse.GetResponseStream
        Dim total As Long = myWebResponse.ContentLength
        ' The whole body goes into a MemoryStream, and nothing touches the destination file until
        ' the read loop has finished.
        Dim buf(bl - 1) As Byte
        Dim data As New MemoryStream
        Dim pos As Integer = 0


        If Ret Then hostform.LblText.Text = "Downloading " & UltraStrings.GetShortFileName(fileURL.Replace("/", "\"))
        If Ret Then hostform.LblText.Refresh()

        ' The maximum is set only when the server gave a length that fits in an Integer; otherwise
        ' the bar keeps its designer maximum, and Math.Min below clamps the value to it.
        If Ret AndAlso total > 0 AndAlso total <= Integer.MaxValue Then hostform.ProgressBar1.MaxValue = CInt(total)
        If Ret Then JungleTaskBar.SetProgressState(TaskBarStatus.Normal)

        Dim old As Date = Now
        Dim downloadStart As Date = Now
        While True

            Dim r As Integer
            Try
                Dim ar As IAsyncResult = wstream.BeginRead(buf, 0, buf.Length, Nothing, wstream)
                ' Only without a host form: the thread sleeps 1 ms between starting the read and
                ' blocking on EndRead.
                If Not Ret Then Thread.Sleep(1)
                r = wstream.EndRead(ar)
            Catch ex As Exception

                Try
                    myWebResponse.Close()
                Catch
                End Try
                ' Any read failure ends the download with no message and no file written.
                Return False
            End Try


            If r <= 0 Then
                Exit While
            End If
            data.Write(buf, 0, r)
            pos += r
            If Ret Then
                hostform.ProgressBar1.Value = Math.Min(pos, hostform.ProgressBar1.MaxValue)

                JungleTaskBar.SetProgress(hostform.ProgressBar1.Value, hostform.ProgressBar1.MaxValue)

                ' Cancel is set by Button1_Click, and that click is only processed inside the
                ' DoEvents call below, so a cancel takes effect on a later chunk.
                If hostform.Cancel Then
                    myWebResponse.Close()
                    Return False
                End If
                If Now > old.AddSeconds(0.1) Then
                    Dim sp As TimeSpan = Now - downloadStart
                    Dim ls As Double

                    sp = sp.Duration
                    ls = sp.TotalMilliseconds
                    ' Waits until 100 ms have passed to avoid dividing by a tiny time. The rate is
                    ' the average since the start, because downloadStart is never reset.
                    If ls > 100 Then
                        Dim s As Double = ls / 1000
                        Dim kbs As Double
                        ' Multiplying by 0.0078125 (8/1024) turns bytes into kilobits. For
                        ' example, 1,280,000 bytes after 10 s give 10,000 / 10 = 1,000 Kbps.
                        kbs = (pos * 0.0078125) / s
                        hostform.LblText.Text = "Downloading " & UltraStrings.GetShortFileName(fileURL.Replace("/", "\") & " (" & Format$(kbs, "#,###.##") & "Kbps)")

                    End If
                    Application.DoEvents()
                    old = Now
                End If
            End If

        End While
        Try
            myWebResponse.Close()
        Catch
        End Try

        If Ret Then
            ' Fills the bar even when the length was unknown and the bar had no true maximum.
            hostform.ProgressBar1.Value = hostform.ProgressBar1.MaxValue
            hostform.LblText.Text = "Saving download in disk..."
            hostform.LblText.Refresh()
            My.Application.DoEvents()
        End If

        Dim fs As System.IO.FileStream = Nothing
        Try
            fs = New System.IO.FileStream(FileDestination, IO.FileMode.Create, IO.FileAccess.Write)
            ' GetBuffer returns the stream's backing array, which can be longer than the data; pos
            ' counts exactly the bytes written, so only those are saved.
            fs.Write(data.GetBuffer(), 0, pos)
        Catch ex As Exception
            ' Shown even without a host form, unlike the connection errors.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            wstream.Close()
            If fs IsNot Nothing Then fs.Close()
            Return False
        End Try

        wstream.Close()
        fs.Close()


        If Ret Then
            hostform.LblText.Text = "Download completed."
            hostform.LblText.Refresh()
            Application.DoEvents()

        End If


        Return True


    End Function


    Public Sub New()

        Me.Font = System.Drawing.SystemFonts.MessageBoxFont
        ' This call is required by the designer.
        InitializeComponent()
        Me.Icon = Padre.Icon
        ' Scales the designer size by the main form's DPI factors; FootPanel's height is scaled
        ' the same way below.
        Me.Size = New Size(CInt(Me.Size.Width * Padre.DPIScaling.Width), CInt(Me.Size.Height * Padre.DPIScaling.Height))
        Me.FootPanel.Height = CInt(Me.FootPanel.Height * Padre.DPIScaling.Height)
        ' Add any initialization after the InitializeComponent() call.
    End Sub


    Private Sub FrmDownloading_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown
        ' The handler is wired to both Activated and Shown, and Activated can fire again, so the
        ' Static flag makes the download run only once per form.
        Static s As Boolean = False
        If Not s Then
            s = True
            Result = _Download(Me.RemoteFile, Me.DestinationFile, Me.UserName, Me.PassWord, Me)
            JungleTaskBar.SetProgressState(TaskBarStatus.NoProgress)
            ' Setting the result ends ShowDialog in Download. Mono does not carry out a Close
            ' asked while the modal form that opened this one is the active form.
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub FrmDownloading_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Cancel = True
    End Sub

    Private Sub FrmDownloading_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps a 20-pixel margin on the right of the progress bar as the form is resized.
        Me.ProgressBar1.Width = Me.Width - Me.ProgressBar1.Left - 20
    End Sub

    ''' <summary>
    ''' Thread.Start accepts a single Object, so the four strings travel to ThreadDownloader inside
    ''' one instance of this class.
    ''' </summary>
    Public Class ThreadDownloadLauncher
        Friend fileurl, filedestination, username, password As String
    End Class
End Class
