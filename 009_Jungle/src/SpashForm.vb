''' <summary>The start-up splash (preference ShowSplash): closes itself after a few seconds or on a click.</summary>
Public Class SpashForm

    Private Sub SpashForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        LblName.Text = StartUp.AppName & vbCrLf & JungleCore.Persistence.version
        CloseTimer.Start()
    End Sub

    Private Sub CloseSplash(ByVal sender As Object, ByVal e As EventArgs) Handles CloseTimer.Tick, LblName.Click
        CloseTimer.Stop()
        Close()
    End Sub

End Class
