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

End Class
