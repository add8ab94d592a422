Partial Friend Class MainForm

    ''' <summary>
    ''' A start with -SDK opens on the SDK installers, the dialog the first run offers, once the rest
    ''' of the program has loaded.
    ''' </summary>
    Private Sub LaunchSDK()
        If MonkeyLanguage.MonkeyLoader.desktopManager Is Nothing Then
            MonkeyLanguage.MonkeyLoader.desktopManager = New DesktopManager
        End If
        Dim installer As New FirstRunSDKInstaller
        installer.Owner = Me
        installer.ShowDialog()
    End Sub

End Class
