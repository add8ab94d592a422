Namespace Global.JungleIde.TemplatingSystem
    ''' <summary>Inserts the text of the chosen document template into a document at its caret.</summary>
    Friend Class SelectDocumentTemplate

        Private ReadOnly Target As Jungle.BaseLanguage

        Public Sub New(Document As Jungle.BaseLanguage)
            InitializeComponent()
            Target = Document
            TemplatesTree.SetMainNode(TemplatesAPI.GetDocumentsTemplateNodeList(True))
        End Sub

        Private Sub ButInsert_Click(sender As Object, e As EventArgs) Handles ButInsert.Click
            Dim node = TemplatesTree.SelectedNode
            If node Is Nothing OrElse node.ClickLink = "" Then Return
            Target.TextSource.InsertBlock(IO.File.ReadAllText(node.ClickLink))
            Close()
        End Sub

    End Class
End Namespace
