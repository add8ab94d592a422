''' <summary>
''' Dialog that, on OK, runs a setup wizard for each checked target platform and then closes; the
''' constructor first copies the font and icon from StartUp.Padre.
''' </summary>
Public Class FirstRunSDKInstaller
    Sub New()
        Try
            ' Any exception here is swallowed, so the form keeps its default font.
            Me.Font = StartUp.Padre.Font

        Catch
        End Try
        InitializeComponent()

        Me.Icon = StartUp.Padre.Icon

    End Sub

    Private Sub ButOk_Click(sender As System.Object, e As System.EventArgs) Handles ButOk.Click
        ' Wizards run one after another in the order Windows, Flash, Windows 8, Android, and each
        ' checkbox is disabled after its step whether or not it was checked.
        If chkWindows.Checked = True Then MonkeyLanguage.MonkeyLoader.desktopManager.DesktopWizard()
        chkWindows.Enabled = False
        If chkFlash.Checked = True Then MonkeyLanguage.MonkeyLoader.desktopManager.FlashWizard()
        chkFlash.Enabled = False
        If chkWin8.Checked = True Then MonkeyLanguage.MonkeyLoader.desktopManager.Windows8Wizard()
        chkWin8.Enabled = False
        If chkAndroid.Checked = True Then MonkeyLanguage.MonkeyLoader.desktopManager.AndroidWizard()
        chkAndroid.Enabled = False

        Me.Close()
    End Sub
End Class
