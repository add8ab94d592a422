' Shows a wizard page that fills a tree with solution templates and lets the user pick one. The
' constructor loads the templates, first checking that the Monkey database can be started. Next
' stays disabled until a node with a non-empty ClickLink is selected. NextRequested then stores
' that link in SelectedTemplateFolder and lets the wizard move on to a SolutionDetails page.
Imports Divelements.WizardFramework
Imports JungleSuperTree

Public Class SelectTemplatePage
    Implements WizPage
    Public SelectedTemplateFolder As String

    Private ParentBrowser As WizBrowser


    Public Sub New()
        Font = SystemFonts.MessageBoxFont
        Call InitializeComponent()

        LoadTemplates()

        Me.PageCaption = "Select solution template"
    End Sub
    Public Function CancelRequested() As Boolean Implements WizPage.CancelRequested
        Return True
    End Function
    Public Function NextPage() As WizPage Implements WizPage.NextPage
        Return New SolutionDetails
    End Function
    ''' <summary>
    ''' Evaluates if you can go to the next page or not.
    ''' </summary>
    Public Function NextRequested() As Boolean Implements WizPage.NextRequested

        Dim CurNode As SuperTreeNode = SuperTreeViewer1.SelectedNode
        If CurNode Is Nothing Then
            Return False
        End If
        ' A node without a ClickLink (Nothing or empty) cannot be chosen, so Next is refused.
        If CurNode.ClickLink Is Nothing Or CurNode.ClickLink = "" Then
            Return False
        End If
        ' SelectedTemplateFolder is set only when Next is accepted, so it keeps the last accepted
        ' template's link.
        SelectedTemplateFolder = CurNode.ClickLink
        Return True
    End Function


    Public Sub LoadTemplates()
        'Load monkey module
        If MonkeyLanguage.MonkeyLoader.EnsureMonkeyIsLoaded = False Then
            ' When LoadTemplates runs from the constructor, PageSetInBrowser has not been called
            ' yet, so ParentBrowser is Nothing and only the message is shown.
            JungleCore.IOUtils.Msg("Could not start Monkey database. Please check your monkey configuration")
            If ParentBrowser IsNot Nothing Then
                ParentBrowser.ButCancel.PerformClick()
            End If
            Return
        End If
        ' Templates are appended under the tree's main node in this order: user, then core, then
        ' module.
        TemplatesAPI.AppendUserSolutionTemplatesToNode(SuperTreeViewer1.GetMainNode)
        TemplatesAPI.AppendCoreSolutionTemplatesToNode(SuperTreeViewer1.GetMainNode)
        TemplatesAPI.AppendModuleSolutionTemplatesToNode(SuperTreeViewer1.GetMainNode)

    End Sub


    Public Sub PageSetInBrowser(ByVal browser As WizBrowser) Implements WizPage.PageSetInBrowser
        ParentBrowser = browser

        ' Next starts disabled and is enabled only by NodeAction once a linked node is selected.
        ParentBrowser.ButNext.Enabled = False
    End Sub


    Private Sub SuperTreeViewer1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SuperTreeViewer1.Click

    End Sub

    Private Sub SuperTreeViewer1_NodeAction(ByVal Sender As JungleSuperTree.SuperTreeNode, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SuperTreeViewer1.NodeAction
        ' Next is disabled first, so any selection that returns early leaves it off.
        ParentBrowser.ButNext.Enabled = False
        Dim CurNode As SuperTreeNode = SuperTreeViewer1.SelectedNode
        If CurNode Is Nothing Then
            Return
        End If
        If CurNode.ClickLink Is Nothing Or CurNode.ClickLink = "" Then
            Return
        End If

        ParentBrowser.ButNext.Enabled = True
    End Sub

    Public Property PageCaption() As String Implements WizPage.PageCaption

End Class
