''' <summary>
''' A tip in a small dialog, shown while its setting on the Tips preferences page is on. Its box
''' "Show this tip again" is written back to that setting, so a tip left unticked shows once.
''' </summary>
Public Class JungleTip

    Public Shared Sub ShowTipMaybe(ByVal title As String, ByVal text As String, ByVal setting As JungleSystemPersistence.Setting)
        ShowTip(title, text, setting, False)
    End Sub

    ''' <summary>A missing setting counts as on and keeps nothing.</summary>
    Friend Shared Sub ShowTip(ByVal title As String, ByVal text As String, ByVal setting As JungleSystemPersistence.Setting, ByVal showAgain As Boolean)
        If setting IsNot Nothing AndAlso Not CBool(setting.Value) Then Exit Sub
        Using f As New JungleTip
            f.Text = title
            f.LblText.Text = text
            f.ChkAgain.Checked = showAgain
            f.ShowDialog(StartUp.Padre)
            If setting IsNot Nothing Then setting.Value = f.ChkAgain.Checked.ToString
        End Using
    End Sub

End Class
