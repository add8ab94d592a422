''' <summary>The new-solution wizard's last page: its Next creates the solution.</summary>
Public Class FinishPage
    Implements WizPage

    Public Sub New()
        InitializeComponent()
        PageCaption = "Create the solution"
    End Sub

    Public Property PageCaption() As String Implements WizPage.PageCaption

    Public Function CancelRequested() As Boolean Implements WizPage.CancelRequested
        Return True
    End Function

    Public Function NextRequested() As Boolean Implements WizPage.NextRequested
        Return True
    End Function

    Public Function NextPage() As WizPage Implements WizPage.NextPage
        Return Nothing
    End Function

    Public Sub PageSetInBrowser(ByVal browser As WizBrowser) Implements WizPage.PageSetInBrowser
        browser.ButNext.Text = "Finish"
    End Sub
End Class
