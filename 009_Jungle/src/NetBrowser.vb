Imports System.Text.RegularExpressions

''' <summary>
''' The program's own page viewer, opened as a document tab for the manual, help on a keyword and
''' the Help menu's web pages. It shows a page's text with the markup dropped: the HTML engine the
''' WebBrowser control wraps is not on this platform, so that control would stay blank.
''' </summary>
Public Class NetBrowser

    Public Sub New()
        InitializeComponent()
        Text = "Browser"
    End Sub

    ''' <summary>
    ''' The command that opens a page in the user's default browser: Debian's sensible-browser
    ''' runs the one $BROWSER names, else the system's chosen browser.
    ''' </summary>
    Public Shared Function GetDefaultBrowser() As String
        Return "sensible-browser"
    End Function

    ''' <summary>
    ''' The compiler's manual: its module index, else its Home page, else the remote index that the
    ''' preference MonkeyHelpIndex names.
    ''' </summary>
    Public Shared ReadOnly Property MonkeyDocsLocation As String
        Get
            Dim docs = MonkeyLanguage.MonkeyLoader.MonkeyLocation() & "\docs\"
            If IO.File.Exists(docs & "modules\index.html") Then Return docs & "modules\index.html"
            If IO.File.Exists(docs & "html\Home.html") Then Return docs & "html\Home.html"
            Return Preferences.Prefs.Page("Monkey").Value("MonkeyHelpIndex", "")
        End Get
    End Property

    Public Sub ShowMonkeydocs()
        NavigateTo(MonkeyDocsLocation)
    End Sub

    ''' <summary>
    ''' Shows a local file (a path or a file: URL; a query or anchor after it is dropped) at once,
    ''' and a web page when its download ends.
    ''' </summary>
    Public Sub NavigateTo(ByVal url As String)
        Text = url
        Dim local = Regex.Replace(url, "^file:/*", If(IO.Path.DirectorySeparatorChar = "/"c, "/", ""), RegexOptions.IgnoreCase)
        local = Uri.UnescapeDataString(local.Split("?"c, "#"c)(0))
        If IO.File.Exists(local) Then
            ShowPage(IO.File.ReadAllText(local))
            Exit Sub
        End If
        TxtPage.Text = "Loading " & url & "..."
        Try
            Dim web As New Net.WebClient With {.Encoding = System.Text.Encoding.UTF8}
            AddHandler web.DownloadStringCompleted,
                Sub(sender, e)
                    ShowPage(If(e.Error Is Nothing, e.Result, "Could not open " & url & ": " & e.Error.Message))
                    web.Dispose()
                End Sub
            web.DownloadStringAsync(New Uri(url))
        Catch ex As Exception
            ShowPage("Could not open " & url & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>The page's title names the tab; its text goes one block a paragraph.</summary>
    Private Sub ShowPage(ByVal html As String)
        Const Opts = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        Dim title = Regex.Match(html, "<title[^>]*>(.*?)</title>", Opts).Groups(1).Value.Trim
        If title <> "" Then Text = Net.WebUtility.HtmlDecode(title)
        Dim body = Regex.Replace(html, "<(script|style|title)\b.*?</\1\s*>", "", Opts)
        body = Regex.Replace(body, "<(br|p|div|h\d|li|tr|pre)\b[^>]*>", vbLf, Opts)
        body = Net.WebUtility.HtmlDecode(Regex.Replace(body, "<[^>]*>", ""))
        TxtPage.Text = Regex.Replace(body.Trim, "\s*\n\s*\n\s*", vbLf & vbLf).Replace(vbLf, vbCrLf)
    End Sub

End Class
