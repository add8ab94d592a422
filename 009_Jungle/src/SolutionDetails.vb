' Shows a wizard page that asks where to save a .jungle solution file. Next is disabled when the
' page is attached to the browser. Choosing a non-empty file name in the save dialog stores it,
' shows it in the label and enables Next. The wizard then goes on to a ProjectName page.
Imports Divelements.WizardFramework

Public Class SolutionDetails
    Implements WizPage

    Private _solutionfilename As String
    Public Property solutionfilename() As String
        Get
            Return _solutionfilename
        End Get
        Set(ByVal value As String)
            _solutionfilename = value
        End Set
    End Property


    Private parentBrowser As WizBrowser

    Public Function CancelRequested() As Boolean Implements WizPage.CancelRequested
        Return True
    End Function
    Public Function NextPage() As WizPage Implements WizPage.NextPage
        Return New ProjectName
    End Function
    Public Function NextRequested() As Boolean Implements WizPage.NextRequested
        ' Always accepted, because Next can only be clicked after a file name has been chosen.
        Return True
    End Function
    Public Property PageCaption() As String Implements WizPage.PageCaption
    Public Sub PageSetInBrowser(ByVal browser As WizBrowser) Implements WizPage.PageSetInBrowser
        parentBrowser = browser
        parentBrowser.ButNext.Enabled = False
    End Sub
    Public Sub New()
        Call InitializeComponent()
        PageCaption = "Solution file and location"
    End Sub

    Private Sub ButSelectFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSelectFile.Click
        Using sd As New SaveFileDialog()
            sd.Filter = "Jungle Solution|*.jungle"
            sd.ShowDialog()
            ' Only a non-empty file name is taken, so Next stays disabled until one is picked.
            If sd.FileName <> "" Then
                solutionfilename = sd.FileName
                LblSolutionFileName.Text = solutionfilename
                parentBrowser.ButNext.Enabled = True
            End If
        End Using

    End Sub
End Class
