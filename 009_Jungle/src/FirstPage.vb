''' <summary>The new-solution wizard's first page: says what comes next.</summary>
Public Class FirstPage
    Implements WizPage

    Public Sub New()
        InitializeComponent()
        PageCaption = "New solution"
    End Sub

    Public Property PageCaption() As String Implements WizPage.PageCaption

    Public Function CancelRequested() As Boolean Implements WizPage.CancelRequested
        Return True
    End Function

    Public Function NextRequested() As Boolean Implements WizPage.NextRequested
        Return True
    End Function

    Public Overridable Function NextPage() As WizPage Implements WizPage.NextPage
        Return New SelectTemplatePage
    End Function

    Public Overridable Sub PageSetInBrowser(ByVal browser As WizBrowser) Implements WizPage.PageSetInBrowser
    End Sub
End Class
