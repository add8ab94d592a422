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
    Public Sub FolderIsZippedBesideItselfAndUnzippedBack()
        Dim root = IO.Path.Combine(IO.Path.GetTempPath(), "jzip" & Guid.NewGuid().ToString("N"))
        Dim source = IO.Path.Combine(root, "proj")
        IO.Directory.CreateDirectory(IO.Path.Combine(source, "data"))
        IO.File.WriteAllText(IO.Path.Combine(source, "main.monkey"), "Function Main()")
        IO.File.WriteAllText(IO.Path.Combine(source, "data", "level.txt"), "1,2,3")

        Assert.True(IOUtils.ZipFolder(source & IO.Path.DirectorySeparatorChar))
        Dim zip = source & ".zip"
        Assert.Equal("data/", ZipUtil.GetFirstFolder(zip, ""))
        Dim target = IO.Path.Combine(root, "out")
        Assert.True(IOUtils.UnzipFile(zip, target))
        Assert.Equal("Function Main()", IO.File.ReadAllText(IO.Path.Combine(target, "main.monkey")))
        Assert.Equal("1,2,3", IO.File.ReadAllText(IO.Path.Combine(target, "data", "level.txt")))
        Assert.False(IO.File.Exists(zip))
        Assert.False(IOUtils.UnzipFile(zip, target))
        IO.Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub TReaderRunsAProcessAndMarshalsItsOutputAndEndsToTheSyncControl()
        Dim sync As New Control()
        sync.CreateControl()
        Dim handle = sync.Handle
        TReader.SyncControl = sync
        Dim uiThread = Threading.Thread.CurrentThread
        Dim output = "", errors = "", ends = 0, offThread = False
        Dim reader As New TReader With {.AsyncEvents = False}
        AddHandler reader.NewOutputData, Sub(s, t)
                                             output &= t
                                             offThread = offThread Or Threading.Thread.CurrentThread IsNot uiThread
                                         End Sub
        AddHandler reader.NewErrorByte, Sub(s, t) errors &= t
        AddHandler reader.EndStandardOutput, Sub(s) ends += 1
        AddHandler reader.EndDebug, Sub(s) ends += 10

        reader.EmpezarLectura("/bin/sh", IO.Path.GetTempPath(), "-c ""echo out; echo err 1>&2""", ProcessPriorityClass.Normal, "")
        Dim deadline = Now.AddSeconds(20)
        While (reader.Reading OrElse ends < 11) AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While

        Assert.Equal("out", output.Trim())
        Assert.Equal("err", errors.Trim())
        Assert.Equal(11, ends)
        Assert.False(reader.Reading)
        Assert.False(offThread)
        Assert.Equal(0, reader.Process.ExitCode)
        sync.Dispose()
    End Sub

    <Fact>
    Public Sub UltraStringsSplitOnlyAtTheTopLevelAndOutsideQuotes()
        Assert.Equal({"a(b,c)", "d"}, Parametrize("a(b,c),d"))
        Assert.Equal({"""x,y""", "z"}, Parametrize("""x,y"",z"))
        Assert.Equal({"Map<K,V>", "x"}, Parametrize(","c, "Map<K,V>,x", True))
        Assert.Equal({"Map<K", "V>"}, Parametrize(","c, "Map<K,V>", False))
        Assert.Equal("f(b,c)", Get_parm("(a, f(b,c), d)", 2))
        Assert.Equal("""1,2""", Get_parm("x,""1,2""", 2))
        Assert.Equal("", Get_parm("(a, b)", 3))
        Assert.Equal("a\c\d", ProcessFileModifiers("a/b/../c/./d"))
        Assert.Equal("b", ProcessFileModifiers("..\a\..\b"))
    End Sub

    <Fact>
    Public Sub UltraStringsCompareAsTheirRulesSay()
        Assert.True(CompStr("new", "Import", "new"))
        Assert.False(CompStr("NEw", "new", "New", "NEW"))
        Assert.True(StrEquals("Hello", "HELP", 3))
        Assert.False(StrEquals("He", "HELP", 3))
        Assert.True(StrEquals("monkey", "MONKEY"))
        Assert.False(StrEquals("monkey", "MONKEYS"))
        Assert.False(StrEquals("é", "É"))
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
