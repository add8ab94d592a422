''' <summary>
''' Form that loads the user name and activation code from the General preferences page and, when
''' DownloadButton is clicked, writes both back and calls Updater.CheckUpdates before closing.
''' </summary>
Public Class EnterLicense

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Font = System.Drawing.SystemFonts.MessageBoxFont


        ' Add any initialization after the InitializeComponent() call.
        TxtUsername.Text = Preferences.Prefs.Page("General").Value("UserName", "")
        ' The stored code is passed through UltraStrings.SimpleCrypt here, the same call applied
        ' before it is saved in ButOk_Click.
        TxtLicense.Text = UltraStrings.SimpleCrypt(Preferences.Prefs.Page("General").Value("ActivationCode", ""))
        Me.Icon = StartUp.Padre.Icon
    End Sub

    ''' <summary>
    ''' Closes without saving, so any edits are dropped.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Close()
    End Sub

    Private Sub ButOk_Click(sender As System.Object, e As System.EventArgs) Handles DownloadButton.Click
        Preferences.Prefs.Page("General").Value("UserName", "") = TxtUsername.Text
        Preferences.Prefs.Page("General").Value("ActivationCode", "") = UltraStrings.SimpleCrypt(TxtLicense.Text)
        Updater.CheckUpdates(False, True, Nothing)
        Close()
    End Sub

    Private Sub Label1_Click(sender As System.Object, e As System.EventArgs) Handles Label1.Click

    End Sub
End Class
