''' <summary>The new-solution wizard's page that asks the name of the solution's main project.</summary>
Public Class ProjectName
    Implements WizPage

    Private parentBrowser As WizBrowser

    Public Sub New()
        InitializeComponent()
        PageCaption = "Main project name"
    End Sub

    Public ReadOnly Property EnteredProjectName As String
        Get
            Return JungleCore.UltraStrings.MTrim(TxtProjectName.Text)
        End Get
    End Property

    Public Property PageCaption() As String Implements WizPage.PageCaption

    Public Function CancelRequested() As Boolean Implements WizPage.CancelRequested
        Return True
    End Function

    Public Function NextRequested() As Boolean Implements WizPage.NextRequested
        If JungleCore.UltraStrings.IsValidFileName(EnteredProjectName) Then Return True
        JungleCore.IOUtils.Msg("Please enter a project name made of letters, digits, spaces and underscores.")
        Return False
    End Function

    Public Function NextPage() As WizPage Implements WizPage.NextPage
        Return New FinishPage
    End Function

    Public Sub PageSetInBrowser(ByVal browser As WizBrowser) Implements WizPage.PageSetInBrowser
        parentBrowser = browser
        parentBrowser.ButNext.Enabled = False
    End Sub

    Private Sub TxtProjectName_TextChanged(sender As Object, e As EventArgs) Handles TxtProjectName.TextChanged
        parentBrowser.ButNext.Enabled = EnteredProjectName <> ""
    End Sub
End Class
