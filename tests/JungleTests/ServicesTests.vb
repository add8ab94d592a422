Imports Jungle
Imports Xunit

Public Class ServicesTests

    <Fact>
    Public Sub RecentsHistoryKeepsTheLatestFirstOnceEachAndReadsBackWhatItSaved()
        Dim file = IO.Path.GetTempFileName()
        Dim recents As New RecentsHistory
        recents.Load(file)
        Assert.True(recents.Loaded)
        For i = 1 To 12
            recents.AddItem("/p/" & i & ".jungle")
        Next
        recents.AddItem("/P/11.JUNGLE")
        recents.RemoveItem("/p/12.JUNGLE", True)
        recents.Save(file)

        Dim back As New RecentsHistory
        back.Load(file)
        Assert.Equal("/P/11.JUNGLE", back.FirstItem)
        Assert.Equal({"/P/11.JUNGLE", "/p/10.jungle", "/p/9.jungle"}, back.GetList.Take(3))
        Assert.Equal(9, back.GetList.Count)
        IO.File.Delete(file)
    End Sub

End Class
