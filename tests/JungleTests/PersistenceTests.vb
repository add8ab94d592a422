Imports System.Xml.Serialization
Imports JungleSystemPersistence
Imports Xunit

Public Class PersistenceTests

    <Fact>
    Public Sub PagesSavedToXmlLoadBackWithTheirValues()
        Dim props As New AppProperties
        props("General") = New SettingsPage With {.SectionDisplayName = "General settings"}
        props("General").Settings.Add(New Setting With {.Name = "UserName", .Value = "ann", .Kind = eKind.TextBox})
        props("General").Value("ProxyPort", "f") = "8080"   ' a missing setting is added by an "f" write
        Dim file = IO.Path.GetTempFileName()
        Dim ser As New XmlSerializer(GetType(AppProperties))
        Using w As New IO.StreamWriter(file)
            ser.Serialize(w, props)
        End Using
        Dim loaded As AppProperties
        Using r As New IO.StreamReader(file)
            loaded = ser.Deserialize(r)
        End Using
        IO.File.Delete(file)
        Assert.Equal("General settings", loaded("GENERAL").SectionDisplayName)
        Assert.Equal("ann", loaded("general")("username", ""))
        Assert.Equal("8080", loaded("General").GetSetting("ProxyPort").Value)
        Assert.Equal("none", loaded("General")("Missing", "none"))
        Assert.Equal("8080", loaded("General")("proxyport", "")) ' read, and so kept by name
        Assert.True(loaded("General").RemoveByName("ProxyPort"))
        Assert.Equal("none", loaded("General")("ProxyPort", "none"))
        ' An unnamed setting ahead of the one looked for is passed over.
        loaded("General").Settings.Insert(0, New Setting With {.Value = "unnamed"})
        Assert.Equal("ann", loaded("General").GetSetting("UserName").Value)
    End Sub

    <Fact>
    Public Sub SettingsExplorerShowsOneEditorPerKindAndCancelRestoresValues()
        ' Each kind under the name the program's preferences give it, and the editor it means.
        Dim kinds As New Dictionary(Of eKind, Type) From {
            {eKind.Check, GetType(CheckSettingGui)}, {eKind.Numerical, GetType(SliderSettingGui)},
            {eKind.FolderLocation, GetType(FolderSettingGui)}, {eKind.ComboBox, GetType(ComboSettingGui)},
            {eKind.TextBox, GetType(InputSettingGui)}, {eKind.Font, GetType(FontSettingGui)}, {eKind.MonospaceFont, GetType(FontSettingGui)},
            {eKind.FontSize, GetType(FontSizeGui)}, {eKind.ColorHEX, GetType(GuiColor)},
            {eKind.MultilinePathText, GetType(MultilineTextSetting)}, {eKind.Password, GetType(PasswordSettingGui)}}
        Dim page As New SettingsPage
        For Each k In kinds.Keys
            page.Settings.Add(New Setting With {.Name = "s" & CInt(k), .Label = "s" & CInt(k), .Kind = k, .Value = "5", .MaxValue = 10, .OptionsList = "5|6"})
        Next
        page.GetSetting("s" & CInt(eKind.ColorHEX)).Value = "ff000000"
        Dim props As New AppProperties
        props("Test") = page
        Using explorer As New SettingsExplorer
            explorer.InitExplorer(props)
            explorer.Show()
            explorer.ShowSetting("Test", "s" & CInt(eKind.TextBox))
            Dim guis = explorer.Controls.OfType(Of PageShower).Single().Controls.OfType(Of SettingGui)().ToList()
            Assert.Equal(kinds.Count, guis.Count)
            For Each g In guis
                Assert.IsType(kinds(g.Setting.Kind), g)
            Next
            Dim input = guis.OfType(Of InputSettingGui).Single()
            input.Controls.OfType(Of TextBox).Single().Text = "typed"
            Assert.Equal("typed", page("s" & CInt(eKind.TextBox), ""))
            explorer.Controls.OfType(Of Button).Single(Function(b) b.Text = "Cancel").PerformClick()
            Assert.Equal("5", page("s" & CInt(eKind.TextBox), ""))
        End Using
    End Sub

End Class
