''' <summary>The new-solution wizard's last page: its Next creates the solution.</summary>
Public Class FinishPage
    Inherits FirstPage

    Public Sub New()
        Label1.Text = "Press Finish to create the solution and open it."
        PageCaption = "Create the solution"
    End Sub

    Public Overrides Function NextPage() As WizPage
        Return Nothing
    End Function

    Public Overrides Sub PageSetInBrowser(ByVal browser As WizBrowser)
        browser.ButNext.Text = "Finish"
    End Sub
End Class
