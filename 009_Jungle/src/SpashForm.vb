''' <summary>The start-up splash (preference ShowSplash): closes itself after a few seconds or on a click.</summary>
Public Class SpashForm

    Private Sub SpashForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        LblName.Text = StartUp.AppName & vbCrLf & JungleCore.Persistence.version
        CloseTimer.Start()
    End Sub

    ''' <summary>
    ''' The timer keeps running until the splash is gone: a close asked while a modal dialog is up
    ''' (the start-up hint, the first-run wizard) is not carried out, and the next tick asks again.
    ''' </summary>
    Private Sub CloseSplash(ByVal sender As Object, ByVal e As EventArgs) Handles CloseTimer.Tick, LblName.Click
        Close()
    End Sub

End Class
