Imports JungleCore
Imports Xunit

Public Class JungleCoreTests

    <Fact>
    Public Sub JungleFileComparesTheResolvedPathIgnoringCase()
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "jf")
        Dim file As New JungleFile(IO.Path.Combine(folder, "sub", "..", "Main.monkey"))
        Assert.True(file = IO.Path.Combine(folder, "MAIN.MONKEY"))
        Assert.False(file <> IO.Path.Combine(folder, "main.monkey"))
    End Sub

    <Fact>
    Public Sub RunTimeMessageWaitsForItsActionAndStaysQuietAsAnInfoBox()
        Dim ran = False
        RunTimeMessage.ProcessWaiter(Nothing, "Zipping...", Sub()
                                                                Threading.Thread.Sleep(300)
                                                                ran = True
                                                            End Sub)
        Assert.True(ran)
        Dim box As New RunTimeMessage(Nothing)
        box.Show()
        Dim until = Now.AddMilliseconds(400)
        While Now < until
            Application.DoEvents()
        End While
        Assert.True(box.Visible)
        box.Close()
    End Sub

    <Fact>
    Public Sub CKProgressBarShowsItsValueClampedToMaxValue()
        Dim bar As New CK.CKProgressBar With {.Size = New Size(100, 20), .MaxValue = 50, .UseGradient = False, .DrawBorder = False,
            .DisplayPercent = False, .DisplayText = False, .BackColor = Color.White, .ProgressbarColor = Color.Red}
        bar.Value = 25
        Using shot As New Bitmap(100, 20)
            bar.DrawToBitmap(shot, New Rectangle(0, 0, 100, 20))
            Assert.Equal(Color.Red.ToArgb(), shot.GetPixel(45, 10).ToArgb())
            Assert.Equal(Color.White.ToArgb(), shot.GetPixel(55, 10).ToArgb())
        End Using
        bar.Value = 80
        Assert.Equal(50, bar.Value)
    End Sub

End Class
