''' <summary>
''' The start-up hint (Tips preference HelpfulHints): one preference picked at random, with what
''' it does and where it is set, so each start teaches one thing the program can do.
''' </summary>
Public Class StartupTips

    Public Shared Sub ShowStartupTip(ByVal setting As JungleSystemPersistence.Setting)
        Dim tips = (From p In Preferences.Prefs.Pages, s In p.Settings
                    Where s.Label <> "" AndAlso s.ToolTip <> ""
                    Select s.Label & vbCrLf & vbCrLf & s.ToolTip & vbCrLf & vbCrLf & "(Tools > Preferences > " & p.SectionDisplayName & ")").ToList
        If tips.Count = 0 Then Exit Sub
        JungleTip.ShowTip("Helpful hint", tips(New Random().Next(tips.Count)), setting, True)
    End Sub

End Class
